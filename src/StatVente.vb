Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' Sales of one article in one store on one day.
''' </summary>
<Table(Name:="dbo.StatVente")> _
Public Class StatVente
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' Shared and reused for each PropertyChanging raise.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _idMag As Integer
  Private _idArt As Long
  Private _date As Date
  Private _quantite As Decimal
  Private _montant As Decimal

  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' idMag, idArt and date form the composite key; a second row with the same three values is a
  ''' duplicate, and LINQ to SQL will not submit a change to any of them on a tracked row.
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
      ' Long for the BigInt column.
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

  ''' <summary>
  ''' The property is bracketed because Date is a Visual Basic keyword.
  ''' </summary>
  <Column(Name:="date", Storage:="_date", DbType:="DateTime NOT NULL", IsPrimaryKey:=True)> _
  Public Property [date]() As Date
    Get
      Return Me._date
    End Get
    Set(ByVal value As Date)
      ' DateTime keeps the time of day, so two dates on the same day that differ in time make
      ' different keys.
      If ((Me._date = value) = False) Then
        Me.SendPropertyChanging()
        Me._date = value
        ' Named date without brackets, matching the column name.
        Me.SendPropertyChanged("date")
      End If
    End Set
  End Property

  <Column(Storage:="_quantite", DbType:="Decimal(9,2) NOT NULL")> _
  Public Property quantite() As Decimal
    Get
      Return Me._quantite
    End Get
    Set(ByVal value As Decimal)
      ' Decimal(9,2) keeps two decimals, up to 9999999.99.
      If ((Me._quantite = value) = False) Then
        Me.SendPropertyChanging()
        Me._quantite = value
        Me.SendPropertyChanged("quantite")
      End If
    End Set
  End Property

  ''' <summary>
  ''' Sales amount of the day.
  ''' </summary>
  <Column(Storage:="_montant", DbType:="Decimal(19,2) NOT NULL")> _
  Public Property montant() As Decimal
    Get
      Return Me._montant
    End Get
    Set(ByVal value As Decimal)
      ' Decimal(19,2) allows 17 digits before the point, far wider than quantite.
      If ((Me._montant = value) = False) Then
        ' Raised before the write so the change tracker can keep the original amount.
        Me.SendPropertyChanging()
        Me._montant = value
        Me.SendPropertyChanged("montant")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub SendPropertyChanging()
    ' Raises nothing while no handler is attached.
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
