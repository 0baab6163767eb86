Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' One article line of an order.
''' </summary>
<Table(Name:="dbo.LigneCom")> _
Public Class LigneCom
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Long
  Private _idCom As Integer
  Private _idArt As Long
  Private _quantiteCom As Decimal
  Private _quantiteRest As Decimal
  Private _prixAchat As Decimal
  Private _prixVente As Decimal
  Private _prixAchatExpediteur As Nullable(Of Decimal)
  ''' <summary>
  ''' Reference to the owning order; idCom is the key it drives.
  ''' </summary>
  Private _Commande As EntityRef(Of Commande)

  Public Sub New()
    MyBase.New()
    ' Default reference with no entity and nothing assigned, so idCom can be set directly until a
    ' Commande is loaded or assigned.
    Me._Commande = CType(Nothing, EntityRef(Of Commande))
  End Sub

  ''' <summary>
  ''' BigInt IDENTITY: generated on insert and copied back by AutoSync, so a new line's id is not
  ''' known before the insert.
  ''' </summary>
  <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
  Public Property id() As Long
    Get
      Return Me._id
    End Get
    Set(ByVal value As Long)
      If ((Me._id = value) = False) Then
        Me.SendPropertyChanging()
        Me._id = value
        Me.SendPropertyChanged("id")
      End If
    End Set
  End Property

  <Column(Storage:="_idCom", DbType:="Int NOT NULL")> _
  Public Property idCom() As Integer
    Get
      Return Me._idCom
    End Get
    Set(ByVal value As Integer)
      If ((Me._idCom = value) = False) Then
        ' Once the Commande reference is loaded or assigned, the key can change only by assigning
        ' Commande, which keeps idCom and the reference from disagreeing.
        If Me._Commande.HasLoadedOrAssignedValue Then
          Throw New ForeignKeyReferenceAlreadyHasValueException()
        End If
        Me.SendPropertyChanging()
        Me._idCom = value
        Me.SendPropertyChanged("idCom")
      End If
    End Set
  End Property

  <Column(Storage:="_idArt", DbType:="BigInt NOT NULL")> _
  Public Property idArt() As Long
    Get
      Return Me._idArt
    End Get
    Set(ByVal value As Long)
      ' idArt has no association here, so it can be set freely; nothing checks that the article
      ' exists.
      If ((Me._idArt = value) = False) Then
        Me.SendPropertyChanging()
        Me._idArt = value
        Me.SendPropertyChanged("idArt")
      End If
    End Set
  End Property

  <Column(Storage:="_quantiteCom", DbType:="Decimal(9,2) NOT NULL")> _
  Public Property quantiteCom() As Decimal
    Get
      Return Me._quantiteCom
    End Get
    Set(ByVal value As Decimal)
      ' Decimal(9,2) holds up to 9,999,999.99, and decimals beyond two, as in 1.005, are lost when
      ' stored.
      If ((Me._quantiteCom = value) = False) Then
        Me.SendPropertyChanging()
        Me._quantiteCom = value
        Me.SendPropertyChanged("quantiteCom")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Quantity still to be delivered.
  ''' </summary>
  <Column(Storage:="_quantiteRest", DbType:="Decimal(9,2) NOT NULL")> _
  Public Property quantiteRest() As Decimal
    Get
      Return Me._quantiteRest
    End Get
    Set(ByVal value As Decimal)
      ' Nothing in this class ties quantiteRest to quantiteCom; the setter accepts any value,
      ' including one above the ordered quantity or below zero.
      If ((Me._quantiteRest = value) = False) Then
        Me.SendPropertyChanging()
        Me._quantiteRest = value
        Me.SendPropertyChanged("quantiteRest")
      End If
    End Set
  End Property

  <Column(Storage:="_prixAchat", DbType:="Decimal(19,4) NOT NULL")> _
  Public Property prixAchat() As Decimal
    Get
      Return Me._prixAchat
    End Get
    Set(ByVal value As Decimal)
      ' The purchase price keeps four decimals but prixVente only two, so a sale price of 9.999 is
      ' not stored as given.
      If ((Me._prixAchat = value) = False) Then
        Me.SendPropertyChanging()
        Me._prixAchat = value
        Me.SendPropertyChanged("prixAchat")
      End If
    End Set
  End Property

  <Column(Storage:="_prixVente", DbType:="Decimal(19,2) NOT NULL")> _
  Public Property prixVente() As Decimal
    Get
      Return Me._prixVente
    End Get
    Set(ByVal value As Decimal)
      If ((Me._prixVente = value) = False) Then
        Me.SendPropertyChanging()
        Me._prixVente = value
        Me.SendPropertyChanged("prixVente")
      End If
    End Set
  End Property

  <Column(Storage:="_prixAchatExpediteur", DbType:="Decimal(19,4)")> _
  Public Property prixAchatExpediteur() As Nullable(Of Decimal)
    Get
      Return Me._prixAchatExpediteur
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      ' Nullable: Nothing and 0 differ, so replacing Nothing with 0 raises the events.
      If (Me._prixAchatExpediteur.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._prixAchatExpediteur = value
        Me.SendPropertyChanged("prixAchatExpediteur")
      End If
    End Set
  End Property

  <Association(Name:="Commande_LigneCom", Storage:="_Commande", ThisKey:="idCom", OtherKey:="id", IsForeignKey:=True)> _
  Public Property Commande() As Commande
    Get
      Return Me._Commande.Entity
    End Get
    Set(ByVal value As Commande)
      ' Reading Entity may load the current order if it was deferred, so the comparison sees the
      ' real previous value.
      Dim previousValue As Commande = Me._Commande.Entity
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._Commande.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        If ((previousValue Is Nothing) = False) Then
          ' This side is cleared before LigneComs.Remove, so if the removal calls back into this
          ' setter with Nothing, the comparison finds nothing to change and stops.
          Me._Commande.Entity = Nothing
          previousValue.LigneComs.Remove(Me)
        End If
        Me._Commande.Entity = value
        If ((value Is Nothing) = False) Then
          ' Assigning an order with id 42 adds this line to its LigneComs and sets idCom to 42;
          ' assigning Nothing sets idCom to 0 because the column is NOT NULL.
          value.LigneComs.Add(Me)
          Me._idCom = value.id
        Else
          Me._idCom = 0
        End If
        Me.SendPropertyChanged("Commande")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' Raised with the shared empty argument before each write.
  ''' </summary>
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
End Class
