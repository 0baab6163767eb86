' Stand-in for the C1.C1Excel spreadsheet component (C1XLBook, XLSheet, XLCell, XLStyle), written
' over ClosedXML. Only the members the extension calls, plus C1XLBook.Save. Every index is 0-based:
' row 0 is Excel row 1, column 0 is column A.
Imports System.IO
Imports ClosedXML.Excel

Namespace C1.C1Excel

    Public Class C1XLBook
        Friend Workbook As XLWorkbook = New XLWorkbook()

        Public Sub Load(fileName As String)
            Workbook = New XLWorkbook(fileName)
        End Sub

        Public Sub Save(fileName As String)
            Workbook.SaveAs(fileName)
        End Sub

        Public ReadOnly Property Sheets As XLSheetCollection
            Get
                Return New XLSheetCollection(Me)
            End Get
        End Property
    End Class

    Public Class XLSheetCollection
        Private ReadOnly _book As C1XLBook

        Friend Sub New(book As C1XLBook)
            _book = book
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As XLSheet
            Get
                Return New XLSheet(_book.Workbook.Worksheet(index + 1))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return _book.Workbook.Worksheets.Count
            End Get
        End Property

        Public Sub RemoveAt(index As Integer)
            _book.Workbook.Worksheet(index + 1).Delete()
        End Sub
    End Class

    Public Class XLSheet
        Friend ReadOnly Sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            Me.Sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(row As Integer, col As Integer) As XLCell
            Get
                Return New XLCell(Sheet, Sheet.Cell(row + 1, col + 1))
            End Get
        End Property

        Public ReadOnly Property Columns As XLColumnCollection
            Get
                Return New XLColumnCollection(Sheet)
            End Get
        End Property

        Public ReadOnly Property Rows As XLRowCollection
            Get
                Return New XLRowCollection(Sheet)
            End Get
        End Property
    End Class

    Public Class XLColumnCollection
        Private ReadOnly _sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            _sheet = sheet
        End Sub

        ''' <summary>Number of columns up to the last one holding a value, a formula or a format.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Dim last = _sheet.LastColumnUsed(XLCellsUsedOptions.All)
                Return If(last Is Nothing, 0, last.ColumnNumber())
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As XLColumn
            Get
                Return New XLColumn(_sheet.Column(index + 1))
            End Get
        End Property

        ''' <summary>Inserts an empty column at index; that column and the ones after it move right.</summary>
        Public Sub Insert(index As Integer)
            _sheet.Column(index + 1).InsertColumnsBefore(1)
        End Sub

        Public Sub RemoveAt(index As Integer)
            _sheet.Column(index + 1).Delete()
        End Sub
    End Class

    Public Class XLColumn
        Private ReadOnly _column As IXLColumn

        Friend Sub New(column As IXLColumn)
            _column = column
        End Sub

        Public Property Width As Double
            Get
                Return _column.Width
            End Get
            Set(value As Double)
                _column.Width = value
            End Set
        End Property
    End Class

    Public Class XLRowCollection
        Private ReadOnly _sheet As IXLWorksheet

        Friend Sub New(sheet As IXLWorksheet)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As XLRow
            Get
                Return New XLRow(_sheet.Row(index + 1))
            End Get
        End Property

        ''' <summary>Inserts an empty row at index; that row and the ones below it move down.</summary>
        Public Sub Insert(index As Integer)
            _sheet.Row(index + 1).InsertRowsAbove(1)
        End Sub

        Public Sub Remove(row As XLRow)
            row.Row.Delete()
        End Sub
    End Class

    Public Class XLRow
        Friend ReadOnly Row As IXLRow

        Friend Sub New(row As IXLRow)
            Me.Row = row
        End Sub

        Public Property Height As Double
            Get
                Return Row.Height
            End Get
            Set(value As Double)
                Row.Height = value
            End Set
        End Property

        Public Property Style As XLStyle
            Get
                Return New XLStyle(Row.Style)
            End Get
            Set(value As XLStyle)
                value.ApplyTo(Row)
            End Set
        End Property
    End Class

    Public Class XLCell
        Private ReadOnly _sheet As IXLWorksheet
        Private ReadOnly _cell As IXLCell

        Friend Sub New(sheet As IXLWorksheet, cell As IXLCell)
            _sheet = sheet
            _cell = cell
        End Sub

        ''' <summary>
        ''' Nothing when the cell is empty. Setting Nothing empties it; a String stays text; an Image
        ''' is placed as a picture whose top-left corner is this cell.
        ''' </summary>
        Public Property Value As Object
            Get
                If _cell.HasFormula Then Return _cell.CachedValue
                If _cell.IsEmpty() Then Return Nothing
                Return _cell.Value
            End Get
            Set(value As Object)
                If value Is Nothing Then
                    _cell.Clear(XLClearOptions.Contents)
                ElseIf TypeOf value Is Image Then
                    Dim stream As New MemoryStream()
                    CType(value, Image).Save(stream, Imaging.ImageFormat.Png)
                    stream.Position = 0
                    _sheet.AddPicture(stream, Drawings.XLPictureFormat.Png).MoveTo(_cell)
                ElseIf TypeOf value Is String Then
                    _cell.SetValue(CStr(value))
                Else
                    _cell.Value = value
                End If
            End Set
        End Property

        ''' <summary>A1 text of the cell's formula without the leading "=", or "" when it has none.</summary>
        Public Property Formula As String
            Get
                Return If(_cell.HasFormula, _cell.FormulaA1, "")
            End Get
            Set(value As String)
                _cell.FormulaA1 = value
            End Set
        End Property

        Public Property Style As XLStyle
            Get
                Return New XLStyle(_cell.Style)
            End Get
            Set(value As XLStyle)
                value.ApplyTo(_cell)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A style made with New(book) carries the number format set in Format; a style read from a cell
    ''' or a row copies that cell's or row's whole style when it is assigned elsewhere.
    ''' </summary>
    Public Class XLStyle
        Private ReadOnly _source As IXLStyle
        Private _format As String

        Public Sub New(book As C1XLBook)
        End Sub

        Friend Sub New(source As IXLStyle)
            _source = source
        End Sub

        Public Property Format As String
            Get
                Return If(_source Is Nothing, _format, _source.NumberFormat.Format)
            End Get
            Set(value As String)
                _format = value
            End Set
        End Property

        Friend Sub ApplyTo(cell As IXLCell)
            If _source IsNot Nothing Then
                cell.Style = _source
            Else
                cell.Style.NumberFormat.Format = _format
            End If
        End Sub

        Friend Sub ApplyTo(row As IXLRow)
            If _source IsNot Nothing Then
                row.Style = _source
            Else
                row.Style.NumberFormat.Format = _format
            End If
        End Sub
    End Class
End Namespace
