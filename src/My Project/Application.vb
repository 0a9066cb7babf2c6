Namespace My
    ' The start: A is the main form.
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Analog1.A
        End Sub
    End Class
End Namespace
