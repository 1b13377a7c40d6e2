Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.VB_NET_CountColorPages.Form1
        End Sub
    End Class
End Namespace
