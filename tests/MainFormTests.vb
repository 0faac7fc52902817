Public Class MainFormTests
    Private ReadOnly form As New MainForm

    Sub New()
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.GetTempFileName() & ".d").FullName
        File.WriteAllText("a", "xyz")
        form.Show()
        form.ChooseDirectory(".", form.ConfigBox.Text)
        form.FitsBox.Checked = True
        form.CsvBox.Checked = True
    End Sub

    Private Function Run(Optional stopRun As Boolean = False) As String
        form.StartButton.PerformClick()
        If stopRun Then form.StopButton.PerformClick()
        Dim until = Date.Now.AddSeconds(20)
        While Not form.StartButton.Enabled AndAlso Date.Now < until
            Windows.Forms.Application.DoEvents()
        End While
        Return form.StatusLabel.Text
    End Function

    <Fact>
    Sub ConvertsTheListedFiles()
        Assert.Equal("a" & vbCrLf, form.ConfigBox.Text)
        Assert.Equal("a: converted", Run())
        Assert.Equal({"index,value", "0,120", "1,121", "2,122"}, File.ReadAllLines("a.csv"))
        Dim fits = File.ReadAllText("a.fits")
        Assert.Equal("NAXIS1  =                    3", fits.Substring(240, 30))
        Assert.Equal(5760, fits.Length)
        Assert.Equal(2880, fits.IndexOf("xyz"))
    End Sub

    <Fact>
    Sub ReportsWhatKeepsARunFromStarting()
        form.ConfigBox.Text = ""
        Assert.Equal("Configuration names no file", Run())
        form.ConfigBox.Text = "a"
        form.FitsBox.Checked = False
        form.CsvBox.Checked = False
        Assert.Equal("Choose FITS or CSV", Run())
        form.ChooseDirectory("none", Nothing)
        Assert.Equal("Cannot read none", form.StatusLabel.Text)
    End Sub

    <Fact>
    Sub StopEndsARun()
        File.WriteAllBytes("a", New Byte(999999) {})
        form.ConfigBox.Text = "a" & vbLf & "a"
        Assert.Equal("a: stopped", Run(True))
    End Sub

    <Fact>
    Sub ClosingKeepsSettings()
        form.Size = New Drawing.Size(500, 400)
        form.Close()
        Dim second As New MainForm
        second.Show()
        Assert.Equal(".", second.DirectoryBox.Text)
        Assert.Equal("a" & vbCrLf, second.ConfigBox.Text)
        Assert.Equal(form.Size, second.Size)
    End Sub
End Class
