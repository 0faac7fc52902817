Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            SaveMySettingsOnExit = True
            MainForm = New ConvertSpaceballFiles.MainForm
        End Sub
    End Class
End Namespace
