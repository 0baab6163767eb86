Imports extSolreNex
Imports PdfSharp.Pdf.IO

Public Class ImportBCTests
    Inherits TestBase

    ''' <summary>
    ''' Store columns are named by their initials before ' Qté'; the column headed x names no store.
    ''' </summary>
    Private Const Header As String = "Article;Fournisseur;Désignation;Total;MA Qté;x;MB Qté"
    Private ReadOnly bcPath As String = Path.Combine(Application.StartupPath, "BC")

    Public Sub New()
        Sql("INSERT INTO FournMag (id, type, raison_sociale, initiales, email, remise) VALUES (1, 2, 'Magasin A', 'MA', '', NULL), (2, 2, 'Magasin B', 'MB', '', NULL), (3, 1, 'F1', 'F1', 'f1@example.org', 5), (4, 1, 'F2', 'F2', 'f2@example.org', NULL)")
        Sql("INSERT INTO Article (id, idMod, dernierPA) VALUES (10, 1, 4.5), (11, 1, 7)")
        Sql("INSERT INTO StockMag (idMag, idArt, quantite, prixVente, prixAchatMoy) VALUES (1, 10, 0, 10, 0), (2, 10, 0, 11, 0), (1, 11, 0, 20, 0), (2, 11, 0, 21, 0)")
        ' The folder is emptied so that only this test's PDFs are counted.
        If Directory.Exists(bcPath) Then Directory.Delete(bcPath, True)
    End Sub

    <Fact>
    Public Sub FileForTwoStoresAndTwoSuppliersGivesFourOrdersAndOnePdfPerSupplier()
        ' The last line is empty and gives no order; the date answered becomes each order's
        ' dateLiv.
        Answer(WriteFile("BC42.csv", Header, "10;F1;a;5;2;;3", "11;F2;b;5;1;;4", ";;;;;;"), New Date(2026, 4, 1))
        ImportBC.Start()

        Dim orders = Query("SELECT c.idMag, c.idFourn, c.numero, c.dateLiv, c.remise, l.idArt, l.quantiteCom, l.prixAchat, l.prixVente FROM Commande c JOIN LigneCom l ON l.idCom = c.id ORDER BY c.idFourn, c.idMag")
        ' One order per store and supplier, with the purchase price from the article's dernierPA
        ' and the sale price from that store's StockMag row, e.g. 11 for article 10 in MB.
        Assert.Equal({"1|3|BC42|10|2|4,5|10", "2|3|BC42|10|3|4,5|11", "1|4|BC42|11|1|7|20", "2|4|BC42|11|4|7|21"},
                     orders.Select(Function(r) $"{r(0)}|{r(1)}|{r(2)}|{r(5)}|{CDec(r(6)):0.##}|{CDec(r(7)):0.##}|{CDec(r(8)):0.##}"))
        Assert.All(orders, Sub(r) Assert.Equal(New Date(2026, 4, 1), r(3)))
        ' Only F1 has a remise, 5, and it is copied onto its orders.
        Assert.Equal(5D, CDec(orders(0)(4)))
        Assert.Equal(4, Query("SELECT id FROM Commande").Count)

        ' One PDF per supplier, named with its initials and the day's date, each with 2 pages.
        Dim pdfs = Directory.GetFiles(bcPath).Select(AddressOf Path.GetFileName).OrderBy(Function(f) f).ToList
        Assert.Equal({$"F1_{Now:yyyyMMdd}.pdf", $"F2_{Now:yyyyMMdd}.pdf"}, pdfs)
        For Each pdf In pdfs
            Assert.Equal(2, PdfReader.Open(Path.Combine(bcPath, pdf), PdfDocumentOpenMode.Import).PageCount)
        Next
        ' No per-order PDF named BC_ followed by the order id is left in the temp folder.
        For Each row In Query("SELECT id FROM Commande")
            Assert.Empty(Directory.GetFiles(Path.GetTempPath(), $"BC_{row(0)}_*.pdf"))
        Next
    End Sub

    <Theory>
    <InlineData("10;F9;a;5;2;;3", "Le fournisseur F9 est introuvable")>
    <InlineData("10;F1;a;5;2;;x", "Les cases des quantités doivent être des nombres entiers.")>
    Public Sub BadLineStopsWithItsMessageAndNoOrder(line As String, message As String)
        Dim messages As New List(Of String)
        Answer(WriteFile("BC43.csv", Header, "11;F2;b;1;1;;1", line), New Date(2026, 4, 1), Keep(messages))
        ImportBC.Start()
        Assert.Contains(message, Assert.Single(messages))
        Assert.Empty(Query("SELECT id FROM Commande"))
    End Sub

    <Fact>
    Public Sub UnknownInitialsStopWithTheirMessage()
        Dim messages As New List(Of String)
        Answer(WriteFile("BC44.csv", "Article;Fournisseur;Désignation;Total;MZ Qté", "10;F1;a;5;2"), New Date(2026, 4, 1), Keep(messages))
        ImportBC.Start()
        ' MZ, read from the header, matches no store's initials.
        Assert.Contains("Les initiales <MZ> ne correspondent à aucun magasin", Assert.Single(messages))
        Assert.Empty(Query("SELECT id FROM Commande"))
    End Sub
End Class
