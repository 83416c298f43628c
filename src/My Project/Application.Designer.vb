Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.JK_ImportVAT_XLS4.Form1
        End Sub
    End Class
End Namespace
