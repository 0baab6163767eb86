Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.Categorie")> _
Public Class Categorie
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' Carries no property name, so this single shared instance serves every setter of every
  ''' Categorie.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Integer
  Private _nom As String
  Private _Cat_Gris As EntitySet(Of Cat_Gri)

  Public Sub New()
    MyBase.New()
    ' The set calls attach_Cat_Gris on each entity added and detach_Cat_Gris on each entity
    ' removed, which is how the Cat_Gri side learns of its category.
    Me._Cat_Gris = New EntitySet(Of Cat_Gri)(AddressOf Me.attach_Cat_Gris, AddressOf Me.detach_Cat_Gris)
  End Sub

  ''' <summary>
  ''' Not database generated: the caller supplies the key before insert.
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

  <Column(Storage:="_nom", DbType:="VarChar(50)")> _
  Public Property nom() As String
    Get
      Return Me._nom
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._nom, value) = False) Then
        Me.SendPropertyChanging()
        Me._nom = value
        Me.SendPropertyChanged("nom")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Keyed on this id matching Cat_Gri.idCat; the setter keeps the same set object and replaces its
  ''' contents through Assign, so every removed and added element passes through the detach and
  ''' attach handlers.
  ''' </summary>
  <Association(Name:="Categorie_Cat_Gri", Storage:="_Cat_Gris", ThisKey:="id", OtherKey:="idCat")> _
  Public Property Cat_Gris() As EntitySet(Of Cat_Gri)
    Get
      Return Me._Cat_Gris
    End Get
    Set(ByVal value As EntitySet(Of Cat_Gri))
      Me._Cat_Gris.Assign(value)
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
  ''' Raising changing first lets a tracker record this category before the child's reference is
  ''' pointed at it.
  ''' </summary>
  Private Sub attach_Cat_Gris(ByVal entity As Cat_Gri)
    Me.SendPropertyChanging()
    entity.Categorie = Me
  End Sub

  Private Sub detach_Cat_Gris(ByVal entity As Cat_Gri)
    Me.SendPropertyChanging()
    ' Clearing the child's reference on removal keeps it from still pointing at this category.
    entity.Categorie = Nothing
  End Sub
End Class
