Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' Links a model to a Critere.
''' </summary>
<Table(Name:="dbo.Mod_Crit")> _
Public Class Mod_Crit
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' Reused for every PropertyChanging raise, as the notices name no property.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _idMod As Integer
  Private _idCrit As Integer

  ''' <summary>
  ''' No associations are mapped, so related rows are reached only by querying on idMod or idCrit.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' idMod and idCrit together form the key, so each pair can appear once; LINQ to SQL refuses a
  ''' change to either on a tracked row at SubmitChanges, so relinking means deleting the row and
  ''' inserting a new one.
  ''' </summary>
  <Column(Storage:="_idMod", DbType:="Int NOT NULL", IsPrimaryKey:=True)> _
  Public Property idMod() As Integer
    Get
      Return Me._idMod
    End Get
    Set(ByVal value As Integer)
      If ((Me._idMod = value) = False) Then
        ' Raised before the write so the tracker can save the old key value; an equal value raises
        ' nothing.
        Me.SendPropertyChanging()
        Me._idMod = value
        Me.SendPropertyChanged("idMod")
      End If
    End Set
  End Property

  <Column(Storage:="_idCrit", DbType:="Int NOT NULL", IsPrimaryKey:=True)> _
  Public Property idCrit() As Integer
    Get
      Return Me._idCrit
    End Get
    Set(ByVal value As Integer)
      If ((Me._idCrit = value) = False) Then
        Me.SendPropertyChanging()
        Me._idCrit = value
        Me.SendPropertyChanged("idCrit")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub SendPropertyChanging()
    ' The check skips the raise while no handler is attached to the event.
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
