' Exports a restocking report to an Excel workbook copied from a template, with one row per store
' and article held in stock: depot stock, store stock, sales over the analysis period and quantity
' still on order. Start shows the parameter dialog, the constructor copies and loads the template,
' and Extract runs the queries, writes each row and saves. Each data row copies the formulas,
' styles and height of a template model row. When a sheet reaches MAX_ROWS, writing continues on
' the next template sheet. CleanSheets then deletes the model rows and any template sheets left
' unused.
Imports Syvoza.slTools
Imports Syvoza.slTools.GestionConnexion
Imports Syvoza.slTools.SyvozaExcelFuncs
Imports Syvoza.slBons
Imports Syvoza.slCommun.defs
Imports C1.C1Excel
Imports System.IO

Public Class ExtractReassort
    ''' <summary>
    ''' Highest sheet index in the template; CleanSheets deletes sheets from this index down to the
    ''' first unused one.
    ''' </summary>
    Private Const LAST_SHEET_IN_MODEL As Integer = 1
    ''' <summary>
    ''' Row index at which writing moves on to the next sheet, kept under Excel's limit of 1,048,576
    ''' rows per sheet.
    ''' </summary>
    Private Const MAX_ROWS As Integer = 1030000
    ''' <summary>
    ''' Zero-based index of the first data row (Excel row 10), just below the model row at index 8.
    ''' </summary>
    Private Const FIRST_WORKING_ROW As Integer = 9

    ''' <summary>
    ''' Zero-based column indices of the cells that receive data, and so receive no copied formula.
    ''' Column 9 and any column after 14 are absent, so they get the model row's formulas.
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
        QttStockEntrepot = 10
        QttStockMag
        QttVentePeriode
        QttEnCommande
        DateLivrPrev
    End Enum
    ''' <summary>
    ''' One result of the stock query: an article in stock at one store, with its display names and
    ''' ids.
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
    ''' Sales total for one article and store over the analysis period; Extract keys it as
    ''' "IdArt/idMag".
    ''' </summary>
    Private Class vteInfo
        Public IdArt As Long
        Public idMag As Integer
        Public ventesMag As Decimal
    End Class

    Private ReadOnly _fileName As String
    Private ReadOnly xlBook As C1XLBook
    Private ReadOnly sheetList As New List(Of XLSheet)

    ''' <summary>
    ''' Starts at -1 so the first PrepareHeader call selects sheet 0; afterwards it is the index of
    ''' the sheet being written.
    ''' </summary>
    Private currentSheetId As Integer = -1
    ''' <summary>
    ''' Zero-based template row (Excel row 9) that each data row copies; CleanSheets removes it at
    ''' the end.
    ''' </summary>
    Private _modelRow As Integer = 8
    ''' <summary>
    ''' Next zero-based row to write on the current sheet.
    ''' </summary>
    Private _lastRow As Integer = FIRST_WORKING_ROW
    Private _idMagList As List(Of Integer)
    Private _idFournList As List(Of Integer)

    Private _strCaissesSansStats As String = ""
    Private ReadOnly _dataColList As List(Of Integer)

    ''' <summary>
    ''' Names the copy from the current date and minute; while that file exists, suffixes _1, _2 and
    ''' so on are tried. Any failure is rethrown as SyvozaException with the file name.
    ''' </summary>
    Public Sub New()
        _dataColList = EnumExtentions.ToIntList(GetType(colDef))

        Try
            Dim suffix As Integer = 1
            _fileName = $"{Application.StartupPath}\Data\Reassort_{Now:yyyyMMdd_hhmm}.xlsx"
            Do While File.Exists(_fileName)  '  vérif auto
                _fileName = $"{Application.StartupPath}\Data\Reassort_{Now:yyyyMMdd_hhmm}_{suffix}.xlsx"
                suffix += 1
            Loop
            ' The loop has already found a free name, so the copy creates a new file.
            File.Copy(ModelFileExtractReassort, _fileName, True)
            xlBook = New C1XLBook()
            xlBook.Load(_fileName)
        Catch ex As Exception
            Throw New cTools.SyvozaException("Erreur de création du fichier Excel: " & _fileName, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns without extracting unless the dialog closes with OK; afterwards offers to open the
    ''' file with its associated application.
    ''' </summary>
    Public Shared Sub Start()
        Using dlg As New frmExtractParams
            If dlg.ShowDialog() <> DialogResult.OK Then Return
        End Using
        Dim fileName As String = New ExtractReassort().Extract()
        If SyvozaMessage.Show($"Le fichier {fileName} a été généré", "Voulez-vous l'ouvrir ?", "Extraction réassort", SyvozaMessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Process.Start(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Writes one row per store and article stocked there, for the stores, suppliers, category and
    ''' sub-category of defs, saves the workbook and returns its name.
    ''' </summary>
    Public Function Extract() As String
        _idMagList = MagList.Select(Function(m) m.ID).ToList
        _strCaissesSansStats = String.Join(", ", Helper.GetCaissesSansStats(_idMagList))
        Using db As New dcSolrenexDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
            _idFournList = Helper.GetFournIds(db)
            ' Keeps stock lines whose store and model supplier are in the lists; a CatFilter or
            ' SCatFilter ID of -1 disables that filter. Ordering by store initials, then article
            ' id, sets the row order in the sheet.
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
            ' Depot stock by article id, shared by every store row of that article; ToDictionary
            ' throws if the depot has two stock lines for one article.
            Dim stockEntrepot = (From s In db.StockMag Where s.idMag = gIdDepot).ToDictionary(Function(s) s.idArt, Function(s) s.quantite)
            ' Grouping by both ids keeps the keys unique, and the key "idArt/idMag" (for example
            ' "1234/5") matches the one built for each stock row.
            Dim ventes = (From sv In db.StatVente
                          Where _idMagList.Contains(sv.idMag) AndAlso sv.date >= AnalysisStartDate AndAlso sv.date <= AnalysisEndDate
                          Group By sv.idArt, sv.idMag Into qtt = Sum(sv.quantite)
                          Select New vteInfo With {.IdArt = idArt, .idMag = idMag, .ventesMag = qtt}).ToDictionary(Function(v) $"{v.IdArt}/{v.idMag}")
            ' Quantity still to deliver on the store's orders, and the first delivery date expected.
            Dim commandes = (From lc In db.LigneComs
                             Join c In db.Commande On lc.idCom Equals c.id
                             Where _idMagList.Contains(c.idMag) AndAlso lc.quantiteRest <> 0
                             Group By lc.idArt, c.idMag Into qtt = Sum(lc.quantiteRest), dateLiv = Min(c.dateLiv)
                             Select idArt, idMag, qtt, dateLiv).ToDictionary(Function(x) $"{x.idArt}/{x.idMag}")

            ' Fills the header of sheet 0 before any data row is written.
            PrepareHeader()
            For Each item In lArt
                Dim key As String = $"{item.IdArt}/{item.idMag}"
                ' A missing entry counts as 0, so such rows are written unless an exclusion option
                ' drops them.
                Dim qttEntrepot As Decimal = If(stockEntrepot.ContainsKey(item.IdArt), stockEntrepot(item.IdArt), 0)
                Dim qttVte As Decimal = If(ventes.ContainsKey(key), ventes(key).ventesMag, 0)
                If ExcludeStockEntrepot0 AndAlso qttEntrepot = 0 Then Continue For
                If ExcludeVentes0 AndAlso qttVte = 0 Then Continue For
                If commandes.ContainsKey(key) Then
                    ' CInt rounds depot stock to whole units, with halves going to the even
                    ' number; the earliest delivery date is written as short-date text.
                    AddDataRow(item, CInt(qttEntrepot), qttVte, commandes(key).qtt, $"{commandes(key).dateLiv:d}")
                Else
                    AddDataRow(item, CInt(qttEntrepot), qttVte, 0, "")
                End If
            Next
        End Using
        CleanSheets()
        xlBook.Save(_fileName)
        Return _fileName
    End Function

    ''' <summary>
    ''' Moves to the next template sheet, records it for CleanSheets and fills the header cells,
    ''' addressed as zero-based (row, column): period, store names, stores without stats, run date
    ''' and time, and the supplier, category and sub-category filters. If that sheet index does not
    ''' exist, the user is told and the exception is rethrown, which ends the extraction.
    ''' </summary>
    Private Sub PrepareHeader()

        currentSheetId += 1
        Dim currentSheet As XLSheet
        Try
            currentSheet = xlBook.Sheets.Item(currentSheetId)
        Catch e As Exception
            SyvozaMessage.Show($"impossible de recuperer la feuille {currentSheetId}",
                               "erreur interne")
            Throw
        End Try

        sheetList.Add(currentSheet)
        currentSheet(2, 2).Value = $"{AnalysisStartDate:d} - {AnalysisEndDate:d}"
        ' Joins the selected store names with ", ".
        currentSheet(3, 2).Value = MagList.Select(Function(m) m.Value) _
                                          .Aggregate(Function(x, y) $"{x}, {y}")
        currentSheet(5, 2).Value = _strCaissesSansStats
        currentSheet(2, 12).Value = Now.ToShortDateString
        currentSheet(3, 12).Value = Now.ToShortTimeString

        ' The "!" prefix option takes precedence over the supplier filter in the label.
        If FournStartExclam Then
            currentSheet(14, 2).Value = "Commençant par !"
        ElseIf (FournFilter.ID = -1) Then
            currentSheet(14, 2).Value = "Tous"
        Else
            currentSheet(14, 2).Value = FournFilter.Value
        End If


        If (CatFilter.ID = -1) Then
            currentSheet(15, 2).Value = "Toutes"
        Else
            currentSheet(15, 2).Value = CatFilter.Value
        End If
        If (SCatFilter.ID = -1) Then
            currentSheet(16, 2).Value = "Toutes"
        Else
            currentSheet(16, 2).Value = SCatFilter.Value
        End If
    End Sub

    ''' <summary>
    ''' Writes one data row at _lastRow. Once MAX_ROWS is reached, it first switches to a new sheet
    ''' and restarts at FIRST_WORKING_ROW.
    ''' </summary>
    Private Sub AddDataRow(Item As artInfo, stockEntrepot As Integer, qttVte As Decimal, qttEnCommande As Decimal, dateLivrPrevue As String)

        If _lastRow >= MAX_ROWS Then
            PrepareHeader()
            _lastRow = FIRST_WORKING_ROW
        End If

        Dim currentSheet As XLSheet = xlBook.Sheets.Item(currentSheetId)
        ' copie des formules et style du dernier enregistrement existant
        For iCol = 0 To currentSheet.Columns.Count - 1
            ' Example: with _modelRow 8 and _lastRow 12, every "9" in the formula text becomes
            ' "13", so a formula reading row 9 now reads row 13.
            If Not _dataColList.Contains(iCol) Then
                ' Replaces the model row's 1-based row number, as text, with this row's.
                currentSheet(_lastRow, iCol).Formula = _
                        currentSheet(_modelRow, iCol).Formula.Replace(CStr(_modelRow + 1), CStr(_lastRow + 1))
            End If
            ' Style is copied for every column, data columns included.
            currentSheet(_lastRow, iCol).Style = currentSheet(_modelRow, iCol).Style
            currentSheet.Rows(_lastRow).Height = currentSheet.Rows(_modelRow).Height
        Next

        ' ajout des donnees article
        currentSheet(_lastRow, colDef.codeMag).Value = Item.codeMag
        currentSheet(_lastRow, colDef.nomMag).Value = Item.nomMag
        currentSheet(_lastRow, colDef.codeSyvoza).Value = Item.IdArt
        currentSheet(_lastRow, colDef.model).Value = Item.model
        currentSheet(_lastRow, colDef.fourn).Value = Item.fourn
        currentSheet(_lastRow, colDef.categ).Value = Item.categ
        currentSheet(_lastRow, colDef.sousCateg).Value = Item.sCat
        currentSheet(_lastRow, colDef.codeEAN).Value = Item.EAN

        currentSheet(_lastRow, colDef.QttStockEntrepot).Value = stockEntrepot
        currentSheet(_lastRow, colDef.QttStockMag).Value = Item.stockMag
        currentSheet(_lastRow, colDef.QttVentePeriode).Value = qttVte
        currentSheet(_lastRow, colDef.QttEnCommande).Value = qttEnCommande
        currentSheet(_lastRow, colDef.DateLivrPrev).Value = dateLivrPrevue

        ' Inserting an empty row at the next write position pushes template rows below the data
        ' area down instead of letting the next row overwrite them.
        _lastRow += 1
        currentSheet.Rows.Insert(_lastRow)
    End Sub

    ''' <summary>
    ''' Removes the model row from each sheet used, which moves its data up one row. Unused template
    ''' sheets are deleted from the highest index down, so lower indices stay valid. Example: if
    ''' only sheet 0 was used, sheet 1 is removed; if sheets 0 and 1 were used, the loop does not
    ''' run.
    ''' </summary>
    Private Sub CleanSheets()

        For Each sSheet In sheetList
            sSheet.Rows.Remove(sSheet.Rows(_modelRow))
        Next

        For i As Integer = LAST_SHEET_IN_MODEL To currentSheetId + 1 Step -1
            xlBook.Sheets.RemoveAt(i)
        Next
    End Sub

End Class
