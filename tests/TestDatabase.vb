<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Makes VelsarixData.mdb anew from stubs/VelsarixData.sql where DBConnection looks for it.
''' </summary>
Friend Module TestDatabase
    ''' <summary>
    ''' Both the database file and the SQL script are expected beside the test program.
    ''' </summary>
    Friend ReadOnly Base As String = AppDomain.CurrentDomain.BaseDirectory

    Friend Function Create() As String
        Dim file As String = Path.Combine(Base, "VelsarixData.mdb")
        IO.File.Delete(file)
        Using conn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & file), cmd = conn.CreateCommand()
            conn.Open()
            cmd.CommandText = IO.File.ReadAllText(Path.Combine(Base, "VelsarixData.sql"))
            cmd.ExecuteNonQuery()
        End Using
        Return file
    End Function

    ' Runs action, closing each message box that it opens, and returns how many there were.
    Friend Function DismissDialogs(ByVal action As Action) As Integer
        Dim count As Integer = 0
        ' The form timer ticks while a message box's modal loop runs, so it can close dialogs that
        ' action is still waiting on.
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   ' The list is copied first because closing a form changes
                                   ' OpenForms.
                                   For Each dialog In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList()
                                       count += 1
                                       dialog.Close()
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
        Return count
    End Function

    Friend Function Connect() As DBConnection
        ' Rebuilt first, so each connection starts from the script's data.
        Create()
        Dim db As New DBConnection()
        db.Connect()
        Return db
    End Function
End Module
