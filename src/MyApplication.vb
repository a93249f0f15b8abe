Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            ' Starts the application on frmMT0601's default instance as its main form.
            Me.MainForm = Global.MT0601B.frmMT0601
        End Sub

    End Class

End Namespace
