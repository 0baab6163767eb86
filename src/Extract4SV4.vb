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

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click
    End Sub

    Private Sub Extract4S_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    Private Shared Function StyleCol(idCol As Integer) As CellStyleEnum

    End Function

End Class
