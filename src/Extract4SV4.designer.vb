<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Extract4SV4
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Extract4SV4))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.C1DateEdit1 = New C1.Win.C1Input.C1DateEdit()
        Me.cmdGo = New System.Windows.Forms.Button()
        Me.lv4S = New slBaseGrid.ListView()
        Me.cmd4Sprocess = New System.Windows.Forms.Button()
        CType(Me.C1DateEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(31, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 101
        Me.Label1.Text = "Date Min:"
        '
        'C1DateEdit1
        '
        Me.C1DateEdit1.BackColor = System.Drawing.Color.PeachPuff
        Me.C1DateEdit1.Calendar.Animation = C1.Win.C1Input.CalendarAnimationEnum.None
        Me.C1DateEdit1.Calendar.Theme = C1.Win.C1Input.Themes.Office2007
        Me.C1DateEdit1.Calendar.Weeks = 0
        Me.C1DateEdit1.Font = New System.Drawing.Font("Verdana", 7.92!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1DateEdit1.FormatType = C1.Win.C1Input.FormatTypeEnum.ShortDate
        Me.C1DateEdit1.HelpButtonState = C1.Win.C1Input.ButtonState.Normal
        Me.C1DateEdit1.HelpButtonStyle.BackColor = System.Drawing.Color.Transparent
        Me.C1DateEdit1.HelpButtonStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1DateEdit1.Location = New System.Drawing.Point(94, 6)
        Me.C1DateEdit1.Name = "C1DateEdit1"
        Me.C1DateEdit1.NullText = "-"
        Me.C1DateEdit1.PickerFont = New System.Drawing.Font("Verdana", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.C1DateEdit1.Size = New System.Drawing.Size(84, 20)
        Me.C1DateEdit1.TabIndex = 100
        Me.C1DateEdit1.Tag = Nothing
        '
        'cmdGo
        '
        Me.cmdGo.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.cmdGo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.cmdGo.Image = CType(resources.GetObject("cmdGo.Image"), System.Drawing.Image)
        Me.cmdGo.Location = New System.Drawing.Point(34, 32)
        Me.cmdGo.Name = "cmdGo"
        Me.cmdGo.Size = New System.Drawing.Size(144, 59)
        Me.cmdGo.TabIndex = 102
        Me.cmdGo.Text = "Extraire   "
        Me.cmdGo.UseVisualStyleBackColor = False
        '
        'lv4S
        '
        Me.lv4S.CheckBoxes = True
        Me.lv4S.HideSelection = False
        Me.lv4S.LargeImageList = Nothing
        Me.lv4S.Location = New System.Drawing.Point(203, 6)
        Me.lv4S.Name = "lv4S"
        Me.lv4S.NotClickable = False
        Me.lv4S.ShowItemToolTips = True
        Me.lv4S.Size = New System.Drawing.Size(592, 478)
        Me.lv4S.SmallImageList = Nothing
        Me.lv4S.TabIndex = 128
        Me.lv4S.View = System.Windows.Forms.View.Details
        '
        'cmd4Sprocess
        '
        Me.cmd4Sprocess.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.cmd4Sprocess.Enabled = False
        Me.cmd4Sprocess.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.cmd4Sprocess.Image = CType(resources.GetObject("cmd4Sprocess.Image"), System.Drawing.Image)
        Me.cmd4Sprocess.Location = New System.Drawing.Point(34, 127)
        Me.cmd4Sprocess.Name = "cmd4Sprocess"
        Me.cmd4Sprocess.Size = New System.Drawing.Size(144, 59)
        Me.cmd4Sprocess.TabIndex = 103
        Me.cmd4Sprocess.Text = "Traiter   "
        Me.cmd4Sprocess.UseVisualStyleBackColor = False
        '
        'Extract4SV4
        '
        Me.BackColor = System.Drawing.Color.Wheat
        Me.ClientSize = New System.Drawing.Size(807, 495)
        Me.Controls.Add(Me.cmd4Sprocess)
        Me.Controls.Add(Me.lv4S)
        Me.Controls.Add(Me.cmdGo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.C1DateEdit1)
        Me.Name = "Extract4SV4"
        Me.Text = "Exctraction 4S"
        CType(Me.C1DateEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents C1DateEdit1 As C1.Win.C1Input.C1DateEdit
    Private WithEvents cmdGo As Button
    Private WithEvents lv4S As slBaseGrid.ListView
    Private WithEvents cmd4Sprocess As Button
End Class
