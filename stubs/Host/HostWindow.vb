' Stand-in for the host back-office program: it sets up the Syvoza globals from its configuration
' and shows one button per command of the extension, each calling that command's entry by
' reflection, as the host loads extension commands.
Imports System.Configuration
Imports System.Reflection

Public Class HostWindow
    Inherits Form

    ''' <summary>Caption, class of the extension, and entry (a shared method, or Show for a form).</summary>
    Private Shared ReadOnly Jobs As String(,) = {
        {"Import réglages réassort articles", "ImportArticle", "Start"},
        {"Création BC fournisseurs", "ImportBC", "Start"},
        {"Création BCI dépôt -> magasins", "ImportBCI", "Start"},
        {"Modification PV soldés", "ModifPVS", "Start"},
        {"Analyse ventes fidélité", "FidelAnalysis", "Start"},
        {"Import compteurs de passage", "cImportPassages", "Process"},
        {"Extraction réassort", "ExtractReassort", "Start"},
        {"Extraction dates réassort", "ExtractReassortDates", "Start"},
        {"Analyse 4S", "Extract4SV4", "Show"}}

    Public Sub New()
        Text = "Syvoza - extSolreNex"
        Size = New Size(360, 80 + 40 * Jobs.GetLength(0))
        For i = 0 To Jobs.GetLength(0) - 1
            Dim typeName As String = Jobs(i, 1)
            Dim entry As String = Jobs(i, 2)
            Dim button As New Button With {.Text = Jobs(i, 0), .Location = New Point(20, 15 + 40 * i), .Size = New Size(300, 32)}
            AddHandler button.Click, Sub() Run(typeName, entry)
            Controls.Add(button)
        Next
    End Sub

    Private Shared Sub Run(typeName As String, entry As String)
        Try
            Dim jobType As Type = GetType(extSolreNex.ImportArticle).Assembly.GetType("extSolreNex." & typeName)
            If entry = "Show" Then
                CType(Activator.CreateInstance(jobType), Form).Show()
            Else
                jobType.GetMethod(entry, BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, Nothing)
            End If
        Catch ex As TargetInvocationException
            ShowError(ex.InnerException, typeName)
        End Try
    End Sub

    Private Shared Sub ShowError(ex As Exception, title As String)
        MessageBox.Show(ex.ToString(), title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    <STAThread>
    Public Shared Sub Main()
        Syvoza.slCommun.defs.gIdDepot = CInt(ConfigurationManager.AppSettings("IdDepot"))
        ' As the host does, an error in a window of the extension is shown and the program goes on.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(sender, e) ShowError(e.Exception, "Syvoza")
        Application.EnableVisualStyles()
        Application.Run(New HostWindow())
    End Sub
End Class
