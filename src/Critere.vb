Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.Critere")> _
Public Class Critere
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Integer
  Private _nom As String

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' The key is a plain Int, not IDENTITY, so a new Critere needs its id set before insert; a
  ''' duplicate surfaces only when the database rejects it.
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
      ' Case-sensitive comparison that accepts Nothing; an unchanged name raises no events and
      ' leaves the row unmodified.
      If (String.Equals(Me._nom, value) = False) Then
        Me.SendPropertyChanging()
        Me._nom = value
        Me.SendPropertyChanged("nom")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' Raises the one shared empty-name argument, which is enough for a change tracker to snapshot
  ''' the row before the write that follows.
  ''' </summary>
  Protected Overridable Sub SendPropertyChanging()
    If ((Me.PropertyChangingEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End If
  End Sub

  ''' <summary>
  ''' Carries the written property's name, unlike the changing notice.
  ''' </summary>
  Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
    If ((Me.PropertyChangedEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End If
  End Sub
End Class
