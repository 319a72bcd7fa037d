Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.MULMODBUS.main
        End Sub
    End Class
End Namespace
