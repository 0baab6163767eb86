' Gives LINQ to SQL access to the database through typed table properties, each of which is a
' GetTable call on the shared attribute mapping. Callers such as cImportPassages create a
' short-lived instance from a connection string, query the tables, queue inserts or edits, and
' commit them with SubmitChanges. Every constructor passes its arguments on to DataContext and
' then calls OnCreated.
Imports Syvoza.slConnect
Imports Syvoza.slConnect.defs

<Global.System.Data.Linq.Mapping.DatabaseAttribute(Name:="Detail")>
Partial Public Class dcSolrenexDataContext
    Inherits System.Data.Linq.DataContext

    ''' <summary>
    ''' Built once and passed by every constructor that takes no mapping source, so all those
    ''' instances share one mapping source object.
    ''' </summary>
    Private Shared mappingSource As System.Data.Linq.Mapping.MappingSource = New System.Data.Linq.Mapping.AttributeMappingSource()

    Partial Private Sub OnCreated()
    End Sub

    ''' <summary>
    ''' Takes its connection string from application settings, while the import code passes
    ''' gDBConfigMgr.cxString to the string constructor instead.
    ''' </summary>
    Public Sub New()
        MyBase.New(My.MySettings.Default.DetailConnectionString, mappingSource)
        OnCreated()
    End Sub

    Public Sub New(ByVal connection As String)
        MyBase.New(connection, mappingSource)
        OnCreated()
    End Sub

    ''' <summary>
    ''' Works on a connection object the caller already holds, instead of opening one from a string.
    ''' </summary>
    Public Sub New(ByVal connection As System.Data.IDbConnection)
        MyBase.New(connection, mappingSource)
        OnCreated()
    End Sub

    ''' <summary>
    ''' The mappingSource parameter hides the shared field of the same name, so here the caller's
    ''' mapping is used and the shared one is not.
    ''' </summary>
    Public Sub New(ByVal connection As String, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
        MyBase.New(connection, mappingSource)
        OnCreated()
    End Sub

    Public Sub New(ByVal connection As System.Data.IDbConnection, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
        MyBase.New(connection, mappingSource)
        OnCreated()
    End Sub

    ''' <summary>
    ''' A query on a table returned by GetTable runs in SQL only when it is enumerated, and
    ''' InsertOnSubmit on it waits for SubmitChanges.
    ''' </summary>
    Public ReadOnly Property Categorie() As System.Data.Linq.Table(Of Categorie)
        Get
            Return Me.GetTable(Of Categorie)()
        End Get
    End Property

    ''' <summary>
    ''' cImportPassages.Process keeps the rows of type 2 from this table as the shops whose tills it
    ''' imports.
    ''' </summary>
    Public ReadOnly Property FournMag() As System.Data.Linq.Table(Of FournMag)
        Get
            Return Me.GetTable(Of FournMag)()
        End Get
    End Property

    Public ReadOnly Property Article() As System.Data.Linq.Table(Of Article)
        Get
            Return Me.GetTable(Of Article)()
        End Get
    End Property

    Public ReadOnly Property Model() As System.Data.Linq.Table(Of Model)
        Get
            Return Me.GetTable(Of Model)()
        End Get
    End Property

    Public ReadOnly Property LivraisonRetour() As System.Data.Linq.Table(Of LivraisonRetour)
        Get
            Return Me.GetTable(Of LivraisonRetour)()
        End Get
    End Property

    Public ReadOnly Property SousCategorie() As System.Data.Linq.Table(Of SousCategorie)
        Get
            Return Me.GetTable(Of SousCategorie)()
        End Get
    End Property

    Public ReadOnly Property StatVente() As System.Data.Linq.Table(Of StatVente)
        Get
            Return Me.GetTable(Of StatVente)()
        End Get
    End Property

    Public ReadOnly Property StockMag() As System.Data.Linq.Table(Of StockMag)
        Get
            Return Me.GetTable(Of StockMag)()
        End Get
    End Property

    Public ReadOnly Property Commande() As System.Data.Linq.Table(Of Commande)
        Get
            Return Me.GetTable(Of Commande)()
        End Get
    End Property

    ''' <summary>
    ''' Tills, filtered by date in Process. Their id links passage rows, and their shop id picks the
    ''' FTP folder and the statistics row.
    ''' </summary>
    Public ReadOnly Property Caisse() As System.Data.Linq.Table(Of Caisse)
        Get
            Return Me.GetTable(Of Caisse)()
        End Get
    End Property

    Public ReadOnly Property PS_Articles() As System.Data.Linq.Table(Of PS_Article)
        Get
            Return Me.GetTable(Of PS_Article)()
        End Get
    End Property

    Public ReadOnly Property PS_Models() As System.Data.Linq.Table(Of PS_Model)
        Get
            Return Me.GetTable(Of PS_Model)()
        End Get
    End Property

    Public ReadOnly Property Cat_Gris() As System.Data.Linq.Table(Of Cat_Gri)
        Get
            Return Me.GetTable(Of Cat_Gri)()
        End Get
    End Property

    Public ReadOnly Property Gri_Tails() As System.Data.Linq.Table(Of Gri_Tail)
        Get
            Return Me.GetTable(Of Gri_Tail)()
        End Get
    End Property

    Public ReadOnly Property LigneLivrs() As System.Data.Linq.Table(Of LigneLivr)
        Get
            Return Me.GetTable(Of LigneLivr)()
        End Get
    End Property

    Public ReadOnly Property LigneComs() As System.Data.Linq.Table(Of LigneCom)
        Get
            Return Me.GetTable(Of LigneCom)()
        End Get
    End Property

    ''' <summary>
    ''' UpdateStatMag looks up one row here for each shop and date and overwrites only its
    ''' nbrPassage.
    ''' </summary>
    Public ReadOnly Property StatMags() As System.Data.Linq.Table(Of StatMag)
        Get
            Return Me.GetTable(Of StatMag)()
        End Get
    End Property

    Public ReadOnly Property StatAchats() As System.Data.Linq.Table(Of StatAchat)
        Get
            Return Me.GetTable(Of StatAchat)()
        End Get
    End Property

    Public ReadOnly Property Criteres() As System.Data.Linq.Table(Of Critere)
        Get
            Return Me.GetTable(Of Critere)()
        End Get
    End Property

    Public ReadOnly Property Mod_Crits() As System.Data.Linq.Table(Of Mod_Crit)
        Get
            Return Me.GetTable(Of Mod_Crit)()
        End Get
    End Property

    ''' <summary>
    ''' RecordFile inserts through this table but deletes through a raw SQL command on the table
    ''' named passage, so the two must name the same table.
    ''' </summary>
    Public ReadOnly Property Passages() As System.Data.Linq.Table(Of Passage)
        Get
            Return Me.GetTable(Of Passage)()
        End Get
    End Property

    Public ReadOnly Property couleur() As System.Data.Linq.Table(Of couleur)
        Get
            Return Me.GetTable(Of couleur)()
        End Get
    End Property

End Class
