Public Class MainForm
    Inherits Form

    Public DirectoryBox As New TextBox With {.ReadOnly = True, .Width = 300}
    Public WithEvents BrowseButton As New Button With {.Text = "Browse…"}
    Public ConfigBox As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill}
    Public FitsBox As New CheckBox With {.Text = "FITS"}
    Public CsvBox As New CheckBox With {.Text = "CSV"}
    Public WithEvents StartButton As New Button With {.Text = "Start"}
    Public WithEvents StopButton As New Button With {.Text = "Stop", .Enabled = False}
    Public StatusLabel As New Label With {.Dock = DockStyle.Bottom}
    Private WithEvents PollTimer As New Timer With {.Interval = 100}
    Private library As IntPtr

    Private Sub MainForm_Load() Handles Me.Load
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        bar.Controls.AddRange({DirectoryBox, BrowseButton, FitsBox, CsvBox, StartButton, StopButton})
        Controls.AddRange({ConfigBox, bar, StatusLabel})
        If Not My.Settings.LastSize.IsEmpty Then Size = My.Settings.LastSize
        DirectoryBox.Text = My.Settings.LastDirectory
        ConfigBox.Text = My.Settings.LastConfig
    End Sub

    Private Sub BrowseButton_Click() Handles BrowseButton.Click
        Dim dialog As New FolderBrowserDialog With {.SelectedPath = DirectoryBox.Text}
        If dialog.ShowDialog(Me) = DialogResult.OK Then ChooseDirectory(dialog.SelectedPath, ConfigBox.Text)
    End Sub

    Public Function ChooseDirectory(path As String, ByRef configText As Object) As Boolean
        DirectoryBox.Text = path
        If library <> IntPtr.Zero Then DeleteHandle(library)
        library = GetDirectoryInfo(path, configText)
        If library = IntPtr.Zero Then StatusLabel.Text = "Cannot read " & path
        Return library <> IntPtr.Zero
    End Function

    Private Sub StartButton_Click() Handles StartButton.Click
        If library = IntPtr.Zero AndAlso Not ChooseDirectory(DirectoryBox.Text, Nothing) Then Return
        If SetConfigString(library, ConfigBox.Text) = 0 Then
            StatusLabel.Text = "Configuration names no file"
        ElseIf SetOutputType(library, FitsBox.Checked, CsvBox.Checked) = 0 Then
            StatusLabel.Text = "Choose FITS or CSV"
        ElseIf ProcessDirectoryStart(library) <> IntPtr.Zero Then
            PollTimer_Tick()
        End If
    End Sub

    Private Sub PollTimer_Tick() Handles PollTimer.Tick
        Dim file As Object = Nothing, lastStatus As Object = Nothing
        StopButton.Enabled = GetProcessStatus(library, file, lastStatus) <> IntPtr.Zero
        StatusLabel.Text = file & ": " & lastStatus
        PollTimer.Enabled = StopButton.Enabled
        StartButton.Enabled = Not StopButton.Enabled
    End Sub

    Private Sub StopButton_Click() Handles StopButton.Click
        ProcessStop(library)
    End Sub

    Private Sub MainForm_FormClosing() Handles Me.FormClosing
        PollTimer.Stop()
        If library <> IntPtr.Zero Then ProcessStop(library) : DeleteHandle(library)
        My.Settings.LastDirectory = DirectoryBox.Text
        My.Settings.LastConfig = ConfigBox.Text
        My.Settings.LastSize = Size
    End Sub

End Class
