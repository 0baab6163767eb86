Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Linq.Expressions


<System.Data.Linq.Mapping.DatabaseAttribute(Name:="Detail")>  _
Partial Public Class dcFidelAnalysisDataContext
    Inherits System.Data.Linq.DataContext
    
    Private Shared mappingSource As System.Data.Linq.Mapping.MappingSource = New AttributeMappingSource()
    
    #Region "Définitions des méthodes d'extensibilité"
    Partial Private Sub OnCreated()
    End Sub
    #End Region
    
    Public Sub New()
        MyBase.New(My.MySettings.Default.DetailConnectionString, mappingSource)
        OnCreated
    End Sub
    
    Public Sub New(ByVal connection As String)
        MyBase.New(connection, mappingSource)
        OnCreated
    End Sub
    
    Public Sub New(ByVal connection As System.Data.IDbConnection)
        MyBase.New(connection, mappingSource)
        OnCreated
    End Sub
    
    Public Sub New(ByVal connection As String, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
        MyBase.New(connection, mappingSource)
        OnCreated
    End Sub
    
    Public Sub New(ByVal connection As System.Data.IDbConnection, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
        MyBase.New(connection, mappingSource)
        OnCreated
    End Sub
    
    Public ReadOnly Property Caisse() As System.Data.Linq.Table(Of Global.extSolreNex.EntityFidelAnalysis.Caisse)
        Get
            Return Me.GetTable(Of Global.extSolreNex.EntityFidelAnalysis.Caisse)
        End Get
    End Property
    
    Public ReadOnly Property CarteFidel() As System.Data.Linq.Table(Of Global.extSolreNex.EntityFidelAnalysis.CarteFidel)
        Get
            Return Me.GetTable(Of Global.extSolreNex.EntityFidelAnalysis.CarteFidel)
        End Get
    End Property
    
    Public ReadOnly Property FournMag() As System.Data.Linq.Table(Of Global.extSolreNex.EntityFidelAnalysis.FournMag)
        Get
            Return Me.GetTable(Of Global.extSolreNex.EntityFidelAnalysis.FournMag)
        End Get
    End Property
    
    Public ReadOnly Property Ticket() As System.Data.Linq.Table(Of Global.extSolreNex.EntityFidelAnalysis.Ticket)
        Get
            Return Me.GetTable(Of Global.extSolreNex.EntityFidelAnalysis.Ticket)
        End Get
    End Property
End Class
