' Applies sale-price discounts read from a two-column semicolon-separated file of article ids and
' rates. After the header, each line runs its own UPDATE at once, so lines processed before an
' error stay changed.
Imports System.IO
Imports Syvoza
Imports Syvoza.slTools
Imports Syvoza.slConnect

Public Class ModifPVS
    Public Shared Sub Start()

        Dim sFileName As String = Nothing
        Dim oStatus As New slTools.frmStatus

        sFileName = cTools.GetOpenFileName("Nom du fichier de taux", "Fichier csv (*.csv)|*.csv", System.IO.Path.Combine(Application.StartupPath, "Data"))
        If sFileName Is Nothing Then Return

        Using dc As New dcSolrenexDataContext(slConnect.defs.gDBConfigMgr.cxString)
            Using sr As StreamReader = My.Computer.FileSystem.OpenTextFileReader(sFileName, Text.Encoding.Default)
                Dim iIndexLine As Integer = 0
                Try
                    oStatus.Show("Opération en cours ...")
                    Do While Not sr.EndOfStream
                        System.Windows.Forms.Application.DoEvents()
                        iIndexLine += 1
                        Dim sLine() As String
                        If iIndexLine = 1 Then
                            sr.ReadLine()
                            Continue Do
                        End If
                        sLine = sr.ReadLine().Split(";"c)
                        ' An empty id ends the import before the field count is checked, so a
                        ' trailing blank line is accepted.
                        If String.IsNullOrEmpty(sLine(0)) Then Exit Do
                        If sLine.Length <> 2 Then
                            oStatus.Hide()
                            slTools.SyvozaMessage.Show($"Ligne {iIndexLine}: Erreur de format de fichier", "")
                            Return
                        End If
                        Dim iArtId As Long = CLng(sLine(0))
                        ' The last character of the rate is dropped before conversion, so "30%"
                        ' becomes 30 and a multiplier of 0.7.
                        Dim dTaux As Double = 1 - (CInt(sLine(1).Remove(sLine(1).Length - 1)) / 100)
                        ' Sets pvSolde for every stockMag row of that article, whatever the store,
                        ' with the values passed as command parameters.
                        dc.ExecuteCommand("UPDATE stockMag SET pvSolde = prixVente * {0} WHERE idArt = {1}", dTaux, iArtId)
                    Loop
                    oStatus.Hide()
                    slTools.SyvozaMessage.Show("Opération terminée avec succès", "")
                Catch ex As Exception
                    Throw New cTools.SyvozaException($"Ligne {iIndexLine}: Erreur de modification des PVS", ex)
                Finally
                    ' Hiding again here closes the status form on every exit path, including the
                    ' early Return and exceptions.
                    oStatus.Hide()
                End Try
            End Using
        End Using
    End Sub
End Class
