Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.ScriptFileIcons.frmSet
        End Sub
    End Class
End Namespace
