Imports System.Data.SqlServerCe
Imports Syvoza.slCommun

' The tests share the database, the dialogs' answer queue and the globals, so they run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the test classes: each test starts on empty tables, with no depot, no queued answer
''' and defs reset, and makes its own data.
''' </summary>
Public MustInherit Class TestBase
    Protected Shared ReadOnly Cx As String = Syvoza.slConnect.defs.gDBConfigMgr.cxString
    Protected ReadOnly WorkDir As String = Path.Combine(Path.GetTempPath(), "solrenex-tests", Guid.NewGuid().ToString("N"))

    ''' <summary>
    ''' Under the test host the program's folder (Application.StartupPath) is the host's, so the
    ''' templates and the Data folder are put there, as the install puts them beside the program.
    ''' </summary>
    Shared Sub New()
        For Each template In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.xlsx")
            File.Copy(template, Path.Combine(Application.StartupPath, Path.GetFileName(template)), True)
        Next
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "Data"))
    End Sub

    Protected Sub New()
        Directory.CreateDirectory(WorkDir)
        For Each table In Query("SELECT table_name FROM information_schema.tables WHERE table_schema = 'dbo'")
            Sql($"TRUNCATE TABLE {table(0)}")
        Next
        Syvoza.slCommun.defs.gIdDepot = 0
        Syvoza.StandInAnswers.Answers.Clear()
        extSolreNex.defs.MagList = Nothing
        extSolreNex.defs.FournFilter = New ListItem(-1, "Tous")
        extSolreNex.defs.CatFilter = New ListItem(-1, "Toutes")
        extSolreNex.defs.SCatFilter = New ListItem(-1, "Toutes")
        extSolreNex.defs.FournStartExclam = False
        extSolreNex.defs.HasDateMinEntreeEntrepot = False
        extSolreNex.defs.ExcludeStockEntrepot0 = False
        extSolreNex.defs.ExcludeVentes0 = False
        extSolreNex.defs.maxSemStock = Integer.MaxValue
        extSolreNex.defs.minStock = 0
    End Sub

    ''' <summary>Runs a statement through the project's data context; {0}, {1}... are parameters.</summary>
    Protected Shared Sub Sql(statement As String, ParamArray values() As Object)
        Using db As New extSolreNex.dcSolrenexDataContext(Cx)
            db.ExecuteCommand(statement, values)
        End Using
    End Sub

    Protected Shared Function Query(statement As String) As List(Of Object())
        Dim rows As New List(Of Object())
        Using connection As New SqlCeConnection(Cx)
            connection.Open()
            Using command = connection.CreateCommand()
                command.CommandText = statement
                Using reader = command.ExecuteReader()
                    While reader.Read()
                        Dim values(reader.FieldCount - 1) As Object
                        reader.GetValues(values)
                        rows.Add(values)
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    Protected Shared Function Scalar(statement As String) As Object
        Return Query(statement)(0)(0)
    End Function

    ''' <summary>Writes a file of the test in the system's ANSI code page, as the jobs read it.</summary>
    Protected Function WriteFile(name As String, ParamArray lines() As String) As String
        Dim fileName As String = Path.Combine(WorkDir, name)
        File.WriteAllLines(fileName, lines, Text.Encoding.Default)
        Return fileName
    End Function

    ''' <summary>Queues answers for the next dialogs (see Syvoza.StandInAnswers).</summary>
    Protected Shared Sub Answer(ParamArray answers() As Object)
        For Each item In answers
            Syvoza.StandInAnswers.Answers.Enqueue(item)
        Next
    End Sub

    ''' <summary>An answer that keeps the dialog's message in the list given and gives the result.</summary>
    Protected Shared Function Keep(messages As List(Of String), Optional result As Object = DialogResult.OK) As Func(Of Object, Object)
        Return Function(dialog)
                   messages.Add(CStr(dialog))
                   Return result
               End Function
    End Function
End Class
