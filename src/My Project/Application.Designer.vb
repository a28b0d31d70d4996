Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Shadow_Copy_Explorer.Form1
        End Sub

    End Class

End Namespace
