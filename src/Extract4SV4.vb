Imports C1.C1Excel
Imports Syvoza.slCommun
Imports Syvoza.slConnect
Imports Syvoza.slTools
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports Syvoza.slTools.cTools
Imports Syvoza.slBons.defs

Imports Syvoza.slBaseGrid

''' <summary>
''' Form with a minimum date, an extract button, a checkbox list and a process button that starts
''' disabled.
''' </summary>
Public Class Extract4SV4
    ReadOnly _ColList As New List(Of Integer)

    ''' <summary>
    ''' The minimum date is stored in defs before the dialog opens, so it is kept even if the dialog
    ''' is cancelled. A cancel returns before the listing, so the list and the process button stay
    ''' as they were.
    ''' </summary>
    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click
        defs.HasDateMinEntreeEntrepot = C1DateEdit1.Value IsNot Nothing
        If defs.HasDateMinEntreeEntrepot Then defs.DateMinEntreeEntrepot = CDate(C1DateEdit1.Value)
        Using dlg As New frmExtractParams
            If dlg.ShowDialog() <> DialogResult.OK Then Return
        End Using
        ListArticles()
    End Sub

    ''' <summary>
    ''' The column order here must match the order of the sub-item array built in ListArticles.
    ''' </summary>
    Private Sub Extract4S_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        For Each titre In {"Article", "EAN", "Fournisseur", "Modèle", "Catégorie", "Sous catégorie"}
            lv4S.Columns.Add(titre, 110)
        Next
    End Sub

    ''' <summary>
    ''' Lists, all checked, the articles of the suppliers, category and sub-category of defs, with
    ''' depot stock or sales in the period when asked, and first entered in the depot on or after the
    ''' minimum date when there is one.
    ''' </summary>
    Friend Sub ListArticles()
        ' The store ids are copied into a local list so the query can test them with Contains.
        Dim idMagList As List(Of Integer) = defs.MagList.Select(Function(m) m.ID).ToList
        Dim idDepot As Integer = Syvoza.slCommun.defs.gIdDepot
        lv4S.Items.Clear()
        Using db As New dcSolrenexDataContext(gDBConfigMgr.cxString)
            Dim idFournList As List(Of Integer) = Helper.GetFournIds(db)
            ' The joins are inner joins, so an article whose model, supplier, category or
            ' sub-category row is missing is dropped. A filter ID of -1 means no filter on that
            ' level.
            Dim lArt = From a In db.Article
                       Join m In db.Model On a.idMod Equals m.id
                       Join f In db.FournMag On m.idFourn Equals f.id
                       Join c In db.Categorie On m.idCat Equals c.id
                       Join sc In db.SousCategorie On m.idSCat Equals sc.id
                       Where idFournList.Contains(m.idFourn) AndAlso
                           (defs.CatFilter.ID = -1 OrElse m.idCat = defs.CatFilter.ID) AndAlso
                           (defs.SCatFilter.ID = -1 OrElse m.idSCat = defs.SCatFilter.ID)
                       Order By a.id
                       Select a.id, a.ean, fourn = f.raison_sociale, model = m.nom, categ = c.nom, sCat = sc.nom
            If defs.ExcludeStockEntrepot0 Then
                ' Keeps an article only if its depot stock row has a non-zero quantity, negative
                ' quantities included.
                lArt = lArt.Where(Function(x) db.StockMag.Any(Function(s) s.idArt = x.id AndAlso s.idMag = idDepot AndAlso s.quantite <> 0))
            End If
            If defs.ExcludeVentes0 Then
                ' Keeps an article only if it has at least one non-zero sale in a store of MagList
                ' between the start and end dates, both ends included.
                lArt = lArt.Where(Function(x) db.StatVente.Any(Function(sv) sv.idArt = x.id AndAlso idMagList.Contains(sv.idMag) AndAlso
                                      sv.date >= defs.AnalysisStartDate AndAlso sv.date <= defs.AnalysisEndDate AndAlso sv.quantite <> 0))
            End If
            If defs.HasDateMinEntreeEntrepot Then
                ' The date is read once into a local, so the query works from a fixed value.
                Dim dateMin As Date = defs.DateMinEntreeEntrepot
                ' The article's first positive depot purchase must fall on or after dateMin. With
                ' dateMin on the 10th, purchases on the 12th and 20th pass, but an extra purchase
                ' on the 5th excludes the article.
                lArt = lArt.Where(Function(x) db.StatAchats.Any(Function(sa) sa.idArt = x.id AndAlso sa.idMag = idDepot AndAlso sa.quantite > 0) AndAlso
                                      Not db.StatAchats.Any(Function(sa) sa.idArt = x.id AndAlso sa.idMag = idDepot AndAlso sa.quantite > 0 AndAlso sa.date < dateMin))
            End If
            For Each art In lArt
                ' Tag holds the id that the process button later reads back.
                lv4S.Items.Add(New ListViewItem({CStr(art.id), art.ean, art.fourn, art.model, art.categ, art.sCat}) With {.Checked = True, .Tag = art.id})
            Next
        End Using
        ' The process button is enabled only once a listing has run.
        cmd4Sprocess.Enabled = True
    End Sub

    Private Sub cmd4Sprocess_Click(sender As Object, e As EventArgs) Handles cmd4Sprocess.Click
        ' Ids come from the checked rows in list order and are converted to Long for Process.
        Dim artIds As List(Of Long) = lv4S.CheckedItems.Cast(Of ListViewItem).Select(Function(i) CLng(i.Tag)).ToList
        Dim fileName As String = New Analysis4S().Process(artIds)
        If SyvozaMessage.Show($"Le fichier {fileName} a été généré", "Voulez-vous l'ouvrir ?", "Analyse 4S", SyvozaMessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            Process.Start(fileName)
        End If
    End Sub

    Private Shared Function StyleCol(idCol As Integer) As CellStyleEnum

    End Function

End Class
