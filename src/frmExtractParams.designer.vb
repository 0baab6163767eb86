<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExtractParams
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMag = New System.Windows.Forms.Label()
        Me.clbMag = New System.Windows.Forms.CheckedListBox()
        Me.lblPeriode = New System.Windows.Forms.Label()
        Me.dtpDebut = New System.Windows.Forms.DateTimePicker()
        Me.dtpFin = New System.Windows.Forms.DateTimePicker()
        Me.lblFourn = New System.Windows.Forms.Label()
        Me.cboFourn = New System.Windows.Forms.ComboBox()
        Me.chkFournExclam = New System.Windows.Forms.CheckBox()
        Me.lblCat = New System.Windows.Forms.Label()
        Me.cboCat = New System.Windows.Forms.ComboBox()
        Me.lblSCat = New System.Windows.Forms.Label()
        Me.cboSCat = New System.Windows.Forms.ComboBox()
        Me.chkStockEntrepot0 = New System.Windows.Forms.CheckBox()
        Me.chkVentes0 = New System.Windows.Forms.CheckBox()
        Me.lblMaxSemStock = New System.Windows.Forms.Label()
        Me.numMaxSemStock = New System.Windows.Forms.NumericUpDown()
        Me.lblMinStock = New System.Windows.Forms.Label()
        Me.numMinStock = New System.Windows.Forms.NumericUpDown()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        CType(Me.numMaxSemStock, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numMinStock, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblMag
        '
        Me.lblMag.AutoSize = True
        Me.lblMag.Location = New System.Drawing.Point(12, 9)
        Me.lblMag.Text = "Magasins :"
        '
        'clbMag
        '
        Me.clbMag.CheckOnClick = True
        Me.clbMag.Location = New System.Drawing.Point(12, 27)
        Me.clbMag.Size = New System.Drawing.Size(200, 244)
        '
        'lblPeriode
        '
        Me.lblPeriode.AutoSize = True
        Me.lblPeriode.Location = New System.Drawing.Point(230, 9)
        Me.lblPeriode.Text = "Période :"
        '
        'dtpDebut
        '
        Me.dtpDebut.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpDebut.Location = New System.Drawing.Point(230, 27)
        Me.dtpDebut.Size = New System.Drawing.Size(110, 20)
        '
        'dtpFin
        '
        Me.dtpFin.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpFin.Location = New System.Drawing.Point(350, 27)
        Me.dtpFin.Size = New System.Drawing.Size(110, 20)
        '
        'lblFourn
        '
        Me.lblFourn.AutoSize = True
        Me.lblFourn.Location = New System.Drawing.Point(230, 57)
        Me.lblFourn.Text = "Fournisseur :"
        '
        'cboFourn
        '
        Me.cboFourn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFourn.Location = New System.Drawing.Point(330, 54)
        Me.cboFourn.Size = New System.Drawing.Size(200, 21)
        '
        'chkFournExclam
        '
        Me.chkFournExclam.AutoSize = True
        Me.chkFournExclam.Location = New System.Drawing.Point(330, 79)
        Me.chkFournExclam.Text = "Fournisseurs commençant par !"
        '
        'lblCat
        '
        Me.lblCat.AutoSize = True
        Me.lblCat.Location = New System.Drawing.Point(230, 107)
        Me.lblCat.Text = "Catégorie :"
        '
        'cboCat
        '
        Me.cboCat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCat.Location = New System.Drawing.Point(330, 104)
        Me.cboCat.Size = New System.Drawing.Size(200, 21)
        '
        'lblSCat
        '
        Me.lblSCat.AutoSize = True
        Me.lblSCat.Location = New System.Drawing.Point(230, 134)
        Me.lblSCat.Text = "Sous catégorie :"
        '
        'cboSCat
        '
        Me.cboSCat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSCat.Location = New System.Drawing.Point(330, 131)
        Me.cboSCat.Size = New System.Drawing.Size(200, 21)
        '
        'chkStockEntrepot0
        '
        Me.chkStockEntrepot0.AutoSize = True
        Me.chkStockEntrepot0.Location = New System.Drawing.Point(230, 161)
        Me.chkStockEntrepot0.Text = "Exclure les articles sans stock entrepôt"
        '
        'chkVentes0
        '
        Me.chkVentes0.AutoSize = True
        Me.chkVentes0.Location = New System.Drawing.Point(230, 184)
        Me.chkVentes0.Text = "Exclure les articles sans ventes"
        '
        'lblMaxSemStock
        '
        Me.lblMaxSemStock.AutoSize = True
        Me.lblMaxSemStock.Location = New System.Drawing.Point(230, 212)
        Me.lblMaxSemStock.Text = "Nbr sem stock max (0 = aucun) :"
        '
        'numMaxSemStock
        '
        Me.numMaxSemStock.Location = New System.Drawing.Point(430, 210)
        Me.numMaxSemStock.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.numMaxSemStock.Size = New System.Drawing.Size(60, 20)
        '
        'lblMinStock
        '
        Me.lblMinStock.AutoSize = True
        Me.lblMinStock.Location = New System.Drawing.Point(230, 238)
        Me.lblMinStock.Text = "Stock min :"
        '
        'numMinStock
        '
        Me.numMinStock.Location = New System.Drawing.Point(430, 236)
        Me.numMinStock.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.numMinStock.Size = New System.Drawing.Size(60, 20)
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(374, 280)
        Me.cmdOK.Size = New System.Drawing.Size(75, 25)
        Me.cmdOK.Text = "OK"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(455, 280)
        Me.cmdCancel.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancel.Text = "Annuler"
        '
        'frmExtractParams
        '
        Me.AcceptButton = Me.cmdOK
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(544, 317)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMag, Me.clbMag, Me.lblPeriode, Me.dtpDebut, Me.dtpFin, Me.lblFourn, Me.cboFourn, Me.chkFournExclam, Me.lblCat, Me.cboCat, Me.lblSCat, Me.cboSCat, Me.chkStockEntrepot0, Me.chkVentes0, Me.lblMaxSemStock, Me.numMaxSemStock, Me.lblMinStock, Me.numMinStock, Me.cmdOK, Me.cmdCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmExtractParams"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Paramètres de l'extraction"
        CType(Me.numMaxSemStock, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numMinStock, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblMag As System.Windows.Forms.Label
    Private WithEvents clbMag As System.Windows.Forms.CheckedListBox
    Private WithEvents lblPeriode As System.Windows.Forms.Label
    Private WithEvents dtpDebut As System.Windows.Forms.DateTimePicker
    Private WithEvents dtpFin As System.Windows.Forms.DateTimePicker
    Private WithEvents lblFourn As System.Windows.Forms.Label
    Private WithEvents cboFourn As System.Windows.Forms.ComboBox
    Private WithEvents chkFournExclam As System.Windows.Forms.CheckBox
    Private WithEvents lblCat As System.Windows.Forms.Label
    Private WithEvents cboCat As System.Windows.Forms.ComboBox
    Private WithEvents lblSCat As System.Windows.Forms.Label
    Private WithEvents cboSCat As System.Windows.Forms.ComboBox
    Private WithEvents chkStockEntrepot0 As System.Windows.Forms.CheckBox
    Private WithEvents chkVentes0 As System.Windows.Forms.CheckBox
    Private WithEvents lblMaxSemStock As System.Windows.Forms.Label
    Private WithEvents numMaxSemStock As System.Windows.Forms.NumericUpDown
    Private WithEvents lblMinStock As System.Windows.Forms.Label
    Private WithEvents numMinStock As System.Windows.Forms.NumericUpDown
    Private WithEvents cmdOK As System.Windows.Forms.Button
    Private WithEvents cmdCancel As System.Windows.Forms.Button
End Class
