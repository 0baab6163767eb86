' Stand-in for the host program's Syvoza libraries (slTools, slCommun, slBaseGrid): the message box,
' status and report windows, the dialogs and the small tools that the extension calls. Each dialog is a
' real window; an answer queued through StandInAnswers (tests only) is taken instead of a person's.
Imports System.Configuration
Imports System.IO
Imports System.Data.SqlServerCe

Namespace Syvoza.slTools
    Public Enum SyvozaMessageBoxButtons
        OK
        YesNo
    End Enum

    Public Class SyvozaMessage
        Public Shared Function Show(text As String, caption As String) As DialogResult
            Return Show(text, "", caption, SyvozaMessageBoxButtons.OK, MessageBoxIcon.Information)
        End Function

        Public Shared Function Show(title As String, text As String, caption As String) As DialogResult
            Return Show(title, text, caption, SyvozaMessageBoxButtons.OK, MessageBoxIcon.Information)
        End Function

        Public Shared Function Show(text As String, caption As String, buttons As SyvozaMessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return Show(text, "", caption, buttons, icon)
        End Function

        Public Shared Function Show(title As String, text As String, caption As String, buttons As SyvozaMessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Dim message As String = If(String.IsNullOrEmpty(text), title, title & vbCrLf & text)
            Dim answer As Object = Nothing
            If StandInAnswers.TryTake(message, answer) Then Return CType(answer, DialogResult)
            Return MessageBox.Show(message, caption, If(buttons = SyvozaMessageBoxButtons.YesNo, MessageBoxButtons.YesNo, MessageBoxButtons.OK), icon)
        End Function
    End Class

    ''' <summary>Non-modal window telling what runs, with an optional progress bar.</summary>
    Public Class frmStatus
        Inherits Form

        Public Enum StatusImageEnum
            None
            Solrenex
        End Enum

        Private ReadOnly _label As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}
        Private ReadOnly _bar As New ProgressBar With {.Dock = DockStyle.Bottom, .Visible = False}

        Public Property DisplayImage As StatusImageEnum

        Public Sub New()
            Text = "Syvoza"
            Size = New Size(360, 120)
            StartPosition = FormStartPosition.CenterScreen
            Controls.Add(_label)
            Controls.Add(_bar)
        End Sub

        Public Property ShowProgress As Boolean
            Get
                Return _bar.Visible
            End Get
            Set(value As Boolean)
                _bar.Visible = value
            End Set
        End Property

        Public Property Progress As Integer
            Get
                Return _bar.Value
            End Get
            Set(value As Integer)
                _bar.Value = Math.Max(0, Math.Min(100, value))
            End Set
        End Property

        Public Property Message As String
            Get
                Return _label.Text
            End Get
            Set(value As String)
                _label.Text = value
                _label.Refresh()
            End Set
        End Property

        Public Overloads Sub Show(text As String)
            Message = text
            Show()
        End Sub
    End Class

    ''' <summary>Report window: lines gathered one by one, then shown together.</summary>
    Public Class frmExtendedMessage
        Inherits Form

        Public Enum MessageLevel
            Normal
            Warning
        End Enum

        Private ReadOnly _lines As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}

        Public Sub New()
            Text = "Syvoza"
            Size = New Size(600, 400)
            Controls.Add(_lines)
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Controls.Add(ok)
            AcceptButton = ok
            CancelButton = ok
        End Sub

        Public Sub AddLine(text As String, level As MessageLevel)
            _lines.AppendText(If(level = MessageLevel.Warning, "Attention : ", "") & text & vbCrLf)
        End Sub

        Public Sub AddLineFormat(level As MessageLevel, format As String, ParamArray args() As Object)
            AddLine(String.Format(format, args), level)
        End Sub

        Public Function HasMessage() As Boolean
            Return _lines.TextLength > 0
        End Function

        Public Overloads Function ShowDialog(title As String, header As String) As DialogResult
            Text = title
            If Not String.IsNullOrEmpty(header) Then _lines.Text = header & vbCrLf & _lines.Text
            Return ShowDialog()
        End Function

        Public Overloads Function ShowDialog() As DialogResult
            Dim answer As Object = Nothing
            If StandInAnswers.TryTake(_lines.Text, answer) Then Return DialogResult.OK
            Return MyBase.ShowDialog()
        End Function
    End Class

    ''' <summary>Dialog asking a period.</summary>
    Public Class frmEnterDates
        Inherits Form

        Private ReadOnly _start As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(10, 10)}
        Private ReadOnly _end As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Location = New Point(10, 40)}

        Public Sub New()
            Text = "Période"
            Size = New Size(260, 150)
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(10, 75)}
            Dim cancel As New Button With {.Text = "Annuler", .DialogResult = DialogResult.Cancel, .Location = New Point(100, 75)}
            Controls.AddRange({_start, _end, ok, cancel})
            AcceptButton = ok
            CancelButton = cancel
        End Sub

        Public ReadOnly Property StartDate As Date
            Get
                Return _start.Value.Date
            End Get
        End Property

        Public ReadOnly Property EndDate As Date
            Get
                Return _end.Value.Date
            End Get
        End Property

        ''' <summary>A queued answer is the two dates {start, end}, or Nothing to cancel.</summary>
        Public Overloads Function ShowDialog() As DialogResult
            Dim answer As Object = Nothing
            If StandInAnswers.TryTake(Me, answer) Then
                If answer Is Nothing Then Return DialogResult.Cancel
                _start.Value = CType(answer, Date())(0)
                _end.Value = CType(answer, Date())(1)
                Return DialogResult.OK
            End If
            Return MyBase.ShowDialog()
        End Function
    End Class

    Public Module cTools
        Public Class SyvozaException
            Inherits Exception

            Public Sub New(message As String, inner As Exception)
                MyBase.New(message, inner)
            End Sub
        End Class

        Public Function GetOpenFileName(title As String, filter As String, initialDirectory As String) As String
            Dim answer As Object = Nothing
            If StandInAnswers.TryTake(title, answer) Then Return CStr(answer)
            Using dialog As New OpenFileDialog With {.Title = title, .Filter = filter, .InitialDirectory = initialDirectory}
                Return If(dialog.ShowDialog() = DialogResult.OK, dialog.FileName, Nothing)
            End Using
        End Function

        ''' <summary>Asks a date, proposing the one given; False when cancelled.</summary>
        Public Function EnterDate(prompt As String, ByRef value As Date) As Boolean
            Dim answer As Object = Nothing
            If StandInAnswers.TryTake(prompt, answer) Then
                If answer Is Nothing Then Return False
                value = CDate(answer)
                Return True
            End If
            Dim picker As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Value = value}
            If AskInDialog(prompt, picker) Then
                value = picker.Value.Date
                Return True
            End If
            Return False
        End Function

        ''' <summary>Asks a text of at most maxLength characters; Nothing when cancelled.</summary>
        Public Function GetInput(prompt As String, maxLength As Integer) As String
            Dim answer As Object = Nothing
            If StandInAnswers.TryTake(prompt, answer) Then Return CStr(answer)
            Dim box As New TextBox With {.MaxLength = maxLength, .Width = 300}
            Return If(AskInDialog(prompt, box), box.Text, Nothing)
        End Function

        Private Function AskInDialog(prompt As String, input As Control) As Boolean
            Using dialog As New Form With {.Text = prompt, .Size = New Size(360, 150), .StartPosition = FormStartPosition.CenterScreen}
                Dim label As New Label With {.Text = prompt, .AutoSize = True, .Location = New Point(10, 8)}
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(10, 65)}
                Dim cancel As New Button With {.Text = "Annuler", .DialogResult = DialogResult.Cancel, .Location = New Point(100, 65)}
                input.Location = New Point(10, 30)
                dialog.Controls.AddRange({label, input, ok, cancel})
                dialog.AcceptButton = ok
                dialog.CancelButton = cancel
                Return dialog.ShowDialog() = DialogResult.OK
            End Using
        End Function

        Public Function SubstringBeforeFirst(text As String, separator As String) As String
            Dim index As Integer = text.IndexOf(separator)
            Return If(index < 0, text, text.Substring(0, index))
        End Function

        Public Function IsInteger(text As String) As Boolean
            Return Integer.TryParse(text, Nothing)
        End Function

        ''' <summary>Appends the exception to a log file beside the program.</summary>
        Public Sub LogSyvozaException(title As String, ex As Exception, fileName As String)
            File.AppendAllText(Path.Combine(Application.StartupPath, fileName), $"{Now:s} {title}: {ex}{vbCrLf}")
        End Sub

        Public Function ResizeImage(img As Image, width As Integer, height As Integer, keepRatio As Boolean) As Image
            If keepRatio Then
                Dim ratio As Double = Math.Min(width / img.Width, height / img.Height)
                width = CInt(img.Width * ratio)
                height = CInt(img.Height * ratio)
            End If
            Return New Bitmap(img, Math.Max(1, width), Math.Max(1, height))
        End Function
    End Module

    ''' <summary>Joins elements with a separator.</summary>
    Public Class cStringSeparator
        Private ReadOnly _separator As String
        Private ReadOnly _elements As New List(Of String)

        Public Sub New(separator As String)
            _separator = separator
        End Sub

        Public Sub AddElement(element As Object)
            _elements.Add(Convert.ToString(element))
        End Sub

        Public Function Build() As String
            Return String.Join(_separator, _elements)
        End Function
    End Class

    Public Class Utils
        ''' <summary>Folder of the model images, from the configuration.</summary>
        Public Shared ReadOnly Property ImageDirectory As String
            Get
                Return ConfigurationManager.AppSettings("ImageDirectory")
            End Get
        End Property
    End Class
End Namespace

Namespace Syvoza.slCommun
    Public Class ListItem
        Public Property ID As Integer
        Public Property Value As String

        Public Sub New(id As Integer, value As String)
            Me.ID = id
            Me.Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class

    Public Module CV
        ''' <summary>An amount rounded to the cent.</summary>
        Public Function CMoney(value As Object) As Decimal
            Return Math.Round(Convert.ToDecimal(value), 2)
        End Function
    End Module

    Public Class cModInfo
        ''' <summary>The image file of the image folder named after the model, else "".</summary>
        Public Shared Function MatchingFileName(model As String) As String
            Dim folder As String = Syvoza.slTools.Utils.ImageDirectory
            If String.IsNullOrEmpty(folder) OrElse Not Directory.Exists(folder) Then Return ""
            Return If(Directory.GetFiles(folder, model & ".*").FirstOrDefault(), "")
        End Function
    End Class

    Friend Module Db
        ''' <summary>Rows of a query on the Detail database, each as an array of values.</summary>
        Friend Function Query(sql As String) As List(Of Object())
            Dim rows As New List(Of Object())
            Using connection As New SqlCeConnection(Syvoza.slConnect.defs.gDBConfigMgr.cxString)
                connection.Open()
                Using command = connection.CreateCommand()
                    command.CommandText = sql
                    Using reader = command.ExecuteReader()
                        While reader.Read()
                            Dim values(reader.FieldCount - 1) As Object
                            reader.GetValues(values)
                            rows.Add(values)
                        End While
                    End Using
                End Using
            End Using
            Return rows
        End Function
    End Module

    Public Class myConfig
        Private Shared _ids As New List(Of Integer)

        ''' <summary>
        ''' Rank of each category, the Categorie rows taken in id order. The ids are read once and read
        ''' again only for a category not among them, since a sort asks for a rank at each comparison.
        ''' </summary>
        Public Shared Function categOrder(idCat As Integer) As Integer
            If Not _ids.Contains(idCat) Then
                _ids = Db.Query("SELECT id FROM Categorie ORDER BY id").Select(Function(r) Convert.ToInt32(r(0))).ToList()
            End If
            Return _ids.IndexOf(idCat)
        End Function
    End Class

    ''' <summary>Dialog choosing stores (FournMag rows of type 2).</summary>
    Public Class MagSelector
        Public ReadOnly Property SelectedElemListOfInt As New List(Of Integer)

        Public Function SelectMultiElem(title As String) As Boolean
            SelectedElemListOfInt.Clear()
            Dim answer As Object = Nothing
            If StandInAnswers.TryTake(title, answer) Then
                If answer Is Nothing Then Return False
                SelectedElemListOfInt.AddRange(CType(answer, IEnumerable(Of Integer)))
                Return True
            End If
            Using dialog As New Form With {.Text = title, .Size = New Size(320, 360), .StartPosition = FormStartPosition.CenterScreen}
                Dim list As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}
                For Each row In Db.Query("SELECT id, raison_sociale FROM FournMag WHERE type = 2 ORDER BY raison_sociale")
                    list.Items.Add(New ListItem(Convert.ToInt32(row(0)), Convert.ToString(row(1))))
                Next
                Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
                dialog.Controls.AddRange({list, ok})
                dialog.AcceptButton = ok
                If dialog.ShowDialog() <> DialogResult.OK OrElse list.CheckedItems.Count = 0 Then Return False
                SelectedElemListOfInt.AddRange(list.CheckedItems.Cast(Of ListItem)().Select(Function(m) m.ID))
                Return True
            End Using
        End Function
    End Class
End Namespace

Namespace Syvoza.slBaseGrid
    Public Class ListView
        Inherits System.Windows.Forms.ListView

        Public Property NotClickable As Boolean
    End Class
End Namespace
