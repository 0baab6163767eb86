' Stand-in for the host program's globals (Syvoza libraries): the values that the host sets up at
' start and that extensions read. The host stand-in (stubs/Host) fills them from its configuration.
Imports System.Configuration

Namespace Syvoza.slConnect
    Public Class DBConfigMgr
        ''' <summary>Connection string of the Detail database, named "Detail" in the configuration.</summary>
        Public ReadOnly Property cxString As String
            Get
                Return ConfigurationManager.ConnectionStrings("Detail").ConnectionString
            End Get
        End Property
    End Class

    Public Module defs
        Public gDBConfigMgr As New DBConfigMgr
    End Module
End Namespace

Namespace Syvoza.slCommun
    Public Module defs
        ''' <summary>Id of the depot (FournMag row); 0 means that no depot is configured.</summary>
        Public gIdDepot As Integer
        Public gMagSelector As New MagSelector
    End Module
End Namespace

Namespace Syvoza.slBaseGrid
    Public Module defs
        Public Enum AutoPrintMode
            None
            AutoPrint
        End Enum
    End Module
End Namespace

Namespace Syvoza
    ''' <summary>
    ''' Test-only entry: answers queued here are taken, in order, by the next dialogs instead of a
    ''' person. An answer may be a Func(Of Object, Object), called with the dialog (or its message)
    ''' to give the answer. Nothing else fills this queue.
    ''' </summary>
    Public Module StandInAnswers
        Public ReadOnly Answers As New Queue(Of Object)

        Friend Function TryTake(dialog As Object, ByRef answer As Object) As Boolean
            If Answers.Count = 0 Then Return False
            answer = Answers.Dequeue()
            Dim compute = TryCast(answer, Func(Of Object, Object))
            If compute IsNot Nothing Then answer = compute(dialog)
            Return True
        End Function
    End Module
End Namespace
