Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.dv2kerio.dv2kerio
        End Sub
    End Class
End Namespace
