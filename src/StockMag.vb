Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' Stock and prices of one article in one store.
''' </summary>
<Table(Name:="dbo.StockMag")> _
Public Class StockMag
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' Reused for every PropertyChanging raise.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _idMag As Integer
  Private _idArt As Long
  Private _quantite As Decimal
  Private _prixVente As Decimal
  Private _prixAchatMoy As Decimal
  Private _pvSolde As Nullable(Of Decimal)

  Public Sub New()
    ' No associations are mapped; the store and article rows are reached by querying on idMag and
    ' idArt.
    MyBase.New()
  End Sub

  ''' <summary>
  ''' idMag and idArt form the key with no date, so there is one row per pair and its values change
  ''' in place; the key itself cannot be changed on a tracked row.
  ''' </summary>
  <Column(Storage:="_idMag", DbType:="Int NOT NULL", IsPrimaryKey:=True)> _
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

  <Column(Storage:="_idArt", DbType:="BigInt NOT NULL", IsPrimaryKey:=True)> _
  Public Property idArt() As Long
    Get
      Return Me._idArt
    End Get
    Set(ByVal value As Long)
      If ((Me._idArt = value) = False) Then
        Me.SendPropertyChanging()
        Me._idArt = value
        Me.SendPropertyChanged("idArt")
      End If
    End Set
  End Property

  <Column(Storage:="_quantite", DbType:="Decimal(9,2) NOT NULL")> _
  Public Property quantite() As Decimal
    Get
      Return Me._quantite
    End Get
    Set(ByVal value As Decimal)
      ' Decimal(9,2), like the stock statistics: at most 9999999.99.
      If ((Me._quantite = value) = False) Then
        Me.SendPropertyChanging()
        Me._quantite = value
        Me.SendPropertyChanged("quantite")
      End If
    End Set
  End Property

  <Column(Storage:="_prixVente", DbType:="Decimal(19,2) NOT NULL")> _
  Public Property prixVente() As Decimal
    Get
      Return Me._prixVente
    End Get
    Set(ByVal value As Decimal)
      ' prixVente keeps two decimals.
      If ((Me._prixVente = value) = False) Then
        Me.SendPropertyChanging()
        Me._prixVente = value
        Me.SendPropertyChanged("prixVente")
      End If
    End Set
  End Property

  <Column(Storage:="_prixAchatMoy", DbType:="Decimal(19,4) NOT NULL")> _
  Public Property prixAchatMoy() As Decimal
    Get
      ' Four decimals, so an average such as 10.3333 is stored as is, where a two-decimal column
      ' would keep 10.33.
      Return Me._prixAchatMoy
    End Get
    Set(ByVal value As Decimal)
      If ((Me._prixAchatMoy = value) = False) Then
        ' Raised before the write so the change tracker keeps the old average.
        Me.SendPropertyChanging()
        Me._prixAchatMoy = value
        Me.SendPropertyChanged("prixAchatMoy")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Sale price during the sales, set by ModifPVS.
  ''' </summary>
  <Column(Storage:="_pvSolde", DbType:="Decimal(19,2)")> _
  Public Property pvSolde() As Nullable(Of Decimal)
    Get
      Return Me._pvSolde
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      ' Nothing means no sale price; Nullable Equals separates Nothing from 0, so going between
      ' them raises both events.
      If (Me._pvSolde.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._pvSolde = value
        Me.SendPropertyChanged("pvSolde")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub SendPropertyChanging()
    ' Nothing is raised while no handler is attached.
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
