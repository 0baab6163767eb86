' Maps one row of the dbo.PS_Article table as a one-to-one companion of an Article. Its primary
' key idArt is also the foreign key to Article.id. The Article setter keeps both ends paired: it
' clears the old Article's PS_Article, points the new Article's PS_Article at this row, and copies
' that Article's id into idArt. The other properties are plain columns with the usual compare,
' notify-changing, store, notify-changed setters.
Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.PS_Article")> _
Public Class PS_Article
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  ''' <summary>
  ''' Both primary key and foreign key, and not generated by the database, so it must be set,
  ''' directly or through Article, before the row is inserted.
  ''' </summary>
  Private _idArt As Long
  Private _colis As String
  Private _arretReassort As Boolean
  Private _arretReassortTempo As Boolean
  Private _dateArretTempo As Nullable(Of Date)
  Private _dateRepriseTempo As Nullable(Of Date)
  Private _Article As EntityRef(Of Article)

  Public Sub New()
    MyBase.New()
    ' Default EntityRef with nothing loaded or assigned, so idArt can still be set directly at
    ' first.
    Me._Article = CType(Nothing, EntityRef(Of Article))
  End Sub

  <Column(Storage:="_idArt", DbType:="BigInt NOT NULL", IsPrimaryKey:=True)> _
  Public Property idArt() As Long
    Get
      Return Me._idArt
    End Get
    Set(ByVal value As Long)
      If ((Me._idArt = value) = False) Then
        ' After Article is loaded or assigned, changing the key here throws. Setting Article
        ' updates _idArt consistently.
        If Me._Article.HasLoadedOrAssignedValue Then
          Throw New ForeignKeyReferenceAlreadyHasValueException()
        End If
        Me.SendPropertyChanging()
        Me._idArt = value
        Me.SendPropertyChanged("idArt")
      End If
    End Set
  End Property

  <Column(Storage:="_colis", DbType:="VarChar(50)")> _
  Public Property colis() As String
    Get
      Return Me._colis
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._colis, value) = False) Then
        Me.SendPropertyChanging()
        Me._colis = value
        Me.SendPropertyChanged("colis")
      End If
    End Set
  End Property

  <Column(Storage:="_arretReassort", DbType:="Bit NOT NULL")> _
  Public Property arretReassort() As Boolean
    Get
      Return Me._arretReassort
    End Get
    Set(ByVal value As Boolean)
      If ((Me._arretReassort = value) = False) Then
        Me.SendPropertyChanging()
        Me._arretReassort = value
        Me.SendPropertyChanged("arretReassort")
      End If
    End Set
  End Property

  <Column(Storage:="_arretReassortTempo", DbType:="Bit NOT NULL")> _
  Public Property arretReassortTempo() As Boolean
    Get
      Return Me._arretReassortTempo
    End Get
    Set(ByVal value As Boolean)
      If ((Me._arretReassortTempo = value) = False) Then
        Me.SendPropertyChanging()
        Me._arretReassortTempo = value
        Me.SendPropertyChanged("arretReassortTempo")
      End If
    End Set
  End Property

  ''' <summary>
  ''' SmallDateTime stores minute precision and a narrower range than Date; this setter neither
  ''' rounds nor range-checks.
  ''' </summary>
  <Column(Storage:="_dateArretTempo", DbType:="SmallDateTime")> _
  Public Property dateArretTempo() As Nullable(Of Date)
    Get
      Return Me._dateArretTempo
    End Get
    Set(ByVal value As Nullable(Of Date))
      If (Me._dateArretTempo.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._dateArretTempo = value
        Me.SendPropertyChanged("dateArretTempo")
      End If
    End Set
  End Property

  <Column(Storage:="_dateRepriseTempo", DbType:="SmallDateTime")> _
  Public Property dateRepriseTempo() As Nullable(Of Date)
    Get
      Return Me._dateRepriseTempo
    End Get
    Set(ByVal value As Nullable(Of Date))
      If (Me._dateRepriseTempo.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._dateRepriseTempo = value
        Me.SendPropertyChanged("dateRepriseTempo")
      End If
    End Set
  End Property

  <Association(Name:="Article_PS_Article", Storage:="_Article", ThisKey:="idArt", OtherKey:="id", IsForeignKey:=True)> _
  Public Property Article() As Article
    Get
      Return Me._Article.Entity
    End Get
    Set(ByVal value As Article)
      Dim previousValue As Article = Me._Article.Entity
      ' Also runs when the value is equal but nothing was ever loaded or assigned, so assigning
      ' Nothing first marks the reference as assigned and sets _idArt to 0.
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._Article.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        If ((previousValue Is Nothing) = False) Then
          ' The one-to-one link is undone on both ends. This row's reference is cleared first,
          ' then the old Article's PS_Article is set to Nothing, rather than removing this row
          ' from a collection.
          Me._Article.Entity = Nothing
          previousValue.PS_Article = Nothing
        End If
        Me._Article.Entity = value
        If ((value Is Nothing) = False) Then
          ' The new Article's PS_Article is pointed back at this row before the key is copied. For
          ' example, an Article with id 1234 gives _idArt 1234, and Nothing gives 0L.
          value.PS_Article = Me
          Me._idArt = value.id
        Else
          Me._idArt = 0L
        End If
        ' Only Article is named in the event, although _idArt may also have changed.
        Me.SendPropertyChanged("Article")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub SendPropertyChanging()
    ' Reuses the shared empty-name argument; skipped when no handler is attached.
    If ((Me.PropertyChangingEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End If
  End Sub

  Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
    ' Builds a new argument naming the changed property for each raise.
    If ((Me.PropertyChangedEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End If
  End Sub
End Class
