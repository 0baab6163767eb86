' Maps one row of the dbo.Commande table together with its relations. It holds two child
' collections, LivraisonRetour and LigneComs, joined through their idCom to this id, and two
' references to FournMag, joined through idMag and idFourn. The reference setters keep both sides
' consistent: they take this order out of the old FournMag's collection, add it to the new one's,
' and copy the new FournMag's id into the matching key field. The collections call attach and
' detach callbacks that set or clear each child's Commande reference. Once a reference is loaded
' or assigned, its raw key can no longer be set directly, so keys are changed through the
' reference.
Option Explicit On
Option Strict On


Imports System.ComponentModel
Imports System.Data.Linq
Imports System.Data.Linq.Mapping

<Table(Name:="dbo.Commande")> _
Public Class Commande
  Implements INotifyPropertyChanging, INotifyPropertyChanged

  ''' <summary>
  ''' Shared empty-name argument reused by every PropertyChanging raise of this class.
  ''' </summary>
  Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)

  Private _id As Integer
  Private _idMag As Integer
  Private _idFourn As Integer
  Private _numero As String
  Private _dateCom As Date
  Private _dateLiv As Nullable(Of Date)
  Private _dateRegl As Nullable(Of Date)
  Private _obs As String
  Private _remise As Nullable(Of Decimal)
  Private _etat As Nullable(Of Byte)
  Private _client As String
  Private _comRetro As Nullable(Of Decimal)
  Private _tempo As Boolean
  Private _prioritaire As Nullable(Of Boolean)
  Private _LivraisonRetour As EntitySet(Of LivraisonRetour)
  Private _LigneComs As EntitySet(Of LigneCom)
  ''' <summary>
  ''' Two references to the same entity type: _FournMag is tied to idMag and _FournMag1 to idFourn,
  ''' per the ThisKey of their Association attributes.
  ''' </summary>
  Private _FournMag As EntityRef(Of FournMag)
  Private _FournMag1 As EntityRef(Of FournMag)

  Public Sub New()
    MyBase.New()
    ' The callbacks given here run when an entity is added to or removed from the collection,
    ' which keeps each child's Commande reference in step with membership.
    Me._LivraisonRetour = New EntitySet(Of LivraisonRetour)(AddressOf Me.attach_LivraisonRetour, AddressOf Me.detach_LivraisonRetour)
    Me._LigneComs = New EntitySet(Of LigneCom)(AddressOf Me.attach_LigneComs, AddressOf Me.detach_LigneComs)
    ' EntityRef is a structure, and Nothing gives its default state with no loaded or assigned
    ' value. HasLoadedOrAssignedValue therefore starts False, and idMag and idFourn can be set
    ' directly until a FournMag is loaded or assigned.
    Me._FournMag = CType(Nothing, EntityRef(Of FournMag))
    Me._FournMag1 = CType(Nothing, EntityRef(Of FournMag))
  End Sub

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

  <Column(Storage:="_idMag", DbType:="Int NOT NULL")> _
  Public Property idMag() As Integer
    Get
      Return Me._idMag
    End Get
    Set(ByVal value As Integer)
      If ((Me._idMag = value) = False) Then
        ' Once the FournMag reference is loaded or assigned, a new idMag would disagree with the
        ' referenced object, so the setter throws ForeignKeyReferenceAlreadyHasValueException.
        ' Assign FournMag instead; its setter writes _idMag itself.
        If Me._FournMag.HasLoadedOrAssignedValue Then
          Throw New ForeignKeyReferenceAlreadyHasValueException()
        End If
        Me.SendPropertyChanging()
        Me._idMag = value
        Me.SendPropertyChanged("idMag")
      End If
    End Set
  End Property

  <Column(Storage:="_idFourn", DbType:="Int NOT NULL")> _
  Public Property idFourn() As Integer
    Get
      Return Me._idFourn
    End Get
    Set(ByVal value As Integer)
      If ((Me._idFourn = value) = False) Then
        ' Same guard as idMag, tied to FournMag1; change the supplier through FournMag1 once it is
        ' loaded or assigned.
        If Me._FournMag1.HasLoadedOrAssignedValue Then
          Throw New ForeignKeyReferenceAlreadyHasValueException()
        End If
        Me.SendPropertyChanging()
        Me._idFourn = value
        Me.SendPropertyChanged("idFourn")
      End If
    End Set
  End Property

  <Column(Storage:="_numero", DbType:="VarChar(10)")> _
  Public Property numero() As String
    Get
      Return Me._numero
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._numero, value) = False) Then
        Me.SendPropertyChanging()
        Me._numero = value
        Me.SendPropertyChanged("numero")
      End If
    End Set
  End Property

  <Column(Storage:="_dateCom", DbType:="DateTime NOT NULL")> _
  Public Property dateCom() As Date
    Get
      Return Me._dateCom
    End Get
    Set(ByVal value As Date)
      If ((Me._dateCom = value) = False) Then
        Me.SendPropertyChanging()
        Me._dateCom = value
        Me.SendPropertyChanged("dateCom")
      End If
    End Set
  End Property

  <Column(Storage:="_dateLiv", DbType:="DateTime")> _
  Public Property dateLiv() As Nullable(Of Date)
    Get
      Return Me._dateLiv
    End Get
    Set(ByVal value As Nullable(Of Date))
      If (Me._dateLiv.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._dateLiv = value
        Me.SendPropertyChanged("dateLiv")
      End If
    End Set
  End Property

  <Column(Storage:="_dateRegl", DbType:="DateTime")> _
  Public Property dateRegl() As Nullable(Of Date)
    Get
      Return Me._dateRegl
    End Get
    Set(ByVal value As Nullable(Of Date))
      If (Me._dateRegl.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._dateRegl = value
        Me.SendPropertyChanged("dateRegl")
      End If
    End Set
  End Property

  <Column(Storage:="_obs", DbType:="VarChar(300)")> _
  Public Property obs() As String
    Get
      Return Me._obs
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._obs, value) = False) Then
        Me.SendPropertyChanging()
        Me._obs = value
        Me.SendPropertyChanged("obs")
      End If
    End Set
  End Property

  <Column(Storage:="_remise", DbType:="Decimal(5,2)")> _
  Public Property remise() As Nullable(Of Decimal)
    Get
      Return Me._remise
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      If (Me._remise.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._remise = value
        Me.SendPropertyChanged("remise")
      End If
    End Set
  End Property

  <Column(Storage:="_etat", DbType:="TinyInt")> _
  Public Property etat() As Nullable(Of Byte)
    Get
      Return Me._etat
    End Get
    Set(ByVal value As Nullable(Of Byte))
      If (Me._etat.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._etat = value
        Me.SendPropertyChanged("etat")
      End If
    End Set
  End Property

  <Column(Storage:="_client", DbType:="VarChar(15)")> _
  Public Property client() As String
    Get
      Return Me._client
    End Get
    Set(ByVal value As String)
      If (String.Equals(Me._client, value) = False) Then
        Me.SendPropertyChanging()
        Me._client = value
        Me.SendPropertyChanged("client")
      End If
    End Set
  End Property

  <Column(Storage:="_comRetro", DbType:="Decimal(5,2)")> _
  Public Property comRetro() As Nullable(Of Decimal)
    Get
      Return Me._comRetro
    End Get
    Set(ByVal value As Nullable(Of Decimal))
      If (Me._comRetro.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._comRetro = value
        Me.SendPropertyChanged("comRetro")
      End If
    End Set
  End Property

  <Column(Storage:="_tempo", DbType:="Bit NOT NULL")> _
  Public Property tempo() As Boolean
    Get
      Return Me._tempo
    End Get
    Set(ByVal value As Boolean)
      If ((Me._tempo = value) = False) Then
        Me.SendPropertyChanging()
        Me._tempo = value
        Me.SendPropertyChanged("tempo")
      End If
    End Set
  End Property

  <Column(Storage:="_prioritaire", DbType:="Bit")> _
  Public Property prioritaire() As Nullable(Of Boolean)
    Get
      Return Me._prioritaire
    End Get
    Set(ByVal value As Nullable(Of Boolean))
      If (Me._prioritaire.Equals(value) = False) Then
        Me.SendPropertyChanging()
        Me._prioritaire = value
        Me.SendPropertyChanged("prioritaire")
      End If
    End Set
  End Property

  <Association(Name:="Commande_LivraisonRetour", Storage:="_LivraisonRetour", ThisKey:="id", OtherKey:="idCom")> _
  Public Property LivraisonRetour() As EntitySet(Of LivraisonRetour)
    Get
      Return Me._LivraisonRetour
    End Get
    Set(ByVal value As EntitySet(Of LivraisonRetour))
      ' Assign fills the existing EntitySet created in New rather than replacing the instance, so
      ' its attach and detach callbacks stay in place.
      Me._LivraisonRetour.Assign(value)
    End Set
  End Property

  <Association(Name:="Commande_LigneCom", Storage:="_LigneComs", ThisKey:="id", OtherKey:="idCom")> _
  Public Property LigneComs() As EntitySet(Of LigneCom)
    Get
      Return Me._LigneComs
    End Get
    Set(ByVal value As EntitySet(Of LigneCom))
      Me._LigneComs.Assign(value)
    End Set
  End Property

  <Association(Name:="FournMag_Commande", Storage:="_FournMag", ThisKey:="idMag", OtherKey:="id", IsForeignKey:=True)> _
  Public Property FournMag() As FournMag
    Get
      Return Me._FournMag.Entity
    End Get
    Set(ByVal value As FournMag)
      Dim previousValue As FournMag = Me._FournMag.Entity
      ' The second test lets the setter run even when the values are equal but the reference was
      ' never loaded or assigned. Assigning Nothing to a fresh Commande therefore still marks the
      ' reference as assigned and sets _idMag to 0.
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._FournMag.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        If ((previousValue Is Nothing) = False) Then
          ' The reference is cleared before Remove runs. If that removal leads back into this
          ' setter with Nothing, the stored Nothing and the assigned state make the test above
          ' false, and the setter does not run again.
          Me._FournMag.Entity = Nothing
          previousValue.Commande.Remove(Me)
        End If
        Me._FournMag.Entity = value
        If ((value Is Nothing) = False) Then
          ' The order is added to the new FournMag's Commande collection, then its key is copied.
          ' For example, a FournMag with id 12 gives _idMag 12. The field is written directly,
          ' which skips the idMag guard that would throw now that the reference is assigned.
          value.Commande.Add(Me)
          Me._idMag = value.id
        Else
          ' Clearing the reference resets the key to 0 instead of leaving the old supplier's id
          ' behind.
          Me._idMag = 0
        End If
        ' Only FournMag is named in the event, although _idMag changed as well.
        Me.SendPropertyChanged("FournMag")
      End If
    End Set
  End Property

  <Association(Name:="FournMag_Commande1", Storage:="_FournMag1", ThisKey:="idFourn", OtherKey:="id", IsForeignKey:=True)> _
  Public Property FournMag1() As FournMag
    Get
      Return Me._FournMag1.Entity
    End Get
    Set(ByVal value As FournMag)
      Dim previousValue As FournMag = Me._FournMag1.Entity
      ' Same steps as FournMag, but this reference uses the FournMag Commande1 collection and
      ' writes _idFourn.
      If ((Object.Equals(previousValue, value) = False) _
          OrElse (Me._FournMag1.HasLoadedOrAssignedValue = False)) Then
        Me.SendPropertyChanging()
        If ((previousValue Is Nothing) = False) Then
          Me._FournMag1.Entity = Nothing
          previousValue.Commande1.Remove(Me)
        End If
        Me._FournMag1.Entity = value
        If ((value Is Nothing) = False) Then
          value.Commande1.Add(Me)
          Me._idFourn = value.id
        Else
          Me._idFourn = 0
        End If
        Me.SendPropertyChanged("FournMag1")
      End If
    End Set
  End Property

  Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging

  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

  Protected Overridable Sub SendPropertyChanging()
    ' Skipped when no handler is attached.
    If ((Me.PropertyChangingEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
    End If
  End Sub

  Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
    If ((Me.PropertyChangedEvent Is Nothing) = False) Then
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End If
  End Sub

  Private Sub attach_LivraisonRetour(ByVal entity As LivraisonRetour)
    ' Raised on this order because adding a child changes the order's relations. The child's
    ' Commande setter is then pointed at this order.
    Me.SendPropertyChanging()
    entity.Commande = Me
  End Sub

  Private Sub detach_LivraisonRetour(ByVal entity As LivraisonRetour)
    Me.SendPropertyChanging()
    ' Removing the child from the collection clears its Commande reference.
    entity.Commande = Nothing
  End Sub

  Private Sub attach_LigneComs(ByVal entity As LigneCom)
    Me.SendPropertyChanging()
    ' Same pattern as attach_LivraisonRetour, for order lines.
    entity.Commande = Me
  End Sub

  Private Sub detach_LigneComs(ByVal entity As LigneCom)
    Me.SendPropertyChanging()
    ' Clears the line's back-reference when it leaves LigneComs.
    entity.Commande = Nothing
  End Sub
End Class
