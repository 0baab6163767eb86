Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions


<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.PS_Model")>  _
Public Class PS_Model
	Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _idMod As Integer
	
	Private _condExt As Integer
	
	Private _minVisu As Integer
	
	Private _retraitC4 As Boolean
	
	Private _retraitC3 As Boolean
	
	Private _retraitC2 As Boolean
	
	Private _Model As EntityRef(Of Model)
	
	Public Sub New()
		MyBase.New
		Me._Model = CType(Nothing,EntityRef(Of Model))
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idMod", DbType:="Int NOT NULL", IsPrimaryKey:=true)>  _
	Public Property idMod() As Integer
		Get
			Return Me._idMod
		End Get
		Set
			If ((Me._idMod = value)  _
						= false) Then
				If Me._Model.HasLoadedOrAssignedValue Then
					Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging
				Me._idMod = value
				Me.SendPropertyChanged("idMod")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_condExt", DbType:="Int NOT NULL")>  _
	Public Property condExt() As Integer
		Get
			Return Me._condExt
		End Get
		Set
			If ((Me._condExt = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._condExt = value
				Me.SendPropertyChanged("condExt")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_minVisu", DbType:="Int NOT NULL")>  _
	Public Property minVisu() As Integer
		Get
			Return Me._minVisu
		End Get
		Set
			If ((Me._minVisu = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._minVisu = value
				Me.SendPropertyChanged("minVisu")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_retraitC4", DbType:="Bit NOT NULL")>  _
	Public Property retraitC4() As Boolean
		Get
			Return Me._retraitC4
		End Get
		Set
			If ((Me._retraitC4 = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._retraitC4 = value
				Me.SendPropertyChanged("retraitC4")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_retraitC3", DbType:="Bit NOT NULL")>  _
	Public Property retraitC3() As Boolean
		Get
			Return Me._retraitC3
		End Get
		Set
			If ((Me._retraitC3 = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._retraitC3 = value
				Me.SendPropertyChanged("retraitC3")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_retraitC2", DbType:="Bit NOT NULL")>  _
	Public Property retraitC2() As Boolean
		Get
			Return Me._retraitC2
		End Get
		Set
			If ((Me._retraitC2 = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._retraitC2 = value
				Me.SendPropertyChanged("retraitC2")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Model_PS_Model", Storage:="_Model", ThisKey:="idMod", OtherKey:="id", IsForeignKey:=true)>  _
	Public Property Model() As Model
		Get
			Return Me._Model.Entity
		End Get
		Set
			Dim previousValue As Model = Me._Model.Entity
			If ((Object.Equals(previousValue, value) = false)  _
						OrElse (Me._Model.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				If (Not (previousValue) Is Nothing) Then
					Me._Model.Entity = Nothing
					previousValue.PS_Model = Nothing
				End If
				Me._Model.Entity = value
				If (Not (value) Is Nothing) Then
					value.PS_Model = Me
					Me._idMod = value.id
				Else
					Me._idMod = CType(Nothing,Integer)
				End If
				Me.SendPropertyChanged("Model")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If ((Not (Me.PropertyChangingEvent) Is Nothing)  _
					= true) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If ((Not (Me.PropertyChangedEvent) Is Nothing)  _
					= true) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.Cat_Gri")>  _
Public Class Cat_Gri
	Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _idCat As Integer
	
	Private _idGri As Integer
	
	Private _Categorie As EntityRef(Of Categorie)
	
	Public Sub New()
		MyBase.New
		Me._Categorie = CType(Nothing,EntityRef(Of Categorie))
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idCat", DbType:="Int NOT NULL", IsPrimaryKey:=true)>  _
	Public Property idCat() As Integer
		Get
			Return Me._idCat
		End Get
		Set
			If ((Me._idCat = value)  _
						= false) Then
				If Me._Categorie.HasLoadedOrAssignedValue Then
					Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging
				Me._idCat = value
				Me.SendPropertyChanged("idCat")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idGri", DbType:="Int NOT NULL", IsPrimaryKey:=true)>  _
	Public Property idGri() As Integer
		Get
			Return Me._idGri
		End Get
		Set
			If ((Me._idGri = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._idGri = value
				Me.SendPropertyChanged("idGri")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="Categorie_Cat_Gri", Storage:="_Categorie", ThisKey:="idCat", OtherKey:="id", IsForeignKey:=true, DeleteOnNull:=true, DeleteRule:="CASCADE")>  _
	Public Property Categorie() As Categorie
		Get
			Return Me._Categorie.Entity
		End Get
		Set
			Dim previousValue As Categorie = Me._Categorie.Entity
			If ((Object.Equals(previousValue, value) = false)  _
						OrElse (Me._Categorie.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				If (Not (previousValue) Is Nothing) Then
					Me._Categorie.Entity = Nothing
					previousValue.Cat_Gris.Remove(Me)
				End If
				Me._Categorie.Entity = value
				If (Not (value) Is Nothing) Then
					value.Cat_Gris.Add(Me)
					Me._idCat = value.id
				Else
					Me._idCat = CType(Nothing,Integer)
				End If
				Me.SendPropertyChanged("Categorie")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If ((Not (Me.PropertyChangingEvent) Is Nothing)  _
					= true) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If ((Not (Me.PropertyChangedEvent) Is Nothing)  _
					= true) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.Gri_Tail")>  _
Public Class Gri_Tail
	Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _idGri As Integer
	
	Private _idTail As Integer
	
	Private _rang As System.Nullable(Of Integer)
	
	Public Sub New()
		MyBase.New
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idGri", DbType:="Int NOT NULL", IsPrimaryKey:=true)>  _
	Public Property idGri() As Integer
		Get
			Return Me._idGri
		End Get
		Set
			If ((Me._idGri = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._idGri = value
				Me.SendPropertyChanged("idGri")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idTail", DbType:="Int NOT NULL", IsPrimaryKey:=true)>  _
	Public Property idTail() As Integer
		Get
			Return Me._idTail
		End Get
		Set
			If ((Me._idTail = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._idTail = value
				Me.SendPropertyChanged("idTail")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_rang", DbType:="Int")>  _
	Public Property rang() As System.Nullable(Of Integer)
		Get
			Return Me._rang
		End Get
		Set
			If (Me._rang.Equals(value) = false) Then
				Me.SendPropertyChanging
				Me._rang = value
				Me.SendPropertyChanged("rang")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If ((Not (Me.PropertyChangingEvent) Is Nothing)  _
					= true) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If ((Not (Me.PropertyChangedEvent) Is Nothing)  _
					= true) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class

<Global.System.Data.Linq.Mapping.TableAttribute(Name:="dbo.LigneLivr")>  _
Public Class LigneLivr
	Implements System.ComponentModel.INotifyPropertyChanging, System.ComponentModel.INotifyPropertyChanged
	
	Private Shared emptyChangingEventArgs As PropertyChangingEventArgs = New PropertyChangingEventArgs(String.Empty)
	
	Private _id As Long
	
	Private _idLivr As Integer
	
	Private _idArt As Long
	
	Private _quantite As Decimal
	
	Private _prixAchat As Decimal
	
	Private _prixVente As Decimal
	
	Private _prixAchatExpediteur As System.Nullable(Of Decimal)
	
	Private _lot As String
	
	Private _dateLimiteUtilisation As String
	
	Private _LivraisonRetour As EntityRef(Of LivraisonRetour)
	
	Public Sub New()
		MyBase.New
		Me._LivraisonRetour = CType(Nothing,EntityRef(Of LivraisonRetour))
	End Sub
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_id", AutoSync:=AutoSync.OnInsert, DbType:="BigInt NOT NULL IDENTITY", IsPrimaryKey:=true, IsDbGenerated:=true)>  _
	Public Property id() As Long
		Get
			Return Me._id
		End Get
		Set
			If ((Me._id = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._id = value
				Me.SendPropertyChanged("id")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idLivr", DbType:="Int NOT NULL")>  _
	Public Property idLivr() As Integer
		Get
			Return Me._idLivr
		End Get
		Set
			If ((Me._idLivr = value)  _
						= false) Then
				If Me._LivraisonRetour.HasLoadedOrAssignedValue Then
					Throw New Global.System.Data.Linq.ForeignKeyReferenceAlreadyHasValueException
				End If
				Me.SendPropertyChanging
				Me._idLivr = value
				Me.SendPropertyChanged("idLivr")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_idArt", DbType:="BigInt NOT NULL")>  _
	Public Property idArt() As Long
		Get
			Return Me._idArt
		End Get
		Set
			If ((Me._idArt = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._idArt = value
				Me.SendPropertyChanged("idArt")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_quantite", DbType:="Decimal(9,2) NOT NULL")>  _
	Public Property quantite() As Decimal
		Get
			Return Me._quantite
		End Get
		Set
			If ((Me._quantite = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._quantite = value
				Me.SendPropertyChanged("quantite")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_prixAchat", DbType:="Decimal(19,2) NOT NULL")>  _
	Public Property prixAchat() As Decimal
		Get
			Return Me._prixAchat
		End Get
		Set
			If ((Me._prixAchat = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._prixAchat = value
				Me.SendPropertyChanged("prixAchat")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_prixVente", DbType:="Decimal(19,2) NOT NULL")>  _
	Public Property prixVente() As Decimal
		Get
			Return Me._prixVente
		End Get
		Set
			If ((Me._prixVente = value)  _
						= false) Then
				Me.SendPropertyChanging
				Me._prixVente = value
				Me.SendPropertyChanged("prixVente")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_prixAchatExpediteur", DbType:="Decimal(19,2)")>  _
	Public Property prixAchatExpediteur() As System.Nullable(Of Decimal)
		Get
			Return Me._prixAchatExpediteur
		End Get
		Set
			If (Me._prixAchatExpediteur.Equals(value) = false) Then
				Me.SendPropertyChanging
				Me._prixAchatExpediteur = value
				Me.SendPropertyChanged("prixAchatExpediteur")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_lot", DbType:="VarChar(50)")>  _
	Public Property lot() As String
		Get
			Return Me._lot
		End Get
		Set
			If (String.Equals(Me._lot, value) = false) Then
				Me.SendPropertyChanging
				Me._lot = value
				Me.SendPropertyChanged("lot")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.ColumnAttribute(Storage:="_dateLimiteUtilisation", DbType:="Char(10)")>  _
	Public Property dateLimiteUtilisation() As String
		Get
			Return Me._dateLimiteUtilisation
		End Get
		Set
			If (String.Equals(Me._dateLimiteUtilisation, value) = false) Then
				Me.SendPropertyChanging
				Me._dateLimiteUtilisation = value
				Me.SendPropertyChanged("dateLimiteUtilisation")
			End If
		End Set
	End Property
	
	<Global.System.Data.Linq.Mapping.AssociationAttribute(Name:="LivraisonRetour_LigneLivr", Storage:="_LivraisonRetour", ThisKey:="idLivr", OtherKey:="id", IsForeignKey:=true)>  _
	Public Property LivraisonRetour() As LivraisonRetour
		Get
			Return Me._LivraisonRetour.Entity
		End Get
		Set
			Dim previousValue As LivraisonRetour = Me._LivraisonRetour.Entity
			If ((Object.Equals(previousValue, value) = false)  _
						OrElse (Me._LivraisonRetour.HasLoadedOrAssignedValue = false)) Then
				Me.SendPropertyChanging
				If (Not (previousValue) Is Nothing) Then
					Me._LivraisonRetour.Entity = Nothing
					previousValue.LigneLivrs.Remove(Me)
				End If
				Me._LivraisonRetour.Entity = value
				If (Not (value) Is Nothing) Then
					value.LigneLivrs.Add(Me)
					Me._idLivr = value.id
				Else
					Me._idLivr = CType(Nothing,Integer)
				End If
				Me.SendPropertyChanged("LivraisonRetour")
			End If
		End Set
	End Property
	
	Public Event PropertyChanging As PropertyChangingEventHandler Implements System.ComponentModel.INotifyPropertyChanging.PropertyChanging
	
	Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
	
	Protected Overridable Sub SendPropertyChanging()
		If ((Not (Me.PropertyChangingEvent) Is Nothing)  _
					= true) Then
			RaiseEvent PropertyChanging(Me, emptyChangingEventArgs)
		End If
	End Sub
	
	Protected Overridable Sub SendPropertyChanged(ByVal propertyName As String)
		If ((Not (Me.PropertyChangedEvent) Is Nothing)  _
					= true) Then
			RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
		End If
	End Sub
End Class
