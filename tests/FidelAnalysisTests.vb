Imports extSolreNex

Public Class FidelAnalysisTests
    Inherits TestBase

    Private Const Header As String = "Magasin;Nbr ventes;Nbr ventes fidélité;Ratio;Nbr créations;Avec mail; Avec OptIn mail; % mail avec OptIn; Avec OptIn SMS; Avec mois de naissance; Avec téléphone; Avec code postal; Fiche complète"
    Private ReadOnly period As Date() = {New Date(2026, 6, 1), New Date(2026, 6, 30)}

    Public Sub New()
        Sql("INSERT INTO FournMag (id, type, raison_sociale, initiales) VALUES (1, 2, 'Magasin A', 'MA'), (2, 2, 'Magasin B', 'MB'), (3, 2, 'Magasin C', 'MC')")
        ' Store 1's till of 02/07 falls outside the June period, and store C has no till at all.
        Sql("INSERT INTO Caisse (id, idMag, date, closed, fondCaisse, empreinte) VALUES (1, 1, '2026-06-10', 1, 0, ''), (2, 2, '2026-06-11', 1, 0, ''), (3, 1, '2026-07-02', 1, 0, '')")
    End Sub

    ''' <summary>Runs the job on stores 1 to 3 and the period, and gives the lines of its file.</summary>
    Private Function Run() As String()
        Dim messages As New List(Of String)
        ' Answers in order: the stores checked, the period, and the final message, kept and
        ' answered No.
        Answer(New List(Of Integer) From {1, 2, 3}, period, Keep(messages, DialogResult.No))
        FidelAnalysis.Start()
        ' The file's path is the text between 'Le fichier ' and ' a été généré' in the only
        ' message.
        Dim fileName As String = messages.Single.Split({"Le fichier ", " a été généré"}, StringSplitOptions.RemoveEmptyEntries)(0)
        Return File.ReadAllLines(fileName)
    End Function

    <Fact>
    Public Sub ReportCountsSalesAndCardsPerStoreHighestLoyaltyShareFirst()
        Sql("INSERT INTO Ticket (idCaisse, idFidel) VALUES (1, 0), (1, 7), (1, 8), (1, 0), (2, 9), (2, 9), (3, 4)")
        Sql("INSERT INTO CarteFidel (idMag, dateCreation, email, mobile, cp, isMailOptOut, isOptOut, moisNaiss) VALUES " &
            "(1, '2026-06-10 10:00', 'a@example.org', '0612345678', '75001', 0, 0, 3), (1, '2026-06-30 15:00', ' ', '', '', 0, 0, NULL), " &
            "(1, '2026-07-05 10:00', 'b@example.org', '', '', 0, 0, NULL), (2, '2026-05-31 10:00', 'c@example.org', '', '', 0, 0, NULL)")
        ' Store A has 4 tickets in June, 2 with a card, giving ratio 0,5. Its cards of 10/06 and
        ' 30/06 15:00 count as 2 creations, though the second has a blank mail. Store B's 2 carded
        ' tickets give ratio 1 and put it first, and store C, with no sale, gets no row.
        Assert.Equal({Header, "Magasin B;2;2;1;0;0;0;0;0;0;0;0;0", "Magasin A;4;2;0,5;2;1;1;100;1;1;1;1;1"}, Run())
    End Sub

    <Fact>
    Public Sub CardsWithoutMailGiveNoMailShare()
        Sql("INSERT INTO Ticket (idCaisse, idFidel) VALUES (1, 0)")
        Sql("INSERT INTO CarteFidel (idMag, dateCreation, email, mobile, cp, isMailOptOut, isOptOut, moisNaiss) VALUES (1, '2026-06-10', '', '0', '', 0, 0, NULL)")
        ' A card without mail gives a mail share of 0, while the mobile '0' still counts as a
        ' phone.
        Assert.Equal({Header, "Magasin A;1;0;0;1;0;0;0;0;0;1;0;0"}, Run())
    End Sub
End Class
