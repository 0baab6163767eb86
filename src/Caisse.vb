' Maps one row of the dbo.Caisse table to an object that LINQ to SQL can load, track and save.
' Each mapped property keeps its value in the private field named by its Column attribute's
' Storage. Each setter does nothing when the new value equals the stored one. Otherwise it raises
' PropertyChanging before writing the field and PropertyChanged after, so a DataContext listening
' to the first event can record the row's original values before any field moves. The row has no
' associations, so no setter touches another object.
Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.Caisse")> _
Public Class Caisse
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' One shared argument with an empty property name is reused for every PropertyChanging event, so
  ''' raising it allocates nothing. Listeners learn only that some property of this row is about to
  ''' change, not which one.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Integer
  Private _idMag As Integer
  Private _date As Date
  Private _closed As Boolean
  Private _closedTime As Nullable(Of Date)
  Private _commentaire As String
  Private _fondCaisse As Decimal
  Private _empreinte As String

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' With IsDbGenerated and AutoSync.OnInsert, the identity value is produced by the database and
  ''' read back into _id after the row is inserted.
  ''' </summary>
  <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
  Public Property id() As Integer
    Get
      Return Me._id
    End Get
    Set(ByVal value As Integer)
      ' An equal value raises no events, so assigning the current value leaves the row unmodified
      ' for change tracking.
      If ((Me._id = value) = False) Then
        Me.SendPropertyChanging()
        Me._id = value
        Me.SendPropertyChanged("id")
      End If
    End Set
  End Property

  <Column(Storage:="_idMag", DbType:="Int NOT NULL")> _
  Public Property idMag() As Integer
    Get
      Return Me._idMag
    End Get
    Set(ByVal value As Integer)
      If ((Me._idMag = value) = False) Then
        Me.SendPropertyChanging()
        Me._idMag = value
        Me.SendPropertyChanged("idMag")
      End If
    End Set
  End Property

  <Column(Name:="date", Storage:="_date", DbType:="DateTime NOT NULL")> _
  Public Property [date]() As Date
    Get
      Return Me._date
    End Get
    Set(ByVal value As Date)
      If ((Me._date = value) = False) Then
        Me.SendPropertyChanging()
        Me._date = value
        Me.SendPropertyChanged("[date]")
      End If
    End Set
  End Property

  <Column(Storage:="_closed", DbType:="Bit NOT NULL")> _
  Public Property closed() As Boolean
    Get
      Return Me._closed
    End Get
    Set(ByVal value As Boolean)
      If ((Me._closed = value) = False) Then
        Me.SendPropertyChanging()
        Me._closed = value
        Me.SendPropertyChanged("closed")
      End If
    End Set
  End Property

  <Column(Storage:="_closedTime", DbType:="DateTime")> _
  Public Property closedTime() As Nullable(Of Date)
    Get
      Return Me._closedTime
    End Get
    Set(ByVal value As Nullable(Of Date))
      ' Nullable Equals treats two Nothing values as equal, so clearing an already empty
      ' closedTime raises nothing. A date replacing Nothing, or the reverse, counts as a change.
      If (Me._closedTime.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._closedTime = value
        Me.SendPropertyChanged("closedTime")
      End If
    End Set
  End Property

  <Column(Storage:="_commentaire", DbType:="VarChar(250)")> _
  Public Property commentaire() As String
    Get
      Return Me._commentaire
    End Get
    Set(ByVal value As String)
      ' The shared String.Equals accepts Nothing on either side without throwing. Nothing and an
      ' empty string compare unequal, so switching between them counts as a change.
      If (String.Equals(Me._commentaire, value) = False) Then
        Me.SendPropertyChanging()
        Me._commentaire = value
        Me.SendPropertyChanged("commentaire")
      End If
    End Set
  End Property

  <Column(Storage:="_fondCaisse", DbType:="Decimal(19,2) NOT NULL")> _
  Public Property fondCaisse() As Decimal
    Get
      Return Me._fondCaisse
    End Get
    Set(ByVal value As Decimal)
      If ((Me._fondCaisse = value) = False) Then
        Me.SendPropertyChanging()
        Me._fondCaisse = value
        Me.SendPropertyChanged("fondCaisse")
      End If
    End Set
  End Property

  ''' <summary>
  ''' CanBeNull False and NOT NULL are declared only in the mapping; the setter itself still accepts
  ''' Nothing.
  ''' </summary>
  <Column(Storage:="_empreinte", DbType:="NVarChar(256) NOT NULL", CanBeNull:=False)> _
  Public Property empreinte() As String
    Get
      Return Me._empreinte
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._empreinte, value) = False) Then
        Me.SendPropertyChanging()
        Me._empreinte = value
        Me.SendPropertyChanged("empreinte")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub SendPropertyChanging()
    ' PropertyChangingEvent is the hidden delegate field that VB creates for the event; checking
    ' it skips the raise when nobody listens.
    If ((Me.PropertyChangingEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End If
  End Sub

  Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
    If ((Me.PropertyChangedEvent Is Nothing) = False) Then
      ' Unlike the changing event, each call builds new arguments carrying the property name it
      ' was given.
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End If
  End Sub
End Class
