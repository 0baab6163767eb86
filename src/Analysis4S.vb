' Builds an Excel stock-and-sales analysis of a list of articles over the last four weeks. It
' copies a template workbook under a timestamped name, reads article, sales, stock, purchase and
' open-order figures from the database in blocks, then writes one styled row per article below the
' template's model row. The constructor must run first to open the copy. Process then calls
' PrepareHeader, which adds filter lines and one five-column block per selected store, before
' AddDataRow writes each article and AddTotalRow closes the sheet. Every write relies on the row
' and column counters kept in fields, which shift as header rows and store columns are inserted.
Imports Syvoza.slTools
Imports Syvoza.slCommun
Imports C1.C1Excel
Imports System.IO

Public Class Analysis4S
#Region "Declarations"
	''' <summary>
	''' Column indexes used with sheet(row, col). The block from 48 to 51, plus column 52, is a
	''' per-store template: it is copied once for each selected store and then removed. Indexes
	''' missing here, such as 22, 23, 28, 29 and 52, are never written as values by AddDataRow.
	''' </summary>
	Private Enum colDef
		image = 1   'A
		codeSyvoza = 2   'B
		codeEAN = 3  'C
		fourn = 4  'D
		model = 5   'E
		qttCondExt = 6   'F
		nomColis = 7   'G
		arretReassort = 8   'H
		categ = 9   'I
		sousCateg = 10   'J
		pv = 11   'K
		marge = 12   'L
		pa = 13  'M
		S1Qtt = 14	'N
		S1PV = 15	'O
		x1 = 16   'P
		x2 = 17   'Q
		x3 = 18   'R
		x4 = 19   'S
		x5 = 20   'T
		x6 = 21   'U
		dernDateEntreeMag = 24   'X
		dernDateEntreeEntrepot = 25   'Y
		stockEntrepot = 26   'Z
		stockMag = 27   'AA
		qttCommEnCoursEntrepot = 30   'AC
		derniereCommEntrepotNonLivree = 31   'AE
		qttCommEnCoursMagasinFournisseur = 32   'AF
		derniereCommMagasinFournisseurNonLivree = 33   'AG
		qttCommEnCoursMagasinEntrepot = 34   'AH
		derniereCommMagasinEntrepotNonLivree = 35   'AI
		pcb = 36   'AJ
		premiereDateEntreeMag = 37   'AK
		qttVentesPeriode = 38   'AL
		montantVentesPeriode = 39   'AM
		qttVentes4DernieresSemainesTot = 40   'AN
		montantVentes4DernieresSemainesTot = 41   'AO
		nbrSemStockTotal = 42   'AP
		vide1 = 43 'AQ
		vide2 = 44  'AR
		vide3 = 45  'AS
		vide4 = 46  'AT
		vide5 = 47  'AU
		''' <summary>
		''' The four members from here on only give the template columns that AddCol copies widths
		''' and styles from; data goes to the positions stored in _magCols.
		''' </summary>
		magQttVentes4DernieresSemaines = 48   'AV

		magQttStock = 49    'AW
		magNbrSemStock = 50   'AX
		magSaisieQteCom = 51   'AY
	End Enum
#End Region

	Private ReadOnly _fileName As String
	''' <summary>
	''' Opened on the copied file, not on the template, so saving never alters the template.
	''' </summary>
	Private ReadOnly xlBook As C1XLBook
	Private ReadOnly sheet As XLSheet
	Private Const imageSize As Integer = 80
	''' <summary>
	''' Caches one resized image per model id, so articles sharing a model load the picture file
	''' once.
	''' </summary>
	Private _imageList As New Dictionary(Of Integer, Image)
	''' <summary>
	''' Zero-based row of the last header line; InsertHeaderRow and PrepareHeader move it down.
	''' </summary>
	Private _lastHeaderRow As Integer = 2
	''' <summary>
	''' Zero-based row that holds the formulas and styles each data row copies. It moves down with
	''' every inserted header row.
	''' </summary>
	Private _modelRow As Integer = 6
	''' <summary>
	''' Next data row to write. PrepareHeader resets it to the row right after the model row.
	''' </summary>
	Private _lastRow As Integer = 7
	''' <summary>
	''' Article ids are queried this many at a time, so each Contains list sent to the database
	''' holds at most 250 ids.
	''' </summary>
	Private ReadOnly _searchBlockCount As Integer
	Private _idMagList As List(Of Integer)
	Private dateFin4Sem As Date
	Private dateDebut4Sem As Date

	''' <summary>
	''' Starts on column 52, the last template column. Each store block is inserted after it and the
	''' value grows by five per store.
	''' </summary>
	Private _lastCol As Integer = 52

	''' <summary>
	''' Columns whose index is in this list get values from AddDataRow. All other columns get the
	''' model row's formula instead.
	''' </summary>
	Private ReadOnly _dataColList As List(Of Integer) = ToIntList(GetType(colDef))

#Region "Dictionaries"
	''' <summary>
	''' Per-store figures of one article: stock, quantity sold in the four weeks, and first positive
	''' purchase date.
	''' </summary>
	Private Class magData
		Public qttStock As Decimal
		Public qttVente As Decimal
		Public premDateEntree As Date
	End Class
	''' <summary>
	''' Everything known about one article, gathered over several queries and later written as one
	''' sheet row.
	''' </summary>
	Private Class artInfo
		Public imageFile As String
		Public IdArt As Long
		Public EAN As String
		Public fourn As String
		Public model As String
		Public psm As PS_Model
		Public psa As PS_Article
		Public categ As String
		Public sCat As String
		Public PV As Decimal
		Public dernierPA As Double

		''' <summary>
		''' Index 0 is the oldest of the four weeks and index 3 is the week holding the end date.
		''' </summary>
		Public ReadOnly SxQtt(3) As Decimal ' les 4 dernières semaines
		Public ReadOnly SxPV(3) As Decimal ' les 4 dernières semaines
		Public dernierAchatMag As Date
		Public dernierAchatEntrepot As Date
		Public stockEntrepot As Decimal
		Public stockMag As Decimal

		Public qttCommEnCoursEntrepot As Decimal
		Public derniereCommEntrepotNonLivree As Date

		Public qttCommEnCoursMagasinFournisseur As Decimal
		Public derniereCommMagasinFournisseurNonLivree As Date

		Public qttCommEnCoursMagasinEntrepot As Decimal
		Public derniereCommMagasinEntrepotNonLivree As Date

		Public premiereDateEntreeMagasin As Date

		Public qttVenduePeriode As Decimal
		Public montantVentePeriode As Decimal

		Public qttVendue4DerniereSem As Decimal
		Public montantVente4DerniereSem As Decimal

		''' <summary>
		''' Keyed by store id. AppendDataToList creates an entry only for stores with a StockMag
		''' row.
		''' </summary>
		Public ReadOnly magInfo As New Dictionary(Of Integer, magData)

		''' <summary>
		''' Four-week sales amount, used by CompareArtInfo to sort articles within a category.
		''' </summary>
		Public ReadOnly Property PVT As Decimal
			Get
				Return SxPV.Sum
			End Get
		End Property
		Public IdFourn As Integer
		Public IdCat As Integer
		Public IdScat As Integer

		Public idMod As Integer
	End Class
	''' <summary>
	''' Shape that the four-week sales query projects into.
	''' </summary>
	Public Class VenteResult
		Public idArt As Long
		Public dte As Date
		Public idFourn As Int32
		Public idCat As Int32
		Public idSCat As Int32
		Public qtt As Decimal
		Public pv As Decimal
	End Class
#End Region

#Region "Public methods"

	''' <summary>
	''' Finds a free file name, copies the template there and opens it. Any failure is rethrown as a
	''' SyvozaException carrying the target name.
	''' </summary>
	Public Sub New()
		Try
			Dim fileCpt As Integer = 1
			' The name carries the minute (hh is 12-hour); a second call in the same minute gets a
			' counter suffix.
			_fileName = $"{Application.StartupPath}\Data\Analyse4S_{Now:yyyyMMdd_hhmm}.xlsx"
			' Tries _1, _2 and so on until no file of that name exists.
			Do While File.Exists(_fileName)
				_fileName = $"{Application.StartupPath}\Data\Analyse4S_{Now:yyyyMMdd_hhmm}_{fileCpt}.xlsx"
				fileCpt += 1
			Loop
			File.Copy(defs.ModelFileAnalyse4S, _fileName, True)

			xlBook = New C1XLBook
			xlBook.Load(_fileName)
			Me.sheet = xlBook.Sheets(0)
			_searchBlockCount = 250
		Catch ex As Exception
			Throw New SyvozaException("Erreur de création du fichier Excel: " & _fileName, ex)
		End Try
	End Sub

	''' <summary>
	''' Builds the 4S workbook of the articles given, for the stores, period and filters of defs,
	''' saves it and returns its name.
	''' </summary>
	Public Function Process(artIds As List(Of Long)) As String
		_idMagList = defs.MagList.Select(Function(m) m.ID).ToList
		' The four weeks end on the end date and start on the Monday three weeks before its week's.
		dateFin4Sem = defs.AnalysisEndDate
		dateDebut4Sem = defs.StartOfWeek(defs.AnalysisEndDate, DayOfWeek.Monday).AddDays(-21)
		Dim idDepot As Integer = Syvoza.slCommun.defs.gIdDepot
		Dim artInfoDict As New Dictionary(Of Long, artInfo)
		Using db As New dcSolrenexDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
			' Each pass handles one block of up to 250 ids. All lookups below index artInfoDict by
			' id, so an id must first be found by the join query; a sale or stock row of an
			' unfound article throws KeyNotFoundException.
			For i = 0 To artIds.Count - 1 Step _searchBlockCount
				Dim artList As List(Of Long) = artIds.Skip(i).Take(_searchBlockCount).ToList
				Dim infos = From a In db.Article
							Join m In db.Model On a.idMod Equals m.id
							Join f In db.FournMag On m.idFourn Equals f.id
							Join c In db.Categorie On m.idCat Equals c.id
							Join sc In db.SousCategorie On m.idSCat Equals sc.id
							Where artList.Contains(a.id)
							Select New artInfo With {.IdArt = a.id, .imageFile = m.image, .EAN = a.ean, .fourn = f.raison_sociale,
								.IdFourn = m.idFourn, .model = m.nom, .idMod = m.id, .categ = c.nom, .IdCat = m.idCat, .sCat = sc.nom,
								.IdScat = m.idSCat, .psm = m.PS_Model, .psa = a.PS_Article, .dernierPA = a.dernierPA}
				' Add throws on a repeated id, so artIds must not contain duplicates.
				For Each item In infos
					artInfoDict.Add(item.IdArt, item)
				Next

				Dim ventes4S = From sv In db.StatVente
							   Where artList.Contains(sv.idArt) AndAlso _idMagList.Contains(sv.idMag) AndAlso
								   sv.date >= dateDebut4Sem AndAlso sv.date <= dateFin4Sem
							   Select New VenteResult With {.idArt = sv.idArt, .dte = sv.date, .qtt = sv.quantite, .pv = sv.montant}
				For Each v In ventes4S.ToList
					' Whole days since the first Monday, divided by 7. A sale 10 days after the
					' start gives 10 \ 7 = 1, the second week. A sale on a Sunday end date is 27
					' days in, giving week 3, the last slot.
					Dim week As Integer = (v.dte - dateDebut4Sem).Days \ 7
					artInfoDict(v.idArt).SxQtt(week) += v.qtt
					artInfoDict(v.idArt).SxPV(week) += v.pv
				Next

				' Sales over the whole analysis period, which may be longer than the four weeks,
				' summed per article across the selected stores.
				Dim ventesPeriode = From sv In db.StatVente
									Where artList.Contains(sv.idArt) AndAlso _idMagList.Contains(sv.idMag) AndAlso
										sv.date >= defs.AnalysisStartDate AndAlso sv.date <= defs.AnalysisEndDate
									Group By sv.idArt Into qtt = Sum(sv.quantite), montant = Sum(sv.montant)
				For Each item In ventesPeriode.ToList
					artInfoDict(item.idArt).qttVenduePeriode = item.qtt
					artInfoDict(item.idArt).montantVentePeriode = item.montant
				Next

				' Entries are positive purchases, in the chosen stores and in the depot.
				Dim entreesMag = From sa In db.StatAchats
								 Where artList.Contains(sa.idArt) AndAlso sa.quantite > 0 AndAlso _idMagList.Contains(sa.idMag)
								 Group By sa.idArt Into premiere = Min(sa.date), derniere = Max(sa.date)
				' Articles never bought in these stores keep Date's default value.
				For Each item In entreesMag.ToList
					artInfoDict(item.idArt).premiereDateEntreeMagasin = item.premiere
					artInfoDict(item.idArt).dernierAchatMag = item.derniere
				Next
				' Same as above, but for the depot only. Only the latest entry date is kept.
				Dim entreesEntrepot = From sa In db.StatAchats
									  Where artList.Contains(sa.idArt) AndAlso sa.quantite > 0 AndAlso sa.idMag = idDepot
									  Group By sa.idArt Into derniere = Max(sa.date)
				For Each item In entreesEntrepot.ToList
					artInfoDict(item.idArt).dernierAchatEntrepot = item.derniere
				Next

				' Stock, per-store figures and open orders for the same block, read on the same
				' connection.
				AppendDataToList(artInfoDict, artList, db)
			Next
		End Using

		' Must run before any AddDataRow, because it fills _magCols and sets _lastRow.
		PrepareHeader()
		' Totals are worked out only now, after every block has added its weekly sales.
		Dim lArt As List(Of artInfo) = artInfoDict.Values.ToList
		For Each item In lArt
			item.qttVendue4DerniereSem = item.SxQtt.Sum
			item.montantVente4DerniereSem = item.SxPV.Sum
		Next
		' Rows come out in category order, with the best four-week sales amount first within each
		' category.
		lArt.Sort(AddressOf CompareArtInfo)
		For Each item In lArt
			AddDataRow(item)
		Next
		AddTotalRow()
		xlBook.Save(_fileName)
		Return _fileName
	End Function
#End Region

#Region "Private methods"

	''' <summary>
	''' Writes the filter lines below the title, inserting a row for each optional one. It then
	''' inserts the store columns and drops the template block.
	''' </summary>
	Private Sub PrepareHeader()
		sheet(_lastHeaderRow, 2).Value = $"Période d'entrée de stock magasin: {defs.AnalysisStartDate:d} - {defs.AnalysisEndDate:d}"
		' Each InsertHeaderRow pushes the model row down by one, so the model row's position
		' depends on how many filters are set.
		If defs.HasDateMinEntreeEntrepot Then
			InsertHeaderRow()
			sheet(_lastHeaderRow, 2).Value = $"Articles entrés dans l’entrepôt après le {defs.DateMinEntreeEntrepot:d}"
		End If
		' When only some of the stores are selected, their values are listed joined by "/"; when
		' all are selected, "Tous" is written instead.
		If defs.MaxMag <> defs.MagList.Count Then
			Dim magListSeparator As New cStringSeparator("/")
			For Each mag As ListItem In defs.MagList
				magListSeparator.AddElement(mag.Value)
			Next
			InsertHeaderRow()
			sheet(_lastHeaderRow, 2).Value = $"Magasins concernés: {magListSeparator.Build()}"
		Else
			InsertHeaderRow()
			sheet(_lastHeaderRow, 2).Value = $"Magasins concernés: Tous"
		End If
		If defs.FournFilter.ID <> -1 Then
			InsertHeaderRow()
			sheet(_lastHeaderRow, 2).Value = $"Fournisseur: {defs.FournFilter.Value}"
		End If
		If defs.CatFilter.ID <> -1 Then
			InsertHeaderRow()
			sheet(_lastHeaderRow, 2).Value = $"Catégorie: {defs.CatFilter.Value}"
		End If
		If defs.SCatFilter.ID <> -1 Then
			InsertHeaderRow()
			sheet(_lastHeaderRow, 2).Value = $"Sous catégorie: {defs.SCatFilter.Value}"
		End If
		' The date line goes on the next existing row; no row is inserted for it.
		_lastHeaderRow += 1
		sheet(_lastHeaderRow, 2).Value = $"Généré le {Now.Date:d}"

		For Each mag As ListItem In defs.MagList
			' Stored as _lastCol - 4 because the five template columns 48 to 52 are removed later.
			' For the first store, _lastCol is 52, so the key is 48. Its columns are inserted at
			' 53 to 57 and slide back to 48 to 52 after the removal. The second store gets 53.
			_magCols.Add(mag.ID, _lastCol - 4)
			AddMagCols(mag.Value)
		Next

		' Removed from the highest index down, so each index still points at its template column.
		' This happens only after all AddCol calls have copied widths and styles from these
		' columns.
		sheet.Columns.RemoveAt(52)  'AZ
		sheet.Columns.RemoveAt(colDef.magSaisieQteCom)  'AY
		sheet.Columns.RemoveAt(colDef.magNbrSemStock)  'AX
		sheet.Columns.RemoveAt(colDef.magQttStock)  'AW
		sheet.Columns.RemoveAt(colDef.magQttVentes4DernieresSemaines)  'AV
		' Data rows start directly under the model row.
		_lastRow = _modelRow + 1
	End Sub
	''' <summary>
	''' Sorts by myConfig.categOrder of each article's category id. Within one category, the higher
	''' PVT comes first because the comparison is negated.
	''' </summary>
	Private Shared Function CompareArtInfo(item1 As artInfo, item2 As artInfo) As Integer
		If item1.IdCat = item2.IdCat Then
			Return -item1.PVT.CompareTo(item2.PVT)
		Else
			Return myConfig.categOrder(item1.IdCat).CompareTo(myConfig.categOrder(item2.IdCat))
		End If
	End Function
	''' <summary>
	''' Fills the stock, per-store and open-order fields of the articles of one block. Its lookups
	''' assume every article id returned was already added by Process.
	''' </summary>
	Private Sub AppendDataToList(artInfoDict As Dictionary(Of Long, artInfo), artList As List(Of Long), db As dcSolrenexDataContext)
		Dim stocks = From s In db.StockMag Where artList.Contains(s.idArt) AndAlso _idMagList.Contains(s.idMag)
		Select idArt = s.idArt, Qtt = s.quantite, PV = s.prixVente
		' Stock is summed over the selected stores, and the sale price is the average of their
		' prixVente values.
		Dim stockParArt = (From s In stocks Group By s.idArt Into Group Select idArt, qtt = Group.Sum(Function(x) x.Qtt), pv = Group.Average(Function(x) x.PV)).ToList
		For Each item In stockParArt
			artInfoDict(item.idArt).stockMag = item.qtt
			artInfoDict(item.idArt).PV = item.pv
		Next

		' One magData per store holding a stock row. A later lookup of magInfo(idMag) for a store
		' with sales or purchases but no stock row throws.
		Dim stocks2 = From s In db.StockMag Where artList.Contains(s.idArt) AndAlso _idMagList.Contains(s.idMag)
		Dim stockParMag = (From s In stocks2 Select s.idMag, s.idArt, s.quantite).ToList
		For Each item In stockParMag
			artInfoDict(item.idArt).magInfo.Add(item.idMag, New magData With {.qttStock = item.quantite})
		Next

		Dim ventes = From sv In db.StatVente Where artList.Contains(sv.idArt) AndAlso
			  sv.date >= dateDebut4Sem AndAlso sv.date <= dateFin4Sem AndAlso _idMagList.Contains(sv.idMag)
		Dim ventes2 = From sv In ventes
					  Group By idArt = sv.idArt, idMag = sv.idMag Into qttVente = Sum(sv.quantite)
		' Four-week quantity sold, split by article and store.
		For Each item In ventes2.ToList
			artInfoDict(item.idArt).magInfo(item.idMag).qttVente = item.qttVente
		Next


		Dim achats = From s In db.StatAchats Where artList.Contains(s.idArt) AndAlso s.quantite > 0 AndAlso _idMagList.Contains(s.idMag)
		Dim achats2 = From s In achats
					  Group By idArt = s.idArt, idMag = s.idMag Into premierEntreeMagasin = Min(s.date)

		' First positive purchase per store. AddDataRow uses it to shorten the weeks-of-stock base
		' for recent articles.
		For Each item In achats2.ToList
			artInfoDict(item.idArt).magInfo(item.idMag).premDateEntree = item.premierEntreeMagasin
		Next

		' If the depot has several rows for an article, the last row read wins.
		Dim phyEntrepot = From s In db.StockMag Where artList.Contains(s.idArt) AndAlso s.idMag = Syvoza.slCommun.defs.gIdDepot
		Dim stockEntrepotParArt = (From s In phyEntrepot Select s.idArt, s.quantite).ToList
		For Each item In stockEntrepotParArt
			artInfoDict(item.idArt).stockEntrepot = item.quantite
		Next


		' Commandes Fournisseur en cours
		'-------------------------------------------
		' Les commandes de l'entrepôt
		Dim commFournEnCoursEntrepot = From lc In db.LigneComs
									   Join c In db.Commande On lc.idCom Equals c.id
									   Join f In db.FournMag On c.idFourn Equals f.id
									   Where artList.Contains(lc.idArt) AndAlso
										   c.idMag = Syvoza.slCommun.defs.gIdDepot AndAlso
										   f.type = 1 AndAlso
										   lc.quantiteRest <> 0

		' Open quantity is the sum of quantiteRest over open lines, dated by the most recent
		' order. The same shape is used for the two queries below.
		Dim commEntrepotParArt = From x In commFournEnCoursEntrepot
				 Group By idArt = x.lc.idArt Into Group
				 Select idArt, qtt = Group.Sum(Function(y) y.lc.quantiteRest),
							 derniereCom = Group.Max(Function(y) y.c.dateCom)


		For Each item In commEntrepotParArt.ToList
			artInfoDict(item.idArt).qttCommEnCoursEntrepot = item.qtt
			artInfoDict(item.idArt).derniereCommEntrepotNonLivree = item.derniereCom
		Next

		'Les commandes dans un magasin classique
		Dim commFournMagasinEnCours = From lc In db.LigneComs
									  Join c In db.Commande On lc.idCom Equals c.id
									  Join f In db.FournMag On c.idFourn Equals f.id
									  Where artList.Contains(lc.idArt) AndAlso
										  _idMagList.Contains(c.idMag) AndAlso
										  f.type = 1 AndAlso
										  lc.quantiteRest <> 0

		' Orders placed by the selected stores with type-1 suppliers, kept apart from the depot's
		' own orders.
		Dim commMagasinParArt = From x In commFournMagasinEnCours
				 Group By idArt = x.lc.idArt Into Group
				 Select idArt, qtt = Group.Sum(Function(y) y.lc.quantiteRest),
							 derniereCom = Group.Max(Function(y) y.c.dateCom)

		For Each item In commMagasinParArt.ToList
			artInfoDict(item.idArt).qttCommEnCoursMagasinFournisseur = item.qtt
			artInfoDict(item.idArt).derniereCommMagasinFournisseurNonLivree = item.derniereCom
		Next

		' Transfert entre Entrepôt et magasin pas servis
		'----------------------------------------
		' Les commandes de magasin à l'entrepôt
		Dim commTransfertMagasinEnCoursEntrepot = From lc In db.LigneComs
												  Join c In db.Commande On lc.idCom Equals c.id
												  Join f In db.FournMag On c.idFourn Equals f.id
												  Where artList.Contains(lc.idArt) AndAlso
													  _idMagList.Contains(c.idMag) AndAlso
													  c.idFourn = Syvoza.slCommun.defs.gIdDepot AndAlso
													  lc.quantiteRest <> 0
		' Store orders whose supplier id is the depot id count as pending depot-to-store
		' transfers.
		Dim transfertsParArt = From x In commTransfertMagasinEnCoursEntrepot
				 Group By idArt = x.lc.idArt Into Group
				 Select idArt, qtt = Group.Sum(Function(y) y.lc.quantiteRest),
							 derniereCom = Group.Max(Function(y) y.c.dateCom)

		For Each item In transfertsParArt.ToList
			artInfoDict(item.idArt).qttCommEnCoursMagasinEntrepot = item.qtt
			artInfoDict(item.idArt).derniereCommMagasinEntrepotNonLivree = item.derniereCom
		Next

	End Sub
	''' <summary>
	''' Maps a store id to the first of its five columns, as positioned after the template block is
	''' removed.
	''' </summary>
	Private ReadOnly _magCols As New Dictionary(Of Integer, Integer)
#End Region

#Region "Private methods"
	''' <summary>
	''' Inserts a header line after the current last one, copying its style. The model row index is
	''' moved down with it so later reads still find the template row.
	''' </summary>
	Private Sub InsertHeaderRow()
		_lastHeaderRow += 1
		_modelRow += 1
		sheet.Rows.Insert(_lastHeaderRow)
		sheet.Rows(_lastHeaderRow).Style = sheet.Rows(_lastHeaderRow - 1).Style
		sheet(_lastHeaderRow, 2).Value = sheet(_modelRow, 2).Value
	End Sub

	''' <summary>
	''' Adds five columns after _lastCol, each titled with the store value and styled like its
	''' template column. Only the order amount column also gets the model row formula of column 52.
	''' </summary>
	Private Sub AddMagCols(initiales As String)
		_lastCol += 1
		AddCol(initiales, colDef.magQttVentes4DernieresSemaines, "Vtes Qté 4 dern sem")
		_lastCol += 1
		AddCol(initiales, colDef.magQttStock, "Qté Stock mag")
		_lastCol += 1
		AddCol(initiales, colDef.magNbrSemStock, "Nbr sem stock (base moy Qté Vtes 4 dern sem)")
		_lastCol += 1
		AddCol(initiales, colDef.magSaisieQteCom, "Qté Cmd")
		_lastCol += 1
		' Column 52 has no enum member, so its index is passed directly.
		AddCol(initiales, 52, "Montant Cmd HT")
		sheet(_modelRow, _lastCol).Formula = sheet(_modelRow, 52).Formula
	End Sub

	''' <summary>
	''' Inserts one column at _lastCol. The header row is _modelRow - 1, the row just above the
	''' model row.
	''' </summary>
	Private Sub AddCol(initiales As String, colRef As Integer, titre As String)
		sheet.Columns.Insert(_lastCol)
		sheet.Columns(_lastCol).Width = sheet.Columns(colRef).Width
		sheet(_modelRow - 1, _lastCol).Style = sheet(_modelRow - 1, colRef).Style
		sheet(_modelRow - 1, _lastCol).Value = initiales & " - " & titre
		sheet(_modelRow, _lastCol).Style = sheet(_modelRow, colRef).Style
	End Sub

	''' <summary>
	''' Writes one article at _lastRow, then moves _lastRow on.
	''' </summary>
	Private Sub AddDataRow(item As artInfo)
		Dim delta As Integer
		Dim nbrSemStock As Integer
		For colIdx = 0 To sheet.Columns.Count - 1
			If Not _dataColList.Contains(colIdx) Then
				' Formulas are copied as text, swapping the model row's one-based number for this
				' row's. With model row 6 and data row 7, a reference to row 7 becomes row 8.
				sheet(_lastRow, colIdx).Formula = sheet(_modelRow, colIdx).Formula.Replace(_modelRow + 1, _lastRow + 1)
			End If
			sheet(_lastRow, colIdx).Style = sheet(_modelRow, colIdx).Style
			sheet.Rows(_lastRow).Height = sheet.Rows(_modelRow).Height
		Next
		Dim imageName As String
		' A cached model reuses its resized image. Otherwise the picture file comes from the
		' model's image field, or from the model name when that field is empty.
		If _imageList.ContainsKey(item.idMod) Then
			AddImage(_lastRow, colDef.image, item.idMod)
		Else
			If String.IsNullOrEmpty(item.imageFile) Then
				imageName = Syvoza.slCommun.cModInfo.MatchingFileName(item.model)
			Else
				imageName = Utils.ImageDirectory & "\" & item.imageFile
			End If
			If Not String.IsNullOrEmpty(imageName) Then
				AddImage(_lastRow, colDef.image, item.idMod, imageName)
			End If
		End If

		sheet(_lastRow, colDef.codeSyvoza).Value = item.IdArt
		sheet(_lastRow, colDef.codeEAN).Value = item.EAN
		sheet(_lastRow, colDef.fourn).Value = item.fourn
		sheet(_lastRow, colDef.model).Value = item.model
		If item.psm IsNot Nothing Then
			sheet(_lastRow, colDef.qttCondExt).Value = item.psm.condExt
		End If
		If item.psa IsNot Nothing Then
			sheet(_lastRow, colDef.nomColis).Value = item.psa.colis
			sheet(_lastRow, colDef.arretReassort).Value = IIf(item.psa.arretReassort, "X", "")
		End If
		sheet(_lastRow, colDef.categ).Value = item.categ
		sheet(_lastRow, colDef.sousCateg).Value = item.sCat
		sheet(_lastRow, colDef.pv).Value = item.PV
		' The margin is the ratio of the sale price to the last purchase price, not a difference.
		sheet(_lastRow, colDef.marge).Value = item.PV / item.dernierPA
		sheet(_lastRow, colDef.pa).Value = item.dernierPA

		' Weeks go into pairs of columns: N/O, P/Q, R/S, then T/U. A week with no positive
		' quantity is left blank.
		For i = 0 To 3
			If item.SxQtt(i) > 0 Then

				sheet(_lastRow, colDef.S1Qtt + i * 2).Value = item.SxQtt(i)
				sheet(_lastRow, colDef.S1PV + i * 2).Value = item.SxPV(i)

			End If
		Next
		sheet(_lastRow, colDef.dernDateEntreeMag).Value = item.dernierAchatMag
		' A date never set equals Nothing, Date's default value, and is shown as "N/A".
		sheet(_lastRow, colDef.dernDateEntreeEntrepot).Value = IIf(item.dernierAchatEntrepot = Nothing, "N/A", item.dernierAchatEntrepot)

		sheet(_lastRow, colDef.stockEntrepot).Value = item.stockEntrepot
		sheet(_lastRow, colDef.stockMag).Value = item.stockMag

		sheet(_lastRow, colDef.qttCommEnCoursEntrepot).Value = item.qttCommEnCoursEntrepot
		sheet(_lastRow, colDef.derniereCommEntrepotNonLivree).Value = IIf(item.derniereCommEntrepotNonLivree = Nothing, "N/A", item.derniereCommEntrepotNonLivree)

		sheet(_lastRow, colDef.qttCommEnCoursMagasinFournisseur).Value = item.qttCommEnCoursMagasinFournisseur
		sheet(_lastRow, colDef.derniereCommMagasinFournisseurNonLivree).Value = IIf(item.derniereCommMagasinFournisseurNonLivree = Nothing, "N/A", item.derniereCommMagasinFournisseurNonLivree)

		sheet(_lastRow, colDef.qttCommEnCoursMagasinEntrepot).Value = item.qttCommEnCoursMagasinEntrepot
		sheet(_lastRow, colDef.derniereCommMagasinEntrepotNonLivree).Value = IIf(item.derniereCommMagasinEntrepotNonLivree = Nothing, "N/A", item.derniereCommMagasinEntrepotNonLivree)

		sheet(_lastRow, colDef.premiereDateEntreeMag).Value = item.premiereDateEntreeMagasin
		sheet(_lastRow, colDef.qttVentesPeriode).Value = item.qttVenduePeriode
		sheet(_lastRow, colDef.montantVentesPeriode).Value = item.montantVentePeriode
		sheet(_lastRow, colDef.qttVentes4DernieresSemainesTot).Value = item.qttVendue4DerniereSem
		sheet(_lastRow, colDef.montantVentes4DernieresSemainesTot).Value = item.montantVente4DerniereSem
		' Weeks of stock = stock / quantity sold in four weeks × 4. With stock 20 and 10 sold,
		' that gives 8. An article that entered less than 30 days ago uses its days in store / 7
		' instead of 4: after 14 days it gives 20 / 10 × 14 / 7 = 4.
		If item.qttVendue4DerniereSem <> 0 Then
			' An article with no store entry keeps Date's default value, so delta is large and the
			' four-week base is used.
			delta = CType(defs.AnalysisEndDate.Subtract(item.premiereDateEntreeMagasin).TotalDays, Integer)
			If delta < 30 Then
				sheet(_lastRow, colDef.nbrSemStockTotal).Value = item.stockMag / item.qttVendue4DerniereSem * delta / 7
			Else
				sheet(_lastRow, colDef.nbrSemStockTotal).Value = (item.stockMag / item.qttVendue4DerniereSem) * 4
			End If
		Else
			sheet(_lastRow, colDef.nbrSemStockTotal).Value = "n/a"
		End If
		' The same weeks-of-stock rule is applied per store, rounded to an Integer. Stores with no
		' magInfo entry stay blank.
		For Each mag In defs.MagList
			If item.magInfo.ContainsKey(mag.ID) Then
				If item.magInfo(mag.ID).qttVente <> 0 Then
					delta = CType(defs.AnalysisEndDate.Subtract(item.magInfo(mag.ID).premDateEntree).TotalDays, Integer)
					If delta < 30 Then
						nbrSemStock = CType(item.magInfo(mag.ID).qttStock / item.magInfo(mag.ID).qttVente * delta / 7, Integer)
					Else
						nbrSemStock = CType((item.magInfo(mag.ID).qttStock / item.magInfo(mag.ID).qttVente) * 4, Integer)
					End If
					' Stores within the weeks limit show sales, stock and weeks. Over the limit,
					' only a stock below minStock is shown.
					If nbrSemStock <= defs.maxSemStock Then
						sheet(_lastRow, _magCols(mag.ID)).Value = item.magInfo(mag.ID).qttVente
						sheet(_lastRow, _magCols(mag.ID) + 1).Value = item.magInfo(mag.ID).qttStock
						sheet(_lastRow, _magCols(mag.ID) + 2).Value = nbrSemStock.ToString("0.#")
					Else
						If item.magInfo(mag.ID).qttStock < defs.minStock Then
							sheet(_lastRow, _magCols(mag.ID) + 1).Value = item.magInfo(mag.ID).qttStock
						End If
					End If
				Else
					' With no sales, the stock is shown when there is no weeks limit
					' (Integer.MaxValue) or when it is below minStock.
					If defs.maxSemStock = Integer.MaxValue OrElse item.magInfo(mag.ID).qttStock < defs.minStock Then
						sheet(_lastRow, _magCols(mag.ID) + 1).Value = item.magInfo(mag.ID).qttStock
					End If
				End If
			End If
		Next

		Me._lastRow += 1
	End Sub


	''' <summary>
	''' Leaves one blank row after the data, then writes per-store sums of the order quantity and
	''' order amount columns.
	''' </summary>
	Private Sub AddTotalRow()
		_lastRow += 1
		Dim vStyle As New XLStyle(xlBook) With {.Format = "#,##0.00\ ""€"";[Red]\-#,##0.00\ ""€"""}
		' INDIRECT with FALSE reads R1C1 text. A reference with no column number points at the
		' formula's own column, so the same text works in each store column. A zero sum is
		' shown as empty text. Its rows are 1-based: the data runs from _modelRow + 2 to _lastRow - 1.
		Dim sumOfCol As String = $"IF(SUM(INDIRECT(""L{_modelRow + 2}C"",FALSE):INDIRECT(""L{_lastRow - 1}C"",FALSE))<>0,SUM(INDIRECT(""L{_modelRow + 2}C"",FALSE):INDIRECT(""L{_lastRow - 1}C"",FALSE)),"""")"
		' vide5 is column 47, just left of the first store block once the template columns are
		' gone.
		sheet(_lastRow, colDef.vide5).Value = "TOTAUX"
		For Each mag In defs.MagList
			' +3 is the order quantity column and +4 the order amount column, which also gets the
			' euro format.
			sheet(_lastRow, _magCols(mag.ID) + 3).Formula = sumOfCol
			sheet(_lastRow, _magCols(mag.ID) + 4).Formula = sumOfCol
			sheet(_lastRow, _magCols(mag.ID) + 4).Style = vStyle
		Next
	End Sub

	''' <summary>
	''' Loads, resizes to 80×80 and caches the picture. A missing file writes nothing and caches
	''' nothing, so the next article of that model tries again.
	''' </summary>
	Private Sub AddImage(row As Integer, col As Integer, idMod As Integer, fileName As String)
		If File.Exists(fileName) Then
			Using img As Image = Image.FromFile(fileName)
				Dim resizedImg As Image = cTools.ResizeImage(img, imageSize, imageSize, True)
				sheet(row, col).Value = resizedImg
				' The resized copy is kept and the loaded file image is disposed when the Using
				' block ends.
				_imageList.Add(idMod, resizedImg)
			End Using
		End If
	End Sub

	''' <summary>
	''' Only called when _imageList already holds idMod.
	''' </summary>
	Private Sub AddImage(row As Integer, col As Integer, idMod As Integer)
		sheet(row, col).Value = _imageList(idMod)
	End Sub
#End Region
End Class
