Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.S_monitor_v1._0.Form
        End Sub
    End Class
End Namespace
