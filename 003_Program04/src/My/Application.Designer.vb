Namespace My

    ' The start: the My application framework runs Form1's default instance as the main form.
    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Program04.Form1
        End Sub

    End Class

End Namespace
