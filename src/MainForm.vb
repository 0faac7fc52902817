''' <summary>
''' Lets the user pick a directory, edit a configuration text and choose FITS and/or CSV output,
''' then runs the work through the handle kept in library. ChooseDirectory opens that handle,
''' StartButton configures and starts it, and PollTimer polls its status until the run ends,
''' toggling Start and Stop. Directory, configuration and window size come from My.Settings and are
''' written back in FormClosing.
''' </summary>
Public Class MainForm
    Inherits Form

    Public DirectoryBox As New TextBox With {.ReadOnly = True, .Dock = DockStyle.Top, .Text = My.Settings.LastDirectory}
    Public ConfigBox As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .Text = My.Settings.LastConfig}
    Public FitsBox As New CheckBox With {.Text = "FITS"}, CsvBox As New CheckBox With {.Text = "CSV"}
    Public WithEvents BrowseButton As New Button With {.Text = "Browse…"}, StartButton As New Button With {.Text = "Start"},
        StopButton As New Button With {.Text = "Stop", .Enabled = False}
    Public StatusLabel As New Label With {.Dock = DockStyle.Bottom}
    Private WithEvents PollTimer As New Timer
    ''' <summary>
    ''' Zero (Nothing) means no open handle; a non-zero value is released with DeleteHandle before
    ''' it is replaced or when the form closes.
    ''' </summary>
    Private library As IntPtr

    Private Sub MainForm_Load() Handles Me.Load
        If Not My.Settings.LastSize.IsEmpty Then Size = My.Settings.LastSize
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
        bar.Controls.AddRange({BrowseButton, FitsBox, CsvBox, StartButton, StopButton})
        ' Docking is applied in reverse order of addition, so StatusLabel, DirectoryBox and bar
        ' take their edges first, with DirectoryBox above bar, and ConfigBox fills what remains.
        Controls.AddRange({ConfigBox, bar, DirectoryBox, StatusLabel})
        AddHandler StopButton.Click, Sub() ProcessStop(library)
    End Sub

    Private Sub BrowseButton_Click() Handles BrowseButton.Click
        Dim dialog As New FolderBrowserDialog
        If dialog.ShowDialog(Me) = DialogResult.OK Then ChooseDirectory(dialog.SelectedPath, ConfigBox.Text)
    End Sub

    ''' <summary>
    ''' When the caller passes ConfigBox.Text, VB copies configText back into that property after
    ''' the call; StartButton passes Nothing, so the typed configuration is left alone.
    ''' </summary>
    Public Sub ChooseDirectory(path As String, ByRef configText As Object)
        DirectoryBox.Text = path
        If library <> Nothing Then DeleteHandle(library)
        library = GetDirectoryInfo(path, configText)
        If library = Nothing Then StatusLabel.Text = "Cannot read " & path
    End Sub

    Private Sub StartButton_Click() Handles StartButton.Click
        ChooseDirectory(DirectoryBox.Text, Nothing)
        If library = Nothing Then Return
        If SetConfigString(library, ConfigBox.Text) = 0 Then
            StatusLabel.Text = "Configuration names no file"
        ElseIf SetOutputType(library, FitsBox.Checked, CsvBox.Checked) = 0 Then
            StatusLabel.Text = "Choose FITS or CSV"
        ElseIf ProcessDirectoryStart(library) <> Nothing Then
            ' Ticking at once shows the first status and turns the timer and Stop on while the run
            ' is active.
            PollTimer_Tick()
        End If
    End Sub

    Private Sub PollTimer_Tick() Handles PollTimer.Tick
        Dim file As Object = Nothing, lastStatus As Object = Nothing
        StopButton.Enabled = GetProcessStatus(library, file, lastStatus) <> Nothing
        StatusLabel.Text = file & ": " & lastStatus
        PollTimer.Enabled = StopButton.Enabled
        StartButton.Enabled = Not StopButton.Enabled
    End Sub

    Private Sub MainForm_FormClosing() Handles Me.FormClosing
        ' Both calls belong to the single-line If, so neither runs without an open handle.
        If library <> Nothing Then ProcessStop(library) : DeleteHandle(library)
        My.Settings.LastDirectory = DirectoryBox.Text
        My.Settings.LastConfig = ConfigBox.Text
        My.Settings.LastSize = Size
    End Sub

End Class
