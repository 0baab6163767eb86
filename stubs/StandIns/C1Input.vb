' Stand-in for the C1.Win.C1Input date editor (C1DateEdit and the enums its designer code names) and
' for C1.Win.C1FlexGrid.CellStyleEnum. The date editor is a DateTimePicker with a check box: unticked
' means no date.
Imports System.ComponentModel

Namespace C1.Win.C1Input

    Public Enum CalendarAnimationEnum
        None
    End Enum

    Public Enum Themes
        Office2007
    End Enum

    Public Enum FormatTypeEnum
        ShortDate
    End Enum

    Public Enum ButtonState
        Normal
    End Enum

    Public Class DropDownCalendar
        Public Property Animation As CalendarAnimationEnum
        Public Property Theme As Themes
        Public Property Weeks As Integer
    End Class

    Public Class ButtonStyle
        Public Property BackColor As Color
        Public Property Font As Font
    End Class

    Public Class C1DateEdit
        Inherits DateTimePicker
        Implements ISupportInitialize

        Public Sub New()
            Format = DateTimePickerFormat.Short
            ShowCheckBox = True
            Checked = False
        End Sub

        Public ReadOnly Property Calendar As New DropDownCalendar
        Public ReadOnly Property HelpButtonStyle As New ButtonStyle
        Public Property FormatType As FormatTypeEnum
        Public Property HelpButtonState As ButtonState
        Public Property NullText As String
        Public Property PickerFont As Font

        ''' <summary>Nothing when no date is chosen (check box unticked), else the chosen Date.</summary>
        Public Shadows Property Value As Object
            Get
                If Not Checked Then Return Nothing
                Return MyBase.Value.Date
            End Get
            Set(value As Object)
                If value Is Nothing OrElse IsDBNull(value) Then
                    Checked = False
                Else
                    MyBase.Value = CDate(value)
                    Checked = True
                End If
            End Set
        End Property

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class
End Namespace

Namespace C1.Win.C1FlexGrid
    Public Enum CellStyleEnum
        Normal
    End Enum
End Namespace
