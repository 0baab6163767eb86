Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

''' <summary>
''' A delivery or a return, with its lines in LigneLivrs.
''' </summary>
<Table(Name:="dbo.LivraisonRetour")> _
Public Class LivraisonRetour
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' One shared instance serves every PropertyChanging raise, since these notices carry no property
  ''' name.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Integer
  Private _idCom As Nullable(Of Integer)
  Private _LigneLivrs As EntitySet(Of LigneLivr)
  Private _Commande As EntityRef(Of Commande)

  Public Sub New()
    MyBase.New()
    ' The handlers make adding a line to LigneLivrs point its LivraisonRetour at this object, and
    ' removing a line clear that reference.
    Me._LigneLivrs = New EntitySet(Of LigneLivr)(AddressOf Me.attach_LigneLivrs, AddressOf Me.detach_LigneLivrs)
    Me._Commande = CType(Nothing, EntityRef(Of Commande))
  End Sub

  ''' <summary>
  ''' The database assigns the identity on insert, and AutoSync.OnInsert copies it into _id at
  ''' SubmitChanges, so a new object reads 0 until then.
  ''' </summary>
  <Column(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="Int NOT NULL IDENTITY", IsPrimaryKey:=True, IsDbGenerated:=True)> _
  Public Property id() As Integer
    Get
      Return Me._id
    End Get
    Set(ByVal value As Integer)
      If ((Me._id = value) = False) Then
        ' Raised before the write so the change tracker can keep the original value; an equal
        ' value raises nothing and leaves the entity unmodified.
        Me.SendPropertyChanging()
        Me._id = value
        Me.SendPropertyChanged("id")
      End If
    End Set
  End Property

  ''' <summary>
  ''' The order delivered, or Nothing for a delivery without order.
  ''' </summary>
  <Column(Storage:="_idCom", DbType:="Int")> _
  Public Property idCom() As Nullable(Of Integer)
    Get
      Return Me._idCom
    End Get
    Set(ByVal value As Nullable(Of Integer))
      If (Me._idCom.Equals(value) = False) Then
        ' Once Commande is loaded or assigned, the key may only change through Commande, which
        ' keeps both in step, so a direct write throws.
        If Me._Commande.HasLoadedOrAssignedValue Then
          Throw New ForeignKeyReferenceAlreadyHasValueException()
        End If
        Me.SendPropertyChanging()
        Me._idCom = value
        Me.SendPropertyChanged("idCom")
      End If
    End Set
  End Property

  <Association(Name:="LivraisonRetour_LigneLivr", Storage:="_LigneLivrs", ThisKey:="id", OtherKey:="idLivr")> _
  Public Property LigneLivrs() As EntitySet(Of LigneLivr)
    Get
      Return Me._LigneLivrs
    End Get
    Set(ByVal value As EntitySet(Of LigneLivr))
      ' Assign refills the existing set rather than replacing it, so the attach and detach
      ' handlers run for each line added or removed.
      Me._LigneLivrs.Assign(value)
    End Set
  End Property

  <Association(Name:="Commande_LivraisonRetour", Storage:="_Commande", ThisKey:="idCom", OtherKey:="id", IsForeignKey:=True)> _
  Public Property Commande() As Commande
    Get
      Return Me._Commande.Entity
    End Get
    Set(ByVal value As Commande)
      Dim previousValue As Commande = Me._Commande.Entity
      ' The second test lets an equal value through while the reference was never loaded or
      ' assigned: on a new object with idCom 7, setting Commande to Nothing still enters and sets
      ' _idCom to Nothing.
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._Commande.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        If ((previousValue Is Nothing) = False) Then
          ' The own reference is cleared before Remove and set before Add, so if the order's
          ' collection writes Commande back, that nested call finds the value unchanged and stops.
          Me._Commande.Entity = Nothing
          previousValue.LivraisonRetour.Remove(Me)
        End If
        Me._Commande.Entity = value
        If ((value Is Nothing) = False) Then
          value.LivraisonRetour.Add(Me)
          ' The foreign key follows the order's id, so idCom needs no separate write.
          Me._idCom = value.id
        Else
          Me._idCom = Nothing
        End If
        Me.SendPropertyChanged("Commande")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  ''' <summary>
  ''' PropertyChangingEvent is the delegate field Visual Basic declares behind the event; it stays
  ''' Nothing until a handler is attached.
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

  Private Sub attach_LigneLivrs(ByVal entity As LigneLivr)
    Me.SendPropertyChanging()
    entity.LivraisonRetour = Me
  End Sub

  Private Sub detach_LigneLivrs(ByVal entity As LigneLivr)
    Me.SendPropertyChanging()
    entity.LivraisonRetour = Nothing
  End Sub
End Class
