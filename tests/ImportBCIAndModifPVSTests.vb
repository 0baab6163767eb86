Imports extSolreNex

Public Class ImportBCIAndModifPVSTests
    Inherits TestBase

    Public Sub New()
        Sql("INSERT INTO FournMag (id, type, raison_sociale, initiales) VALUES (1, 2, 'Magasin A', 'MA'), (2, 2, 'Magasin B', 'MB'), (5, 3, 'Dépôt', 'DEP')")
        ' The depot holds articles 10 and 11 with their average purchase prices, while article 12
        ' is only in store 1.
        Sql("INSERT INTO StockMag (idMag, idArt, quantite, prixVente, prixAchatMoy) VALUES (5, 10, 50, 12, 4.25), (5, 11, 50, 30, 9.5), (1, 10, 1, 10, 0), (2, 10, 1, 11, 0), (1, 11, 1, 40, 0), (1, 12, 1, 60, 0)")
    End Sub

    <Fact>
    Public Sub BciFileForTwoStoresGivesTwoOrdersFromTheDepotAtDepotPrices()
        Syvoza.slCommun.defs.gIdDepot = 5
        Dim messages As New List(Of String)
        ' Answers: the file, whose name gives the order number, the date asked, and the final
        ' message.
        Answer(WriteFile("BCI1.csv", "Article;Magasin;Quantité", "10;MA;2", "11;MB;3", "10;MB;1"), New Date(2026, 5, 2), Keep(messages))
        ImportBCI.Start()

        ' Each order has the depot as idMag and the store as idFourn, with the depot's average
        ' purchase price and sale price. MB's two lines share one order, hence two orders.
        Assert.Equal({"5|1|BCI1|10|2|4,25|12", "5|2|BCI1|11|3|9,5|30", "5|2|BCI1|10|1|4,25|12"},
                     Query("SELECT c.idMag, c.idFourn, c.numero, l.idArt, l.quantiteCom, l.prixAchat, l.prixVente FROM Commande c JOIN LigneCom l ON l.idCom = c.id ORDER BY l.id").
                         Select(Function(r) $"{r(0)}|{r(1)}|{r(2)}|{r(3)}|{CDec(r(4)):0.##}|{CDec(r(5)):0.##}|{CDec(r(6)):0.##}"))
        Assert.Contains("2 bons de commande internes ont été créés", Assert.Single(messages))
    End Sub

    <Fact>
    Public Sub BciWithoutDepotStopsBeforeAskingTheFile()
        Dim messages As New List(Of String)
        ' Only one answer is queued: with gIdDepot left at 0, the refusal must come before any
        ' file is asked.
        Answer(Keep(messages))
        ImportBCI.Start()
        Assert.Contains("Vous devez définir un dépôt", Assert.Single(messages))
    End Sub

    <Theory>
    <InlineData("10;MA", "chaque ligne doit contenir 3 données")>
    <InlineData("10;MZ;1", "code magasin incorrect")>
    <InlineData("12;MA;1", "code article invalide")>
    Public Sub BciBadLineStopsWithItsMessageAndNothingSaved(line As String, message As String)
        Syvoza.slCommun.defs.gIdDepot = 5
        Dim messages As New List(Of String)
        Answer(WriteFile("BCI2.csv", "Article;Magasin;Quantité", "10;MA;2", line), Date.Today, Keep(messages))
        ImportBCI.Start()
        Assert.Contains(message, Assert.Single(messages))
        Assert.Empty(Query("SELECT id FROM Commande"))
    End Sub

    <Fact>
    Public Sub PvsFileSetsSalePriceInEveryStoreRowOfItsArticlesOnly()
        Dim messages As New List(Of String)
        Answer(WriteFile("taux.csv", "Article;Taux", "10;20%", "11;50%"), Keep(messages))
        ModifPVS.Start()
        ' pvSolde is the sale price less the rate: at 20%, 10 gives 8, 11 gives 8,8 and the
        ' depot's 12 gives 9,6. Article 12 is not in the file and stays null.
        Assert.Equal({"1|10|8", "1|11|20", "1|12|", "2|10|8,8", "5|10|9,6", "5|11|15"}, PvSolde())
        Assert.Contains("Opération terminée avec succès", Assert.Single(messages))
    End Sub

    <Fact>
    Public Sub PvsBadLineStopsThereWithTheLinesBeforeApplied()
        Dim messages As New List(Of String)
        Answer(WriteFile("taux.csv", "Article;Taux", "10;20%", "11", "12;10%"), Keep(messages), Keep(messages))
        ModifPVS.Start()
        Assert.Equal({"1|10|8", "1|11|", "1|12|", "2|10|8,8", "5|10|9,6", "5|11|"}, PvSolde())
        Assert.Contains("Ligne 3: Erreur de format de fichier", Assert.Single(messages))
    End Sub

    Private Shared Function PvSolde() As IEnumerable(Of String)
        ' A null price is shown as an empty field.
        Return Query("SELECT idMag, idArt, pvSolde FROM StockMag ORDER BY idMag, idArt").
            Select(Function(r) $"{r(0)}|{r(1)}|{If(IsDBNull(r(2)), "", CDec(r(2)).ToString("0.##"))}")
    End Function
End Class
