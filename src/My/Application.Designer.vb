Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.o5Z9Bj.MainWindow
        End Sub

    End Class

End Namespace
