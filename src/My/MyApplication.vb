Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            ' Settings written in MainForm's FormClosing are saved when the application exits.
            SaveMySettingsOnExit = True
            MainForm = My.Forms.MainForm
        End Sub
    End Class
End Namespace
