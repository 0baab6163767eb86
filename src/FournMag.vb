Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' Suppliers and stores share this table. Commande follows Commande.idMag, Commande1 follows
''' Commande.idFourn.
''' </summary>
<Table(Name:="dbo.FournMag")> _
Public Class FournMag
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Integer
  Private _type As Integer
  Private _raison_sociale As String
  Private _initiales As String
  Private _remise As Nullable(Of Decimal)
  Private _email As String
  ''' <summary>
  ''' Both sets are built on every row whatever its type, each with its own pair of handlers;
  ''' swapping the handlers would set the wrong reference on Commande.
  ''' </summary>
  Private _Commande As EntitySet(Of Commande)
  Private _Commande1 As EntitySet(Of Commande)

  Public Sub New()
    MyBase.New()
    Me._Commande = New EntitySet(Of Commande)(AddressOf Me.attach_Commande, AddressOf Me.detach_Commande)
    Me._Commande1 = New EntitySet(Of Commande)(AddressOf Me.attach_Commande1, AddressOf Me.detach_Commande1)
  End Sub

  ''' <summary>
  ''' Generated by the database on insert and copied back by AutoSync.
  ''' </summary>
  <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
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
  ''' 1 for a supplier, 2 for a store.
  ''' </summary>
  <Column(Storage:="_type", DbType:="Int NOT NULL")> _
  Public Property type() As Integer
    Get
      Return Me._type
    End Get
    Set(ByVal value As Integer)
      ' No check limits type to the two documented values; any Integer is accepted.
      If ((Me._type = value) = False) Then
        Me.SendPropertyChanging()
        Me._type = value
        Me.SendPropertyChanged("type")
      End If
    End Set
  End Property

  <Column(Storage:="_raison_sociale", DbType:="VarChar(100)")> _
  Public Property raison_sociale() As String
    Get
      Return Me._raison_sociale
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._raison_sociale, value) = False) Then
        Me.SendPropertyChanging()
        Me._raison_sociale = value
        Me.SendPropertyChanged("raison_sociale")
      End If
    End Set
  End Property

  <Column(Storage:="_initiales", DbType:="VarChar(10)")> _
  Public Property initiales() As String
    Get
      Return Me._initiales
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._initiales, value) = False) Then
        Me.SendPropertyChanging()
        Me._initiales = value
        Me.SendPropertyChanged("initiales")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Decimal(5,2) holds at most 999.99, so 12.345 is stored with two decimals only; Nothing leaves
  ''' the column empty.
  ''' </summary>
  <Column(Storage:="_remise", DbType:="Decimal(5,2)")> _
  Public Property remise() As Nullable(Of Decimal)
    Get
      Return Me._remise
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      ' Nullable Equals: Nothing to Nothing is no change, while Nothing to 0 is one.
      If (Me._remise.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._remise = value
        Me.SendPropertyChanged("remise")
      End If
    End Set
  End Property

  <Column(Storage:="_email", DbType:="VarChar(256)")> _
  Public Property email() As String
    Get
      Return Me._email
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._email, value) = False) Then
        Me.SendPropertyChanging()
        Me._email = value
        Me.SendPropertyChanged("email")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The setter replaces the contents through Assign, so each removed order runs detach_Commande
  ''' and each added one runs attach_Commande.
  ''' </summary>
  <Association(Name:="FournMag_Commande", Storage:="_Commande", ThisKey:="id", OtherKey:="idMag")> _
  Public Property Commande() As EntitySet(Of Commande)
    Get
      Return Me._Commande
    End Get
    Set(ByVal value As EntitySet(Of Commande))
      Me._Commande.Assign(value)
    End Set
  End Property

  ''' <summary>
  ''' Same key on this side but a different column on Commande, which is all that separates it from
  ''' the Commande association.
  ''' </summary>
  <Association(Name:="FournMag_Commande1", Storage:="_Commande1", ThisKey:="id", OtherKey:="idFourn")> _
  Public Property Commande1() As EntitySet(Of Commande)
    Get
      Return Me._Commande1
    End Get
    Set(ByVal value As EntitySet(Of Commande))
      Me._Commande1.Assign(value)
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
  ''' Points the added order's FournMag reference, the idMag side, at this row; changing is raised
  ''' first so a tracker snapshots this row.
  ''' </summary>
  Private Sub attach_Commande(ByVal entity As Commande)
    Me.SendPropertyChanging()
    entity.FournMag = Me
  End Sub

  Private Sub detach_Commande(ByVal entity As Commande)
    Me.SendPropertyChanging()
    ' Clears only FournMag; the order's FournMag1 reference is untouched.
    entity.FournMag = Nothing
  End Sub

  Private Sub attach_Commande1(ByVal entity As Commande)
    Me.SendPropertyChanging()
    ' Uses FournMag1, the reference on the idFourn side, so an order added to Commande1 gets this
    ' row through that link and not through FournMag.
    entity.FournMag1 = Me
  End Sub

  Private Sub detach_Commande1(ByVal entity As Commande)
    Me.SendPropertyChanging()
    ' Clears only FournMag1, leaving the idMag-side link in place.
    entity.FournMag1 = Nothing
  End Sub
End Class
