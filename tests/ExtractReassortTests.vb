Imports ClosedXML.Excel
Imports extSolreNex
Imports Syvoza.slCommun

Public Class ExtractReassortTests
    Inherits TestBase

    Public Sub New()
        ' Magasin A and B are the extract's stores, F1 and F2 supply models M10 and M20, and row 5
        ' becomes the depot through gIdDepot below.
        Sql("INSERT INTO FournMag (id, type, raison_sociale, initiales) VALUES (1, 2, 'Magasin A', 'MA'), (2, 2, 'Magasin B', 'MB'), (3, 1, 'F1', 'F1'), (4, 1, 'F2', 'F2'), (5, 3, 'Dépôt', 'DEP')")
        Sql("INSERT INTO Categorie (id, nom) VALUES (1, 'Cat1')")
        Sql("INSERT INTO SousCategorie (id, idCat, nom) VALUES (1, 1, 'SC1')")
        Sql("INSERT INTO Model (id, nom, idFourn, idCat, idSCat) VALUES (10, 'M10', 3, 1, 1), (20, 'M20', 4, 1, 1)")
        Sql("INSERT INTO Article (id, idMod, ean, dernierPA) VALUES (100, 10, '111', 5), (200, 20, '222', 5)")
        ' Article 100 has 4 in store 1, 6 in store 2 and 50 in the depot; article 200 is only in
        ' store 1, with 2.
        Sql("INSERT INTO StockMag (idMag, idArt, quantite, prixVente, prixAchatMoy) VALUES (1, 100, 4, 10, 5), (2, 100, 6, 10, 5), (1, 200, 2, 10, 5), (5, 100, 50, 10, 5)")
        ' Only the first two sales fall inside the June analysis period set below; article 200's
        ' July sale is outside it.
        Sql("INSERT INTO StatVente (idMag, idArt, date, quantite, montant) VALUES (1, 100, '2026-06-05', 3, 30), (2, 100, '2026-06-06', 1, 10), (1, 200, '2026-07-10', 9, 90)")
        Sql("INSERT INTO Commande (id, idMag, idFourn, numero, dateCom, dateLiv, tempo) VALUES (1, 1, 3, 'C1', '2026-06-20', '2026-07-01', 0)")
        Sql("INSERT INTO LigneCom (idCom, idArt, quantiteCom, quantiteRest, prixAchat, prixVente) VALUES (1, 100, 5, 5, 5, 10)")
        ' These rows feed the dates extract: two store-1 purchases of article 100, one depot
        ' purchase, and a negative quantity for article 200.
        Sql("INSERT INTO StatAchat (idMag, idArt, date, quantite) VALUES (1, 100, '2026-05-01', 4), (1, 100, '2026-05-20', 2), (5, 100, '2026-04-15', 50), (1, 200, '2026-05-25', -1)")
        ' Store 1's till day has a StatMag row and store 2's has none, which puts store 2's day in
        ' the header's till list.
        Sql("INSERT INTO Caisse (id, idMag, date, closed, fondCaisse, empreinte) VALUES (1, 1, '2026-06-05', 1, 0, ''), (2, 2, '2026-06-06', 1, 0, '')")
        Sql("INSERT INTO StatMag (idmag, date) VALUES (1, '2026-06-05')")
        Syvoza.slCommun.defs.gIdDepot = 5
        extSolreNex.defs.MagList = New List(Of ListItem) From {New ListItem(1, "MA"), New ListItem(2, "MB")}
        extSolreNex.defs.MaxMag = 2
        extSolreNex.defs.AnalysisStartDate = New Date(2026, 6, 1)
        extSolreNex.defs.AnalysisEndDate = New Date(2026, 6, 30)
    End Sub

    ''' <summary>
    ''' The saved workbook's first sheet: its data rows (from Excel row 9) as their cells joined, and
    ''' the header cells, the filters being pushed below the data by the inserted rows.
    ''' </summary>
    Private Shared Function DataRows(fileName As String, lastCol As Integer, ByRef header As String, ByRef sheets As Integer) As List(Of String)
        Using book As New XLWorkbook(fileName)
            sheets = book.Worksheets.Count
            Dim sheet = book.Worksheet(1)
            Dim last As Integer = sheet.LastRowUsed.RowNumber
            ' Column C of rows 3, 4 and 6 holds the period, the stores and the tills without
            ' statistics, and the last three used rows hold the supplier, category and subcategory
            ' filters.
            header = String.Join("|", {3, 4, 6, last - 2, last - 1, last}.Select(Function(r) sheet.Cell(r, 3).GetString))
            ' Range(9, last) only bounds the scan: TakeWhile ends it at the first empty column A,
            ' and formula cells give '=' plus their A1 text, so the formula is checked rather than
            ' its value.
            Return Enumerable.Range(9, last).TakeWhile(Function(r) Not sheet.Cell(r, 1).IsEmpty).Select(Function(r) String.Join("|",
                Enumerable.Range(1, lastCol).Select(Function(c) If(sheet.Cell(r, c).HasFormula, "=" & sheet.Cell(r, c).FormulaA1, sheet.Cell(r, c).GetString)))).ToList
        End Using
    End Function

    <Fact>
    Public Sub ReassortGivesOneRowPerStoreAndArticleWithTheModelFormula()
        Dim header As String = Nothing, sheets As Integer
        Dim rows = DataRows(New ExtractReassort().Extract(), 15, header, sheets)
        Assert.Equal($"{New Date(2026, 6, 1):d} - {New Date(2026, 6, 30):d}|MA, MB|Magasin B le 06/06/26|Tous|Toutes|Toutes", header)
        ' MA/100: depot stock 50, store stock 4, 3 sold in June, and 5 still due on order C1,
        ' delivered 01/07. MA/200 has no depot stock, and its only sale is in July, so it shows 0.
        ' MB/100 has 1 sale and no order of its own.
        Assert.Equal({$"MA|Magasin A|100|M10|F1|Cat1|SC1|111||=K9+L9|50|4|3|5|{New Date(2026, 7, 1):d}",
                      "MA|Magasin A|200|M20|F2|Cat1|SC1|222||=K10+L10|0|2|0|0|",
                      "MB|Magasin B|100|M10|F1|Cat1|SC1|111||=K11+L11|50|6|1|0|"}, rows)
        Assert.Equal(1, sheets)
    End Sub

    ''' <summary>OK with no store checked is refused; at the next idle time the dialog is still open for a store.</summary>
    <Fact>
    Public Sub StartKeepsTheParametersOpenUntilAStoreIsChecked()
        Dim messages As New List(Of String)
        Dim clicks As Integer
        ' Runs at each idle time while Start shows its dialog: first with no store checked, then
        ' with only the second store (MB) checked, clicking the accept button each time.
        Dim drive As EventHandler = Sub()
                                        Dim dlg = Application.OpenForms.OfType(Of frmExtractParams).FirstOrDefault
                                        ' Idle also fires when no parameters dialog is shown, and
                                        ' then nothing is done.
                                        If dlg Is Nothing OrElse Not dlg.Visible Then Return
                                        Dim stores = dlg.Controls.OfType(Of CheckedListBox).Single
                                        For i = 0 To stores.Items.Count - 1
                                            stores.SetItemChecked(i, clicks > 0 AndAlso i = 1)
                                        Next
                                        clicks += 1
                                        dlg.AcceptButton.PerformClick()
                                    End Sub
        AddHandler Application.Idle, drive
        ' The first answer takes the refusal message, the second takes the final file message and
        ' answers it No.
        Answer(Keep(messages), Keep(messages, DialogResult.No))
        Try
            ExtractReassort.Start()
        Finally
            ' Removed even on failure, so the handler cannot drive dialogs of later tests.
            RemoveHandler Application.Idle, drive
        End Try
        Assert.Equal("Choisissez au moins un magasin", messages(0))
        Assert.StartsWith("Le fichier ", messages(1))
        Assert.Equal({"MB"}, extSolreNex.defs.MagList.Select(Function(m) m.Value))
    End Sub

    <Fact>
    Public Sub SupplierFilterThenNoSalesFilterDropTheirRows()
        Dim header As String = Nothing, sheets As Integer
        extSolreNex.defs.FournFilter = New ListItem(4, "F2")
        ' Supplier F2 (id 4) owns only model M20, so only MA's article 200 remains; the fields
        ' kept are initials, article and supplier.
        Assert.Equal({"MA|200|F2"}, DataRows(New ExtractReassort().Extract(), 5, header, sheets).Select(Function(r) String.Join("|", r.Split("|"c).Where(Function(x, i) i = 0 OrElse i = 2 OrElse i = 4))))
        Assert.EndsWith("|F2|Toutes|Toutes", header)

        extSolreNex.defs.FournFilter = New ListItem(-1, "Tous")
        extSolreNex.defs.ExcludeVentes0 = True
        ' With ExcludeVentes0 set, MA/200 is dropped because its only sale is outside the period;
        ' the name field is removed from each row.
        Assert.Equal({"MA|100", "MB|100"}, DataRows(New ExtractReassort().Extract(), 3, header, sheets).Select(Function(r) String.Join("|", r.Split("|"c).Where(Function(x, i) i <> 1))))
    End Sub

    <Fact>
    Public Sub ReassortDatesGivesLastPurchaseDatesAsText()
        Dim header As String = Nothing, sheets As Integer
        Dim rows = DataRows(New ExtractReassortDates().Extract(), 12, header, sheets)
        Assert.Equal($"{New Date(2026, 6, 1):d} - {New Date(2026, 6, 30):d}|MA, MB|Magasin B le 06/06/26|Tous|Toutes|Toutes", header)
        ' Column K is the store's latest purchase date, 20/05 of the two for MA/100. Column L is
        ' the depot's, 15/04, shown for both stores. MA/200's only purchase has a negative
        ' quantity and gives no date.
        Assert.Equal({$"MA|Magasin A|100|M10|F1|Cat1|SC1|111||=A9&""-""&C9|{New Date(2026, 5, 20):d}|{New Date(2026, 4, 15):d}",
                      "MA|Magasin A|200|M20|F2|Cat1|SC1|222||=A10&""-""&C10||",
                      $"MB|Magasin B|100|M10|F1|Cat1|SC1|111||=A11&""-""&C11||{New Date(2026, 4, 15):d}"}, rows)
    End Sub

    <Fact>
    Public Sub CaissesSansStatsNamesOnlyTheTillDayWithoutStatistic()
        ' Store 1's till of 05/06 has its StatMag row, so only store 2's till of 06/06 is named.
        Assert.Equal({"Magasin B le 06/06/26"}, Helper.GetCaissesSansStats(New List(Of Integer) From {1, 2}))
    End Sub

    <Theory>
    <InlineData("A", 1)>
    <InlineData("Z", 26)>
    <InlineData("AA", 27)>
    <InlineData("AZ", 52)>
    Public Sub ExcelColumnNamesAndNumbersGoBothWays(name As String, number As Integer)
        Assert.Equal(number, Helper.ExcelColNumberFromName(name))
        ' Each name is checked both ways: AA is 26 + 1 = 27 and AZ is 26 + 26 = 52.
        Assert.Equal(name, Helper.ExcelColNameFromNumber(number))
    End Sub
End Class
