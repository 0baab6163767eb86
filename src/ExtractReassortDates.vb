' Builds an Excel workbook from a template, listing each article stocked in each selected store
' with its last purchase date in that store and in the depot. Start shows the parameter dialog,
' then creates the extractor and calls Extract. The constructor copies the template to a new file
' and opens it. Extract reads stock, purchases and sales through one data context, writes the
' header, appends rows by copying a template row, then removes that row and saves. The stores and
' filters come from the shared globals in defs, so they must be set before Extract runs.
Imports System.IO
Imports C1.C1Excel
Imports Syvoza.slBons.defs
Imports Syvoza.slCommun
Imports Syvoza.slTools
Imports Syvoza.slTools.cTools
Imports Syvoza.slTools.JSON
Imports extSolreNex.clsSyvozaEntities

Public Class ExtractReassortDates
    ''' <summary>
    ''' One stock line of a store, joined with its article, model, supplier, store and category
    ''' names.
    ''' </summary>
    Private Class artInfo
        Public IdArt As Long
        Public idMag As Integer
        Public codeMag As String
        Public nomMag As String
        Public EAN As String
        Public fourn As String
        Public model As String
        Public categ As String
        Public sCat As String
        Public stockMag As Decimal
        Public IdFourn As Integer
        Public IdCat As Integer
        Public IdScat As Integer
    End Class
    ''' <summary>
    ''' Latest positive purchase date of one article in one store or in the depot.
    ''' </summary>
    Private Class achInfo
        Public IdArt As Long
        Public idMag As Integer
        Public dateDernierAchatMag As Date
    End Class

    ''' <summary>
    ''' Zero-based sheet columns that are written as plain values. DateDernierAchatMag jumps to 10,
    ''' so column 9 is not a member and keeps the template formula that AddDataRow copies.
    ''' CodeEANInner is never filled, but because it is listed it gets no formula either.
    ''' </summary>
    Private Enum colDef
        codeMag = 0
        nomMag
        codeSyvoza
        model
        fourn
        categ
        sousCateg
        codeEAN
        CodeEANInner
        DateDernierAchatMag = 10
        DateDerniereEntreeEntrepot
    End Enum

    ReadOnly _fileName As String
    ReadOnly xlBook As C1XLBook
    ReadOnly sheet As XLSheet
    ''' <summary>
    ''' Zero-based index of the template row (Excel row 9). Its formulas, styles and height are
    ''' copied into each new row.
    ''' </summary>
    Dim _modelRow As Integer = 8
    ''' <summary>
    ''' Next row to fill. It starts just below the template row and grows by one for each data row.
    ''' </summary>
    Dim _lastRow As Integer = 9
    Dim _idMagList As List(Of Integer)
    Dim _idFournList As List(Of Integer)
    Dim _strCaissesSansStats As String = ""
    ''' <summary>
    ''' Indexes of the columns that receive values, so AddDataRow copies formulas only into the
    ''' other columns.
    ''' </summary>
    ReadOnly _dataColList As List(Of Integer) = EnumExtentions.ToIntList(GetType(colDef))

    Public Sub New()
        Try
            ' Suffix counter, used only when a file with the current minute's timestamp already
            ' exists, which gives _1, _2 and so on.
            Dim i = 1
            _fileName = $"{Application.StartupPath}\Data\ReassortDates_{Now:yyyyMMdd_hhmm}.xlsx"
            While File.Exists(_fileName)
                _fileName = $"{Application.StartupPath}\Data\ReassortDates_{Now:yyyyMMdd_hhmm}_{i}.xlsx"
                i += 1
            End While

            ' The template is copied so that it is never modified. The copy is then loaded and its
            ' first sheet is used.
            File.Copy(ModelFileExtractReassortDates, _fileName, True)

            xlBook = New C1XLBook
            xlBook.Load(_fileName)
            sheet = xlBook.Sheets(0)
        Catch ex As Exception
            ' Any failure, including a missing template, surfaces as SyvozaException naming the
            ' target file.
            Throw New SyvozaException("Erreur de création du fichier Excel: " + _fileName, ex)
        End Try
    End Sub

    Public Shared Sub Start()
        Using dlg As New frmExtractParams
            ' Cancelling the dialog creates no file, because the extractor is only built
            ' afterwards.
            If dlg.ShowDialog() <> DialogResult.OK Then Return
        End Using
        Dim fileName As String = New ExtractReassortDates().Extract()
        If SyvozaMessage.Show($"Le fichier {fileName} a été généré", "Voulez-vous l'ouvrir ?", "Extraction dates réassort", SyvozaMessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' Process.Start opens the saved workbook with the application associated with .xlsx
            ' files.
            Process.Start(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Writes one row per store and article stocked there, for the stores, suppliers, category and
    ''' sub-category of defs, with the last purchase dates, saves the workbook and returns its name.
    ''' </summary>
    Public Function Extract() As String
        ' Store ids drive the stock, purchase and sales queries. The stores without statistics are
        ' joined into text for the header.
        _idMagList = MagList.Select(Function(m) m.ID).ToList
        _strCaissesSansStats = String.Join(", ", Helper.GetCaissesSansStats(_idMagList))
        Using db As New dcSolrenexDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
            _idFournList = Helper.GetFournIds(db)
            ' Stock lines of the selected stores and suppliers, optionally narrowed to one
            ' category and sub-category (an ID of -1 means no filter). They are ordered by store
            ' initials, then article id, so the rows group by store.
            Dim lArt = (From s In db.StockMag
                        Join a In db.Article On s.idArt Equals a.id
                        Join m In db.Model On a.idMod Equals m.id
                        Join f In db.FournMag On m.idFourn Equals f.id
                        Join mg In db.FournMag On s.idMag Equals mg.id
                        Join c In db.Categorie On m.idCat Equals c.id
                        Join sc In db.SousCategorie On m.idSCat Equals sc.id
                        Where _idMagList.Contains(s.idMag) AndAlso _idFournList.Contains(m.idFourn) AndAlso
                            (CatFilter.ID = -1 OrElse m.idCat = CatFilter.ID) AndAlso (SCatFilter.ID = -1 OrElse m.idSCat = SCatFilter.ID)
                        Order By mg.initiales, a.id
                        Select New artInfo With {.IdArt = a.id, .idMag = s.idMag, .codeMag = mg.initiales, .nomMag = mg.raison_sociale,
                            .EAN = a.ean, .fourn = f.raison_sociale, .model = m.nom, .categ = c.nom, .sCat = sc.nom, .stockMag = s.quantite,
                            .IdFourn = m.idFourn, .IdCat = m.idCat, .IdScat = m.idSCat}).ToList
            ' The depot's purchases are read alongside the stores' to give the warehouse-entry
            ' date, and its stock feeds the zero-stock filter.
            Dim idDepot As Integer = Syvoza.slCommun.defs.gIdDepot
            ' Last positive purchase of each article in each store and in the depot.
            Dim achats = (From sa In db.StatAchats
                          Where (_idMagList.Contains(sa.idMag) OrElse sa.idMag = idDepot) AndAlso sa.quantite > 0
                          Group By sa.idArt, sa.idMag Into dte = Max(sa.date)
                          Select New achInfo With {.IdArt = idArt, .idMag = idMag, .dateDernierAchatMag = dte}).ToDictionary(Function(x) $"{x.IdArt}/{x.idMag}")
            ' Depot quantity per article. ToDictionary throws if the depot has two stock lines for
            ' one article.
            Dim stockEntrepot = (From s In db.StockMag Where s.idMag = idDepot).ToDictionary(Function(s) s.idArt, Function(s) s.quantite)
            ' Sales quantity per article and store over the analysis period, both bounds included,
            ' keyed like the purchases as "idArt/idMag".
            Dim ventes = (From sv In db.StatVente
                          Where _idMagList.Contains(sv.idMag) AndAlso sv.date >= AnalysisStartDate AndAlso sv.date <= AnalysisEndDate
                          Group By sv.idArt, sv.idMag Into qtt = Sum(sv.quantite)
                          Select idArt, idMag, qtt).ToDictionary(Function(v) $"{v.idArt}/{v.idMag}", Function(v) v.qtt)

            PrepareHeader()
            For Each item In lArt
                ' An article with no depot stock line counts as having zero depot stock.
                If ExcludeStockEntrepot0 AndAlso (Not stockEntrepot.ContainsKey(item.IdArt) OrElse stockEntrepot(item.IdArt) = 0) Then Continue For
                ' Likewise, an article with no sales for this store in the period counts as having
                ' zero sales.
                If ExcludeVentes0 AndAlso (Not ventes.ContainsKey($"{item.IdArt}/{item.idMag}") OrElse ventes($"{item.IdArt}/{item.idMag}") = 0) Then Continue For
                Dim achatMag As achInfo = Nothing
                Dim achatEntrepot As achInfo = Nothing
                ' A missing key leaves the achInfo as Nothing, so the null-conditional gives an
                ' empty Nullable and the cell gets an empty string. Otherwise the date is
                ' formatted with the short date pattern.
                achats.TryGetValue($"{item.IdArt}/{item.idMag}", achatMag)
                achats.TryGetValue($"{item.IdArt}/{idDepot}", achatEntrepot)
                AddDataRow(item, $"{achatMag?.dateDernierAchatMag:d}", $"{achatEntrepot?.dateDernierAchatMag:d}")
            Next
        End Using
        ' The model row is removed once every row has taken its formulas and styles.
        sheet.Rows.Remove(sheet.Rows(_modelRow))
        xlBook.Save(_fileName)
        Return _fileName
    End Function

    ''' <summary>
    ''' Fills the header cells (row, column) with the period, store names, stores without
    ''' statistics, generation date and time, and the filter labels. "Tous" or "Toutes" stands for
    ''' an ID of -1.
    ''' </summary>
    Private Sub PrepareHeader()
        sheet(2, 2).Value = $"{AnalysisStartDate:d} - {AnalysisEndDate:d}"
        ' Aggregate without a seed throws on an empty sequence, so MagList must hold at least one
        ' store.
        sheet(3, 2).Value = MagList.Select(Function(m) m.Value).Aggregate(Function(x, y) x + ", " + y)
        sheet(5, 2).Value = _strCaissesSansStats
        sheet(2, 12).Value = Now.ToShortDateString
        sheet(3, 12).Value = Now.ToShortTimeString

        If FournFilter.ID = -1 Then
            sheet(14, 2).Value = "Tous"
        Else
            sheet(14, 2).Value = FournFilter.Value

        End If
        If CatFilter.ID = -1 Then
            sheet(15, 2).Value = "Toutes"
        Else
            sheet(15, 2).Value = CatFilter.Value

        End If
        If SCatFilter.ID = -1 Then
            sheet(16, 2).Value = "Toutes"
        Else
            sheet(16, 2).Value = SCatFilter.Value

        End If


    End Sub

    ''' <summary>
    ''' Copies the template row's formulas, styles and height into _lastRow, writes the item's
    ''' values, then inserts an empty row below so the next call has room.
    ''' </summary>
    Private Sub AddDataRow(item As artInfo, dateDernierAchatMag As String, dateDerniereEntreeEntrepot As String)
        For c As Integer = 0 To sheet.Columns.Count - 1
            If Not _dataColList.Contains(c) Then
                ' Rows are zero-based here but one-based in formulas, so template references to
                ' row 9 become the new row's number. For the first data row, where _lastRow is 9,
                ' "9" is replaced by "10".
                sheet(_lastRow, c).Formula = sheet(_modelRow, c).Formula.Replace(_modelRow + 1, _lastRow + 1)

            End If
            sheet(_lastRow, c).Style = sheet(_modelRow, c).Style
            sheet.Rows(_lastRow).Height = sheet.Rows(_modelRow).Height
        Next

        sheet(_lastRow, colDef.codeMag).Value = item.codeMag
        sheet(_lastRow, colDef.nomMag).Value = item.nomMag
        sheet(_lastRow, colDef.codeSyvoza).Value = item.IdArt
        sheet(_lastRow, colDef.model).Value = item.model
        sheet(_lastRow, colDef.fourn).Value = item.fourn
        sheet(_lastRow, colDef.categ).Value = item.categ
        sheet(_lastRow, colDef.sousCateg).Value = item.sCat
        sheet(_lastRow, colDef.codeEAN).Value = item.EAN
        sheet(_lastRow, colDef.DateDernierAchatMag).Value = dateDernierAchatMag
        sheet(_lastRow, colDef.DateDerniereEntreeEntrepot).Value = dateDerniereEntreeEntrepot
        _lastRow += 1
        ' Inserting shifts any rows below down, so later template content stays beneath the data.
        sheet.Rows.Insert(_lastRow)
    End Sub
End Class
