Imports Syvoza.slCommun

''' <summary>
''' Parameters of the extractions (reassort, reassort dates, 4S): sets the values of defs that they
''' read. An ID of -1 in a filter means all.
''' </summary>
Public Class frmExtractParams

    ''' <summary>
    ''' Fills the lists from the database at each load and shows the dates last confirmed in the
    ''' globals.
    ''' </summary>
    Private Sub frmExtractParams_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        dtpDebut.Value = AnalysisStartDate
        dtpFin.Value = AnalysisEndDate
        Using db As New dcSolrenexDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
            ' Stores are the FournMag rows of type 2, shown by initials but sorted by company
            ' name, and each is checked by default.
            For Each m In From f In db.FournMag Where f.type = 2 Order By f.raison_sociale Select f.id, f.initiales
                clbMag.Items.Add(New ListItem(m.id, m.initiales), True)
            Next
            ' The -1 entry comes first so that index 0 means no filter.
            cboFourn.Items.Add(New ListItem(-1, "Tous"))
            For Each f In From x In db.FournMag Where x.type = 1 Order By x.raison_sociale Select x.id, x.raison_sociale
                cboFourn.Items.Add(New ListItem(f.id, f.raison_sociale))
            Next
            cboCat.Items.Add(New ListItem(-1, "Toutes"))
            For Each c In From x In db.Categorie Order By x.nom Select x.id, x.nom
                cboCat.Items.Add(New ListItem(c.id, c.nom))
            Next
        End Using
        ' Set after the lists are filled; moving cboCat from -1 to 0 fires
        ' cboCat_SelectedIndexChanged, which fills cboSCat over its own connection.
        cboFourn.SelectedIndex = 0
        cboCat.SelectedIndex = 0
    End Sub

    ''' <summary>The sub-categories offered are those of the chosen category.</summary>
    Private Sub cboCat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCat.SelectedIndexChanged
        ' For Toutes the ID is -1, so the query matches only idCat -1 and sub-categories of real
        ' categories are not offered.
        Dim idCat As Integer = CType(cboCat.SelectedItem, ListItem).ID
        cboSCat.Items.Clear()
        cboSCat.Items.Add(New ListItem(-1, "Toutes"))
        Using db As New dcSolrenexDataContext(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
            For Each s In From x In db.SousCategorie Where x.idCat = idCat Order By x.nom Select x.id, x.nom
                cboSCat.Items.Add(New ListItem(s.id, s.nom))
            Next
        End Using
        ' Reset on every category change so a sub-category of another category is never left
        ' selected.
        cboSCat.SelectedIndex = 0
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        If clbMag.CheckedItems.Count = 0 Then
            Syvoza.slTools.SyvozaMessage.Show("Choisissez au moins un magasin", "Paramètres de l'extraction")
            ' Returns without setting DialogResult, so the form stays open.
            Return
        End If
        MagList = clbMag.CheckedItems.Cast(Of ListItem).ToList
        ' All stores listed, not only the checked ones.
        MaxMag = clbMag.Items.Count
        ' .Date drops the time so both bounds are whole days.
        AnalysisStartDate = dtpDebut.Value.Date
        AnalysisEndDate = dtpFin.Value.Date
        FournFilter = CType(cboFourn.SelectedItem, ListItem)
        FournStartExclam = chkFournExclam.Checked
        CatFilter = CType(cboCat.SelectedItem, ListItem)
        SCatFilter = CType(cboSCat.SelectedItem, ListItem)
        ExcludeStockEntrepot0 = chkStockEntrepot0.Checked
        ExcludeVentes0 = chkVentes0.Checked
        ' 0 means no limit: 0 gives Integer.MaxValue, while 6 gives 6.
        maxSemStock = If(numMaxSemStock.Value = 0, Integer.MaxValue, CInt(numMaxSemStock.Value))
        minStock = CInt(numMinStock.Value)
        ' Setting DialogResult closes the form when it was shown modally.
        DialogResult = DialogResult.OK
    End Sub
End Class
