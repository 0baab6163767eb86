Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' One size and colour of a model. PS_Article holds its restocking settings, if any.
''' </summary>
<Table(Name:="dbo.Article")> _
Public Class Article
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' Shared by every instance: the changing notice carries no property name, so one object serves
  ''' all setters and no allocation happens per change.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Long
  Private _idMod As Integer
  Private _idCoul As Nullable(Of Integer)
  Private _ean As String
  Private _dernierPA As Decimal
  Private _PS_Article As EntityRef(Of PS_Article)
  Private _couleur As EntityRef(Of couleur)
  Private _Model As EntityRef(Of Model)

  Public Sub New()
    MyBase.New()
    ' Reset to the default empty reference, which has no entity and no loaded or assigned value,
    ' so idMod and idCoul stay settable until an entity is loaded or assigned.
    Me._PS_Article = CType(Nothing, EntityRef(Of PS_Article))
    Me._couleur = CType(Nothing, EntityRef(Of couleur))
    Me._Model = CType(Nothing, EntityRef(Of Model))
  End Sub

  ''' <summary>
  ''' The article code, given by the back office rather than by the database.
  ''' </summary>
  <Column(Storage:="_id", DbType:="BigInt NOT NULL", IsPrimaryKey:=True)> _
  Public Property id() As Long
    Get
      Return Me._id
    End Get
    Set(ByVal value As Long)
      ' Comparing first keeps an unchanged assignment from raising either event, so the row is not
      ' reported as modified; SendPropertyChanging must come before the write so a change tracker
      ' can see the old value.
      If ((Me._id = value) = False) Then
        Me.SendPropertyChanging()
        Me._id = value
        Me.SendPropertyChanged("id")
      End If
    End Set
  End Property

  <Column(Storage:="_idMod", DbType:="Int NOT NULL")> _
  Public Property idMod() As Integer
    Get
      Return Me._idMod
    End Get
    Set(ByVal value As Integer)
      If ((Me._idMod = value) = False) Then
        ' Once a Model is loaded or assigned, the key must follow it; to move an article to
        ' another model, assign the Model property, which rewrites _idMod itself.
        If Me._Model.HasLoadedOrAssignedValue Then
          Throw New ForeignKeyReferenceAlreadyHasValueException()
        End If
        Me.SendPropertyChanging()
        Me._idMod = value
        Me.SendPropertyChanged("idMod")
      End If
    End Set
  End Property

  <Column(Storage:="_idCoul", DbType:="Int")> _
  Public Property idCoul() As Nullable(Of Integer)
    Get
      Return Me._idCoul
    End Get
    Set(ByVal value As Nullable(Of Integer))
      ' Nullable Equals treats two Nothing values as equal, so Nothing to Nothing is no change
      ' while Nothing to 3 is one.
      If (Me._idCoul.Equals(value) = False) Then
        If Me._couleur.HasLoadedOrAssignedValue Then
          Throw New ForeignKeyReferenceAlreadyHasValueException()
        End If
        Me.SendPropertyChanging()
        Me._idCoul = value
        Me.SendPropertyChanged("idCoul")
      End If
    End Set
  End Property

  <Column(Storage:="_ean", DbType:="VarChar(20)")> _
  Public Property ean() As String
    Get
      Return Me._ean
    End Get
    Set(ByVal value As String)
      ' The shared String.Equals accepts Nothing on either side and is case sensitive, so changing
      ' a code from abc to ABC counts as a change.
      If (String.Equals(Me._ean, value) = False) Then
        Me.SendPropertyChanging()
        Me._ean = value
        Me.SendPropertyChanged("ean")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Last purchase price.
  ''' </summary>
  <Column(Storage:="_dernierPA", DbType:="Decimal(19,4) NOT NULL")> _
  Public Property dernierPA() As Decimal
    Get
      Return Me._dernierPA
    End Get
    Set(ByVal value As Decimal)
      ' Decimal equality ignores scale, so assigning 12.50 over 12.5 raises no event.
      If ((Me._dernierPA = value) = False) Then
        Me.SendPropertyChanging()
        Me._dernierPA = value
        Me.SendPropertyChanged("dernierPA")
      End If
    End Set
  End Property

  ''' <summary>
  ''' With IsForeignKey False and ThisKey id, the link rides on the other table's idArt, so this
  ''' setter changes no column of Article; IsUnique allows at most one PS_Article per article.
  ''' </summary>
  <Association(Name:="Article_PS_Article", Storage:="_PS_Article", ThisKey:="id", OtherKey:="idArt", IsUnique:=True, IsForeignKey:=False)> _
  Public Property PS_Article() As PS_Article
    Get
      Return Me._PS_Article.Entity
    End Get
    Set(ByVal value As PS_Article)
      Dim previousValue As PS_Article = Me._PS_Article.Entity
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._PS_Article.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        ' The reference on this side is emptied before the old entity's back reference is cleared,
        ' so a call back into this setter finds it already at Nothing and stops at the comparison.
        If ((previousValue Is Nothing) = False) Then
          Me._PS_Article.Entity = Nothing
          previousValue.Article = Nothing
        End If
        Me._PS_Article.Entity = value
        If ((value Is Nothing) = False) Then
          value.Article = Me
        End If
        Me.SendPropertyChanged("PS_Article")
      End If
    End Set
  End Property

  <Association(Name:="couleur_Article", Storage:="_couleur", ThisKey:="idCoul", OtherKey:="id", IsForeignKey:=True)> _
  Public Property couleur() As couleur
    Get
      Return Me._couleur.Entity
    End Get
    Set(ByVal value As couleur)
      Dim previousValue As couleur = Me._couleur.Entity
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._couleur.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        If ((previousValue Is Nothing) = False) Then
          Me._couleur.Entity = Nothing
          ' Removing from the old colour's collection and adding to the new one keep both sides of
          ' the association in step with this reference.
          previousValue.Article.Remove(Me)
        End If
        Me._couleur.Entity = value
        If ((value Is Nothing) = False) Then
          value.Article.Add(Me)
          ' The key is copied from the entity: a colour with id 4 sets idCoul to 4, and clearing
          ' the colour sets it to Nothing, which the nullable column allows.
          Me._idCoul = value.id
        Else
          Me._idCoul = Nothing
        End If
        Me.SendPropertyChanged("couleur")
      End If
    End Set
  End Property

  <Association(Name:="Model_Article", Storage:="_Model", ThisKey:="idMod", OtherKey:="id", IsForeignKey:=True)> _
  Public Property Model() As Model
    Get
      Return Me._Model.Entity
    End Get
    Set(ByVal value As Model)
      Dim previousValue As Model = Me._Model.Entity
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._Model.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        If ((previousValue Is Nothing) = False) Then
          Me._Model.Entity = Nothing
          previousValue.Article.Remove(Me)
        End If
        Me._Model.Entity = value
        If ((value Is Nothing) = False) Then
          value.Article.Add(Me)
          Me._idMod = value.id
        Else
          ' idMod is a NOT NULL Integer, so clearing the model leaves 0 rather than Nothing;
          ' assigning a Model with id 7 sets it to 7.
          Me._idMod = 0
        End If
        Me.SendPropertyChanged("Model")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' PropertyChangingEvent is the event's hidden backing field, Nothing until a handler subscribes;
  ''' the shared empty argument is raised here before every tracked write.
  ''' </summary>
  Protected Overridable Sub SendPropertyChanging()
    If ((Me.PropertyChangingEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End If
  End Sub

  ''' <summary>
  ''' Unlike the changing notice, each call builds new arguments holding the name of the property
  ''' just written.
  ''' </summary>
  Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
    If ((Me.PropertyChangedEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End If
  End Sub
End Class
