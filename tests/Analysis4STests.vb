Imports ClosedXML.Excel
Imports extSolreNex
Imports Syvoza.slCommun

''' <summary>
''' xUnit builds a new instance for each test, so the constructor's seeding and global settings run
''' before every test. In the seed, stores 1 and 2 have type 2, FournMag 3 and 4 are the models'
''' idFourn, and 5 is set as the depot.
''' </summary>
Public Class Analysis4STests
    Inherits TestBase

    Public Sub New()
        Sql("INSERT INTO FournMag (id, type, raison_sociale, initiales) VALUES (1, 2, 'Magasin A', 'MA'), (2, 2, 'Magasin B', 'MB'), (3, 1, 'F1', 'F1'), (4, 1, 'F2', 'F2'), (5, 3, 'Dépôt', 'DEP')")
        Sql("INSERT INTO Categorie (id, nom) VALUES (1, 'Cat1'), (2, 'Cat2')")
        Sql("INSERT INTO SousCategorie (id, idCat, nom) VALUES (1, 1, 'SC1'), (2, 2, 'SC2')")
        Sql("INSERT INTO Model (id, nom, idFourn, idCat, idSCat) VALUES (10, 'M10', 3, 1, 1), (20, 'M20', 3, 1, 1), (30, 'M30', 4, 2, 2)")
        Sql("INSERT INTO Article (id, idMod, ean, dernierPA) VALUES (100, 10, '111', 5), (200, 20, '222', 4), (300, 30, '333', 10)")
        Sql("INSERT INTO StockMag (idMag, idArt, quantite, prixVente, prixAchatMoy) VALUES (1, 100, 8, 10, 5), (2, 100, 2, 12, 5), (1, 200, 40, 20, 4), (2, 200, 0, 20, 4), (1, 300, 3, 30, 10), (2, 300, 1, 30, 10), (5, 100, 50, 10, 5)")
        ' In the four weeks from Monday 8 June, article 100 sells 2 for 20 on 9 June, 1 for 12 on
        ' 16 June and 2 for 20 on 30 June. The sale of 3 for 30 on 15 May counts only in the full
        ' period from 1 May.
        Sql("INSERT INTO StatVente (idMag, idArt, date, quantite, montant) VALUES (1, 100, '2026-06-09', 2, 20), (1, 100, '2026-06-30', 2, 20), (2, 100, '2026-06-16', 1, 12), " &
            "(1, 200, '2026-06-23', 1, 60), (1, 300, '2026-06-10', 4, 120), (1, 100, '2026-05-15', 3, 30)")
        ' Article 100 first enters the depot (store 5) on 1 March, and article 200 on 1 June.
        ' Article 300 has no purchase rows at all.
        Sql("INSERT INTO StatAchat (idMag, idArt, date, quantite) VALUES (1, 100, '2026-03-01', 10), (2, 100, '2026-06-20', 3), (5, 100, '2026-03-01', 50), (5, 200, '2026-06-01', 5), (5, 200, '2026-06-10', 5)")
        Syvoza.slCommun.defs.gIdDepot = 5
        extSolreNex.defs.MagList = New List(Of ListItem) From {New ListItem(1, "MA"), New ListItem(2, "MB")}
        extSolreNex.defs.MaxMag = 2
        extSolreNex.defs.AnalysisStartDate = New Date(2026, 5, 1)
        extSolreNex.defs.AnalysisEndDate = New Date(2026, 6, 30)
        extSolreNex.defs.maxSemStock = 10
        extSolreNex.defs.minStock = 5
    End Sub

    <Fact>
    Public Sub ExtraireWithMinDateListsOnlyArticlesFirstEnteredInTheDepotSince()
        extSolreNex.defs.HasDateMinEntreeEntrepot = True
        extSolreNex.defs.DateMinEntreeEntrepot = New Date(2026, 5, 1)
        Using form As New Extract4SV4
            form.ListArticles()
            Dim items = CType(form.Controls("lv4S"), ListView).Items.Cast(Of ListViewItem)
            Assert.Equal({200L}, items.Select(Function(i) CLng(i.Tag)))
            Assert.True(items.Single.Checked)
            Assert.True(form.Controls("cmd4Sprocess").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TraiterGivesRowsByCategoryRankThenFourWeekAmountWithStoreColumns()
        ' The file name returned by Process is then opened with ClosedXML to read the written
        ' cells.
        Dim fileName As String = New Analysis4S().Process(New List(Of Long) From {100, 200, 300})
        Using book As New XLWorkbook(fileName)
            Dim sheet = book.Worksheet(1)
            ' Excel row 9 is the first data row (one header row inserted); columns are 0-based + 1.
            Dim cell = Function(row As Integer, col As Integer) sheet.Cell(row, col + 1).GetString
            ' Both Cat1 articles come before Cat2's 300. Within Cat1, 200 comes first because its
            ' four-week amount of 60 beats the 52 of article 100.
            Assert.Equal({"200", "100", "300"}, {cell(9, 2), cell(10, 2), cell(11, 2)})
            Assert.Equal({"Cat1", "M20", "F1", "20"}, {cell(9, 9), cell(9, 5), cell(9, 4), cell(9, 11)})
            ' Weeks from Monday 8 June: article 100 sold 2 in the first and the last, 1 in the second.
            Assert.Equal({"2", "20", "1", "12", "", "", "2", "20", "5", "52"},
                         {cell(10, 14), cell(10, 15), cell(10, 16), cell(10, 17), cell(10, 18), cell(10, 19), cell(10, 20), cell(10, 21), cell(10, 40), cell(10, 41)})
            ' Over the full period, 5 + 3 = 8 units and 52 + 30 = 82 sold.
            Assert.Equal({"8", "82"}, {cell(10, 38), cell(10, 39)})
            Assert.Equal("50", cell(10, 26))
            ' Store columns: sales, stock, weeks of stock, then MB's five columns.
            Assert.Equal({"MA - Vtes Qté 4 dern sem", "MB - Vtes Qté 4 dern sem"}, {cell(7, 48), cell(7, 53)})
            ' MA has 8 in stock and sold 4 in four weeks, one a week, which gives 8 weeks of
            ' stock. Its 3 units of article 300 at the same rate give the 3 weeks in row 11.
            Assert.Equal({"4", "8", "8", "1", "2", "3"}, {cell(10, 48), cell(10, 49), cell(10, 50), cell(10, 53), cell(10, 54), cell(10, 55)})
            ' Over maxSemStock only a stock under minStock shows, and without sales the same.
            Assert.Equal({"", "", "", "", "0", ""}, {cell(9, 48), cell(9, 49), cell(9, 50), cell(9, 53), cell(9, 54), cell(9, 55)})
            ' MB has no sales of article 300, yet its stock of 1 is under minStock 5, so only that
            ' cell shows.
            Assert.Equal({"4", "3", "3", "", "1", ""}, {cell(11, 48), cell(11, 49), cell(11, 50), cell(11, 53), cell(11, 54), cell(11, 55)})
            ' sheet.Cell is 1-based, so column 53 here is the lambda's 52, MA's fifth column. It
            ' multiplies its left neighbour by column N of the same row.
            Assert.Equal("INDIRECT(ADDRESS(ROW(),COLUMN()-1))*N10", sheet.Cell(10, 53).FormulaA1)
            Assert.Equal("TOTAUX", cell(13, 47))
            ' With FALSE the texts are read in R1C1 style. The sum spans data rows 9 to 11 of the
            ' cell's own column and stays blank when it is zero.
            Dim total As String = "IF(SUM(INDIRECT(""L9C"",FALSE):INDIRECT(""L11C"",FALSE))<>0,SUM(INDIRECT(""L9C"",FALSE):INDIRECT(""L11C"",FALSE)),"""")"
            ' Sheet columns 52, 53, 57 and 58 are each store's fourth and fifth columns, the only
            ' ones given a total.
            Assert.Equal({total, total, total, total}, {52, 53, 57, 58}.Select(Function(c) sheet.Cell(13, c).FormulaA1))
            ' Column 58 is MB's fifth column, so nothing follows the last store's columns.
            Assert.Equal(58, sheet.LastColumnUsed.ColumnNumber)
        End Using
    End Sub
End Class
