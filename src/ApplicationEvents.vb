Namespace My
    ' The start: the default instance of frmMain is the main form, so Form2 reaches the running window.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global._5chLogChanger.frmMain
        End Sub
    End Class
End Namespace
