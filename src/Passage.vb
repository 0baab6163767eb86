' LINQ to SQL entity classes mapping the dbo.Passage and dbo.couleur tables. Each mapped property
' setter compares the new value with the stored one. Only when they differ does it raise
' PropertyChanging, store the value, then raise PropertyChanged with the property name, which lets
' a DataContext track changes. couleur also owns the set of Article rows whose idCoul matches its
' id, and keeps each article's back-reference in step through attach and detach callbacks.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Data.SqlTypes

<Table(Name:="dbo.Passage")> _
Partial Public Class Passage
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' A single shared args instance with an empty property name is reused for every
    ''' PropertyChanging event, which avoids an allocation per change.
    ''' </summary>
    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _idCaisse As Integer

    Private _heure As Date

    Private _cnt As Integer


    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' idCaisse and heure together form the composite primary key. SmallDateTime stores times to
    ''' the minute, so each row is one register at one minute.
    ''' </summary>
    <Column(Storage:="_idCaisse", DbType:="Int NOT NULL", IsPrimaryKey:=True)> _
    Public Property idCaisse() As Integer
        Get
            Return Me._idCaisse
        End Get
        Set(value As Integer)
            ' Assigning an equal value raises no events and marks nothing as changed.
            If (Me._idCaisse <> value) Then
                Me.SendPropertyChanging
                Me._idCaisse = value
                Me.SendPropertyChanged("idCaisse")
            End If
        End Set
    End Property

    <Column(Storage:="_heure", DbType:="SmallDateTime NOT NULL", IsPrimaryKey:=True)> _
    Public Property heure() As Date
        Get
            Return Me._heure
        End Get
        Set(value As Date)
            If (Me._heure <> value) Then
                Me.SendPropertyChanging
                Me._heure = value
                Me.SendPropertyChanged("heure")
            End If
        End Set
    End Property

    <Column(Storage:="_cnt", DbType:="Int NOT NULL")> _
    Public Property cnt() As Integer
        Get
            Return Me._cnt
        End Get
        Set(value As Integer)
            If (Me._cnt <> value) Then
                Me.SendPropertyChanging
                Me._cnt = value
                Me.SendPropertyChanged("cnt")
            End If
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raised before the field is written, so listeners still see the old value on the entity.
    ''' </summary>
    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing)  _
                        = False) Then
            RaiseEvent PropertyChanging(Me, Passage.emptyChangingEventArgs)
        End If

    End Sub

    Protected Overridable Sub SendPropertyChanged(propertyName As String)
        ' PropertyChangedEvent is the hidden delegate VB creates for the event. Checking it avoids
        ' building the args when nobody is listening.
        If ((Me.PropertyChangedEvent Is Nothing)  _
                        = False) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub

End Class

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.couleur")> _
Partial Public Class couleur
    Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged

    Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

    Private _id As Integer

    Private _nom As String

    Private _Article As EntitySet(Of Article)

    Public Sub New()
        MyBase.New

        ' The EntitySet calls attach_Article when an article is added and detach_Article when one
        ' is removed.
        Me._Article = New EntitySet(Of Article)(AddressOf Me.attach_Article, AddressOf Me.detach_Article)

    End Sub

    ''' <summary>
    ''' Identity column: the database generates the id, and AutoSync.OnInsert reads it back into _id
    ''' after an insert.
    ''' </summary>
    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)> _
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(value As Integer)
            If ((Me._id = value)  _
                        = false) Then
                Me.SendPropertyChanging
                Me._id = value
                Me.SendPropertyChanged("id")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_nom", DbType:="VarChar(255) NOT NULL", CanBeNull:=false)> _
    Public Property nom() As String
        Get
            Return Me._nom
        End Get
        Set(value As String)
            ' String.Equals handles Nothing on either side, so setting Nothing over Nothing raises
            ' no events.
            If (String.Equals(Me._nom, value) = false) Then
                Me.SendPropertyChanging
                Me._nom = value
                Me.SendPropertyChanged("nom")
            End If
        End Set
    End Property

    <Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="couleur_Article", Storage:="_Article", ThisKey:="id", OtherKey:="idCoul")> _
    Public Property Article() As EntitySet(Of Article)
        Get
            Return Me._Article
        End Get
        Set(value As EntitySet(Of Article))
            ' Assign replaces the set's contents with the given articles instead of swapping the
            ' EntitySet instance, so the attach and detach callbacks stay wired.
            Me._Article.Assign(value)
        End Set
    End Property

    Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub SendPropertyChanging()
        If ((Me.PropertyChangingEvent Is Nothing)  _
                        = false) Then
            RaiseEvent PropertyChanging(Me, Couleur.emptyChangingEventArgs)
        End If

    End Sub

    Protected Overridable Sub SendPropertyChanged(propertyName As String)
        If ((Me.PropertyChangedEvent Is Nothing)  _
                        = false) Then
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End If

    End Sub

    ''' <summary>
    ''' Raises PropertyChanging on the color before linking the article to it, so the change is also
    ''' seen on this side.
    ''' </summary>
    Private Sub attach_Article(entity As Article)
        Me.SendPropertyChanging
        entity.couleur = Me
    End Sub

    Private Sub detach_Article(entity As Article)
        Me.SendPropertyChanging
        entity.couleur = Nothing
    End Sub

End Class
