Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.BrileVio.frMain
        End Sub
    End Class
End Namespace
