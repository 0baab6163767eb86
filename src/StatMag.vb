Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' Daily figures of one store.
''' </summary>
<Table(Name:="dbo.StatMag")> _
Public Class StatMag
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' Shared and reused for every PropertyChanging raise.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _idmag As Integer
  Private _date As Date
  Private _nbrPassage As Nullable(Of Integer)

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' idmag and date form the composite key; neither can be changed on a tracked row at
  ''' SubmitChanges, so another day or store needs a new row.
  ''' </summary>
  <Column(Storage:="_idmag", DbType:="Int NOT NULL", IsPrimaryKey:=True)> _
  Public Property idmag() As Integer
    Get
      Return Me._idmag
    End Get
    Set(ByVal value As Integer)
      If ((Me._idmag = value) = False) Then
        Me.SendPropertyChanging()
        Me._idmag = value
        Me.SendPropertyChanged("idmag")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The property is bracketed because Date is a Visual Basic keyword.
  ''' </summary>
  <Column(Name:="date", Storage:="_date", DbType:="DateTime NOT NULL", IsPrimaryKey:=True)> _
  Public Property [date]() As Date
    Get
      Return Me._date
    End Get
    Set(ByVal value As Date)
      ' DateTime keeps the time, so two values on the same day with different times are different
      ' keys.
      If ((Me._date = value) = False) Then
        Me.SendPropertyChanging()
        Me._date = value
        Me.SendPropertyChanged("date")
      End If
    End Set
  End Property

  <Column(Storage:="_nbrPassage", DbType:="Int")> _
  Public Property nbrPassage() As Nullable(Of Integer)
    Get
      ' Nothing means no count is stored; the column accepts NULL.
      Return Me._nbrPassage
    End Get
    Set(ByVal value As Nullable(Of Integer))
      ' Nullable Equals tells Nothing from 0, so setting 0 over Nothing is a change and raises
      ' both events.
      If (Me._nbrPassage.Equals(value) = False) Then
        ' Raised before the write so the tracker can keep the old value.
        Me.SendPropertyChanging()
        Me._nbrPassage = value
        Me.SendPropertyChanged("nbrPassage")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub SendPropertyChanging()
    ' Skips the raise while no handler is attached.
    If ((Me.PropertyChangingEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End If
  End Sub

  Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
    If ((Me.PropertyChangedEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End If
  End Sub
End Class
