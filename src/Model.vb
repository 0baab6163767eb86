Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' A product model, sold as one Article per size and colour.
''' </summary>
<Table(Name:="dbo.Model")> _
Public Class Model
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' Shared across all Model objects and reused for every PropertyChanging raise.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Integer
  Private _nom As String
  Private _idFourn As Integer
  Private _idCat As Integer
  Private _idSCat As Integer
  Private _image As String
  Private _Article As EntitySet(Of Article)
  Private _PS_Model As EntityRef(Of PS_Model)

  Public Sub New()
    MyBase.New()
    ' The handlers set each Article's Model to this object when it joins the set and clear it when
    ' it leaves.
    Me._Article = New EntitySet(Of Article)(AddressOf Me.attach_Article, AddressOf Me.detach_Article)
    Me._PS_Model = CType(Nothing, EntityRef(Of PS_Model))
  End Sub

  ''' <summary>
  ''' Not generated by the database: the caller must set id before insert, and new objects start at
  ''' 0.
  ''' </summary>
  <Column(Storage:="_id", DbType:="Int NOT NULL", IsPrimaryKey:=True)> _
  Public Property id() As Integer
    Get
      Return Me._id
    End Get
    Set(ByVal value As Integer)
      If ((Me._id = value) = False) Then
        Me.SendPropertyChanging()
        Me._id = value
        Me.SendPropertyChanged("id")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The column holds at most 100 characters.
  ''' </summary>
  <Column(Storage:="_nom", DbType:="VarChar(100)")> _
  Public Property nom() As String
    Get
      Return Me._nom
    End Get
    Set(ByVal value As String)
      ' String.Equals treats Nothing and an empty string as different, so replacing Nothing with
      ' "" is a change and raises both events.
      If (String.Equals(Me._nom, value) = False) Then
        Me.SendPropertyChanging()
        Me._nom = value
        Me.SendPropertyChanged("nom")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The supplier, a FournMag.id of type 1.
  ''' </summary>
  <Column(Storage:="_idFourn", DbType:="Int NOT NULL")> _
  Public Property idFourn() As Integer
    Get
      Return Me._idFourn
    End Get
    Set(ByVal value As Integer)
      ' Equal values raise nothing, so the tracker sees no change.
      If ((Me._idFourn = value) = False) Then
        Me.SendPropertyChanging()
        Me._idFourn = value
        Me.SendPropertyChanged("idFourn")
      End If
    End Set
  End Property

  <Column(Storage:="_idCat", DbType:="Int NOT NULL")> _
  Public Property idCat() As Integer
    Get
      Return Me._idCat
    End Get
    Set(ByVal value As Integer)
      If ((Me._idCat = value) = False) Then
        Me.SendPropertyChanging()
        Me._idCat = value
        Me.SendPropertyChanged("idCat")
      End If
    End Set
  End Property

  <Column(Storage:="_idSCat", DbType:="Int NOT NULL")> _
  Public Property idSCat() As Integer
    Get
      Return Me._idSCat
    End Get
    Set(ByVal value As Integer)
      If ((Me._idSCat = value) = False) Then
        Me.SendPropertyChanging()
        Me._idSCat = value
        Me.SendPropertyChanged("idSCat")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Image file name inside the image directory, or Nothing.
  ''' </summary>
  <Column(Storage:="_image", DbType:="VarChar(255)")> _
  Public Property image() As String
    Get
      Return Me._image
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._image, value) = False) Then
        Me.SendPropertyChanging()
        Me._image = value
        Me.SendPropertyChanged("image")
      End If
    End Set
  End Property

  ''' <summary>
  ''' One model has many articles, matched by Article.idMod against id.
  ''' </summary>
  <Association(Name:="Model_Article", Storage:="_Article", ThisKey:="id", OtherKey:="idMod")> _
  Public Property Article() As EntitySet(Of Article)
    Get
      Return Me._Article
    End Get
    Set(ByVal value As EntitySet(Of Article))
      ' Assign refills the existing set, so the attach and detach handlers run for each article
      ' added or removed.
      Me._Article.Assign(value)
    End Set
  End Property

  ''' <summary>
  ''' With IsForeignKey False the key idMod lives on PS_Model, so this setter writes no key field
  ''' here; IsUnique maps the link as one-to-one.
  ''' </summary>
  <Association(Name:="Model_PS_Model", Storage:="_PS_Model", ThisKey:="id", OtherKey:="idMod", IsUnique:=True, IsForeignKey:=False)> _
  Public Property PS_Model() As PS_Model
    Get
      Return Me._PS_Model.Entity
    End Get
    Set(ByVal value As PS_Model)
      Dim previousValue As PS_Model = Me._PS_Model.Entity
      ' An equal value still passes while the reference was never loaded or assigned, which marks
      ' it assigned.
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._PS_Model.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        If ((previousValue Is Nothing) = False) Then
          ' The own reference is cleared before previousValue.Model = Nothing and set before
          ' value.Model = Me, so a write back into this property from PS_Model's side finds the
          ' value unchanged and stops.
          Me._PS_Model.Entity = Nothing
          previousValue.Model = Nothing
        End If
        Me._PS_Model.Entity = value
        If ((value Is Nothing) = False) Then
          value.Model = Me
        End If
        Me.SendPropertyChanged("PS_Model")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub SendPropertyChanging()
    If ((Me.PropertyChangingEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End If
  End Sub

  Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
    If ((Me.PropertyChangedEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End If
  End Sub

  ''' <summary>
  ''' Runs when an Article joins the set; the changing notice comes first so the tracker records
  ''' this object before the article's reference moves.
  ''' </summary>
  Private Sub attach_Article(ByVal entity As Article)
    Me.SendPropertyChanging()
    entity.Model = Me
  End Sub

  Private Sub detach_Article(ByVal entity As Article)
    Me.SendPropertyChanging()
    entity.Model = Nothing
  End Sub
End Class
