Imports System.Reflection
Imports extSolreNex

Public Class ImportPassagesTests
    Inherits TestBase

    Public Sub New()
        Sql("INSERT INTO FournMag (id, type, raison_sociale, initiales) VALUES (1, 2, 'Magasin A', 'MA')")
        Sql("INSERT INTO Caisse (id, idMag, date, closed, fondCaisse, empreinte) VALUES (7, 1, '2026-06-10', 1, 0, '')")
        ' Store A's till 7 on 10/06 has a StatMag row whose nbrPassage starts null.
        Sql("INSERT INTO StatMag (idmag, date, nbrPassage) VALUES (1, '2026-06-10', NULL)")
    End Sub

    <Fact>
    Public Sub ProcessSkipsOtherShopsTillsAndStopsAtTheLicensedFtpWritingNothing()
        ' A till of the depot, read first, is not one of the shops whose counters are imported.
        Sql("INSERT INTO FournMag (id, type, raison_sociale, initiales) VALUES (5, 3, 'Dépôt', 'DEP')")
        Sql("INSERT INTO Caisse (id, idMag, date, closed, fondCaisse, empreinte) VALUES (6, 5, '2026-06-09', 1, 0, '')")
        Dim report As New List(Of String)
        ' Answers: the period, Yes to the next question, and the report, kept.
        Answer(New Date() {New Date(2026, 6, 1), New Date(2026, 6, 30)}, DialogResult.Yes, Keep(report))
        cImportPassages.Process()
        ' The file name comes from the till's date, 20260610, and the download failure is reported
        ' for the store; the depot's till of 09/06 gets no line.
        Assert.Contains("Le fichier de passage 20260610.csv n'a pas pu être téléchargé pour Magasin A (1).", report.Single)
        Assert.Empty(Query("SELECT cnt FROM Passage"))
        Assert.IsType(Of DBNull)(Scalar("SELECT nbrPassage FROM StatMag"))
    End Sub

    ''' <summary>Behind the FTP licence check: RecordFile then UpdateStatMag, as Process calls them.</summary>
    Private Function Record(ParamArray lines() As String) As String
        Dim jobType As Type = GetType(cImportPassages)
        ' The private store dictionary is filled by hand, because the trace names the store from
        ' it as 'Magasin A (1)'.
        jobType.GetField("_magDict", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, New Dictionary(Of Integer, String) From {{1, "Magasin A"}})
        Dim caisse As Caisse
        Using db As New dcSolrenexDataContext(Cx)
            ' Till 7 is read in its own data context, which is closed before the calls.
            caisse = db.Caisse.Single(Function(c) c.id = 7)
        End Using
        ' RecordFile gives Nothing on success and the error text otherwise.
        Dim trace = jobType.GetMethod("RecordFile", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {caisse, WriteFile("20260610.csv", lines)})
        jobType.GetMethod("UpdateStatMag", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {caisse})
        Return CStr(trace)
    End Function

    Private Shared Function Passages() As IEnumerable(Of String)
        Return Query("SELECT idCaisse, heure, cnt FROM Passage ORDER BY heure").Select(Function(r) $"{r(0)}|{CDate(r(1)):HH:mm}|{r(2)}")
    End Function

    <Fact>
    Public Sub CounterFileGivesPassagesAndStatisticAndReplacesThemWhenRecordedAgain()
        ' Lines before the header are skipped, and each count is Entrées plus Sorties: 3 + 2 = 5
        ' at 09:00 and 5 + 1 = 6 at 11:00. The 0 + 0 at 10:00 gives no row, so nbrPassage is 11.
        Assert.Null(Record("Compteur", "Magasin A", "Date,Heure,Entrées,x,Sorties,y",
                           "10/06/2026,09:00:00,3,a,2,b", "10/06/2026,10:00:00,0,a,0,b", "10/06/2026,11:00:00,5,a,1,b"))
        Assert.Equal({"7|09:00|5", "7|11:00|6"}, Passages())
        Assert.Equal(11, Convert.ToInt32(Scalar("SELECT nbrPassage FROM StatMag")))

        ' Recording the day again replaces its rows, and a file without Sorties counts only
        ' Entrées, giving 4.
        Assert.Null(Record("Date,Heure,Entrées,x", "10/06/2026,12:00:00,4,a"))
        Assert.Equal({"7|12:00|4"}, Passages())
        Assert.Equal(4, Convert.ToInt32(Scalar("SELECT nbrPassage FROM StatMag")))
    End Sub

    <Fact>
    Public Sub UnreadableCountGivesTheReadErrorAndKeepsTheStoredRows()
        Assert.Null(Record("Date,Heure,Entrées,x", "10/06/2026,09:00:00,3,a"))
        ' The 'x' count makes the second file fail: its 10:00 row is not kept, and the stored
        ' 09:00 row and the total of 3 remain.
        Dim trace As String = Record("Date,Heure,Entrées,x", "10/06/2026,10:00:00,4,a", "10/06/2026,11:00:00,x,a")
        Assert.StartsWith("Erreur lors de la lecture du fichier de passages", trace)
        Assert.EndsWith("pour Magasin A (1).", trace)
        Assert.Equal({"7|09:00|3"}, Passages())
        Assert.Equal(3, Convert.ToInt32(Scalar("SELECT nbrPassage FROM StatMag")))
    End Sub
End Class
