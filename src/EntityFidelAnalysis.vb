Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

' The tables that the loyalty analysis reads, mapped again with only the columns it needs for
' dcFidelAnalysisDataContext.
Namespace EntityFidelAnalysis

  ''' <summary>
  ''' Only id, idMag and date are read or written through this type.
  ''' </summary>
  <Table(Name:="dbo.Caisse")> _
  Public Class Caisse
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    ''' <summary>
    ''' Each class keeps its own shared empty argument; they carry no data, so which one is raised
    ''' does not matter.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _id As Integer
    Private _idMag As Integer
    Private _date As Date

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' IDENTITY with IsDbGenerated: the database assigns id on insert and AutoSync OnInsert copies
    ''' it back into the object, so callers need not set it when adding.
    ''' </summary>
    <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
      Get
        Return Me._id
      End Get
      Set(ByVal value As Integer)
        ' On insert a value set here is not sent for a generated column; AutoSync overwrites it
        ' with the one the database produced.
        If ((Me._id = value) = False) Then
          Me.SendPropertyChanging()
          Me._id = value
          Me.SendPropertyChanged("id")
        End If
      End Set
    End Property

    ''' <summary>
    ''' No association is mapped, so the store behind idMag has to be joined by hand in queries.
    ''' </summary>
    <Column(Storage:="_idMag", DbType:="Int NOT NULL")> _
    Public Property idMag() As Integer
      Get
        Return Me._idMag
      End Get
      Set(ByVal value As Integer)
        ' An unchanged value raises nothing, so reassigning the same store leaves the row
        ' unmodified.
        If ((Me._idMag = value) = False) Then
          Me.SendPropertyChanging()
          Me._idMag = value
          Me.SendPropertyChanged("idMag")
        End If
      End Set
    End Property

    ''' <summary>
    ''' The property is bracketed because Date is a Visual Basic keyword.
    ''' </summary>
    <Column(Name:="date", Storage:="_date", DbType:="DateTime NOT NULL")> _
    Public Property [date]() As Date
      Get
        Return Me._date
      End Get
      Set(ByVal value As Date)
        ' Date equality compares to the tick, so two values on the same day but at a different
        ' time count as a change.
        If ((Me._date = value) = False) Then
          Me.SendPropertyChanging()
          Me._date = value
          Me.SendPropertyChanged("date")
        End If
      End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' PropertyChangingEvent is the hidden field behind the event; it is Nothing when no handler,
    ''' such as a tracking context, is attached.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
      If ((Me.PropertyChangingEvent Is Nothing) = False) Then
        RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
      End If
    End Sub

    ''' <summary>
    ''' Raised after the field is written, so handlers read the new value.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
      If ((Me.PropertyChangedEvent Is Nothing) = False) Then
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Ticket is mapped without a link to Caisse; relating a ticket to its register goes through
  ''' idCaisse matching Caisse.id in the query.
  ''' </summary>
  <Table(Name:="dbo.Ticket")> _
  Public Class Ticket
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _id As Integer
    Private _idCaisse As Integer
    Private _idFidel As Integer

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Database generated and copied back on insert, like Caisse.id.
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
    ''' Plain Int column; nothing here checks that a Caisse with this id exists.
    ''' </summary>
    <Column(Storage:="_idCaisse", DbType:="Int NOT NULL")> _
    Public Property idCaisse() As Integer
      Get
        Return Me._idCaisse
      End Get
      Set(ByVal value As Integer)
        ' Same compare-then-notify order as every setter here: changing, write, changed.
        If ((Me._idCaisse = value) = False) Then
          Me.SendPropertyChanging()
          Me._idCaisse = value
          Me.SendPropertyChanged("idCaisse")
        End If
      End Set
    End Property

    ''' <summary>
    ''' The loyalty card (CarteFidel.id), 0 for a sale without card.
    ''' </summary>
    <Column(Storage:="_idFidel", DbType:="Int NOT NULL")> _
    Public Property idFidel() As Integer
      Get
        Return Me._idFidel
      End Get
      Set(ByVal value As Integer)
        ' The column is a NOT NULL Int, so the no-card case has to be the value 0 rather than
        ' Nothing, and joins to CarteFidel.id need to allow for it.
        If ((Me._idFidel = value) = False) Then
          Me.SendPropertyChanging()
          Me._idFidel = value
          Me.SendPropertyChanged("idFidel")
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
  End Class

  ''' <summary>
  ''' Same table and class name as the root FournMag; inside this namespace FournMag names this
  ''' class, and code outside must qualify it with EntityFidelAnalysis. It has no order sets, so
  ''' loading one triggers no further loads.
  ''' </summary>
  <Table(Name:="dbo.FournMag")> _
  Public Class FournMag
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _id As Integer
    Private _raison_sociale As String

    Public Sub New()
      MyBase.New()
    End Sub

    <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
    Public Property id() As Integer
      Get
        Return Me._id
      End Get
      Set(ByVal value As Integer)
        ' Generated key like the other classes here; both FournMag mappings read the same table
        ' and therefore the same ids.
        If ((Me._id = value) = False) Then
          Me.SendPropertyChanging()
          Me._id = value
          Me.SendPropertyChanged("id")
        End If
      End Set
    End Property

    ''' <summary>
    ''' VarChar(100) that allows NULL, so Nothing is a valid name.
    ''' </summary>
    <Column(Storage:="_raison_sociale", DbType:="VarChar(100)")> _
    Public Property raison_sociale() As String
      Get
        Return Me._raison_sociale
      End Get
      Set(ByVal value As String)
        ' Case-sensitive comparison that treats Nothing on both sides as equal.
        If (String.Equals(Me._raison_sociale, value) = False) Then
          Me.SendPropertyChanging()
          Me._raison_sociale = value
          Me.SendPropertyChanged("raison_sociale")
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
  End Class

  ''' <summary>
  ''' A loyalty card.
  ''' </summary>
  <Table(Name:="dbo.CarteFidel")> _
  Public Class CarteFidel
    Implements INotifyPropertyChanging, INotifyPropertyChanged

    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _id As Integer
    Private _idMag As Integer
    Private _dateCreation As Date
    Private _email As String
    Private _mobile As String
    Private _cp As String
    Private _isMailOptOut As Boolean
    Private _isOptOut As Boolean
    ''' <summary>
    ''' Nullable, unlike the other Int fields of the card.
    ''' </summary>
    Private _moisNaiss As Nullable(Of Integer)

    Public Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Database generated; a new card gets its id only once the insert runs, and AutoSync copies it
    ''' back.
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
    ''' The store that created the card.
    ''' </summary>
    <Column(Storage:="_idMag", DbType:="Int NOT NULL")> _
    Public Property idMag() As Integer
      Get
        Return Me._idMag
      End Get
      Set(ByVal value As Integer)
        ' Plain Int with no mapped association; linking the card to its store needs a join on
        ' idMag.
        If ((Me._idMag = value) = False) Then
          Me.SendPropertyChanging()
          Me._idMag = value
          Me.SendPropertyChanged("idMag")
        End If
      End Set
    End Property

    <Column(Storage:="_dateCreation", DbType:="DateTime NOT NULL")> _
    Public Property dateCreation() As Date
      Get
        Return Me._dateCreation
      End Get
      Set(ByVal value As Date)
        ' Compared to the tick, like Caisse.date.
        If ((Me._dateCreation = value) = False) Then
          Me.SendPropertyChanging()
          Me._dateCreation = value
          Me.SendPropertyChanged("dateCreation")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Empty when the customer gave none, as are mobile and cp.
    ''' </summary>
    <Column(Storage:="_email", DbType:="VarChar(100) NOT NULL", CanBeNull:=False)> _
    Public Property email() As String
      Get
        Return Me._email
      End Get
      Set(ByVal value As String)
        ' CanBeNull False mirrors the NOT NULL column, so Nothing here fails when the row is
        ' written; absence is stored as an empty value, not Nothing.
        If (String.Equals(Me._email, value) = False) Then
          Me.SendPropertyChanging()
          Me._email = value
          Me.SendPropertyChanged("email")
        End If
      End Set
    End Property

    <Column(Storage:="_mobile", DbType:="VarChar(20) NOT NULL", CanBeNull:=False)> _
    Public Property mobile() As String
      Get
        Return Me._mobile
      End Get
      Set(ByVal value As String)
        ' Same NOT NULL rule as email; VarChar(20) caps the stored length.
        If (String.Equals(Me._mobile, value) = False) Then
          Me.SendPropertyChanging()
          Me._mobile = value
          Me.SendPropertyChanged("mobile")
        End If
      End Set
    End Property

    <Column(Storage:="_cp", DbType:="VarChar(10) NOT NULL", CanBeNull:=False)> _
    Public Property cp() As String
      Get
        Return Me._cp
      End Get
      Set(ByVal value As String)
        ' Same NOT NULL rule; up to 10 characters are stored.
        If (String.Equals(Me._cp, value) = False) Then
          Me.SendPropertyChanging()
          Me._cp = value
          Me.SendPropertyChanged("cp")
        End If
      End Set
    End Property

    <Column(Storage:="_isMailOptOut", DbType:="Bit NOT NULL")> _
    Public Property isMailOptOut() As Boolean
      Get
        Return Me._isMailOptOut
      End Get
      Set(ByVal value As Boolean)
        ' The two opt-out flags are independent booleans: a card can refuse mail and still accept
        ' text messages, or the reverse.
        If ((Me._isMailOptOut = value) = False) Then
          Me.SendPropertyChanging()
          Me._isMailOptOut = value
          Me.SendPropertyChanged("isMailOptOut")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Refuses text messages.
    ''' </summary>
    <Column(Storage:="_isOptOut", DbType:="Bit NOT NULL")> _
    Public Property isOptOut() As Boolean
      Get
        Return Me._isOptOut
      End Get
      Set(ByVal value As Boolean)
        If ((Me._isOptOut = value) = False) Then
          Me.SendPropertyChanging()
          Me._isOptOut = value
          Me.SendPropertyChanged("isOptOut")
        End If
      End Set
    End Property

    ''' <summary>
    ''' Month of birth, 1 to 12.
    ''' </summary>
    <Column(Storage:="_moisNaiss", DbType:="Int")> _
    Public Property moisNaiss() As Nullable(Of Integer)
      Get
        Return Me._moisNaiss
      End Get
      Set(ByVal value As Nullable(Of Integer))
        ' The setter accepts any Integer or Nothing, so the 1 to 12 range holds only if writers
        ' keep it; a card with no month holds Nothing, which equals only Nothing.
        If (Me._moisNaiss.Equals(value) = False) Then
          Me.SendPropertyChanging()
          Me._moisNaiss = value
          Me.SendPropertyChanged("moisNaiss")
        End If
      End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised before each write so a context tracking this card can keep its original values.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
      If ((Me.PropertyChangingEvent Is Nothing) = False) Then
        RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
      End If
    End Sub

    ''' <summary>
    ''' A fresh argument per call carrying the written property's name.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
      If ((Me.PropertyChangedEvent Is Nothing) = False) Then
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
      End If
    End Sub
  End Class
End Namespace
