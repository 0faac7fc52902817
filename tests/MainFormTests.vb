''' <summary>
''' Drives MainForm through its own controls, each test starting in a new temporary directory
''' holding a file a containing x, with that directory chosen. Run clicks Start, optionally Stop,
''' then pumps messages until Start is enabled again or 20 seconds pass, and returns the status
''' text.
''' </summary>
Public Class MainFormTests
    Inherits MainForm

    Sub New()
        ' GetTempFileName creates a file, so .d is appended to get a separate directory name;
        ' ChDir makes relative names resolve inside it.
        ChDir(IO.Directory.CreateDirectory(IO.Path.GetTempFileName() & ".d").FullName)
        IO.File.WriteAllText("a", "x")
        Show()
        ChooseDirectory(".", ConfigBox.Text)
    End Sub

    Private Function Run(Optional stopRun As Boolean = False) As String
        StartButton.PerformClick()
        If stopRun Then StopButton.PerformClick()
        Dim until = Date.Now.AddSeconds(20)
        While Not StartButton.Enabled AndAlso Date.Now < until
            Windows.Forms.Application.DoEvents()
        End While
        Return StatusLabel.Text
    End Function

    <Fact>
    Sub ConvertsTheListedFiles()
        Assert.Equal("a" & vbCrLf, ConfigBox.Text)
        Assert.Equal("Choose FITS or CSV", Run())
        FitsBox.Checked = True
        CsvBox.Checked = True
        Assert.Equal("a: converted", Run())
        ' 120 is the byte value of x.
        Assert.Equal({"index,value", "0,120"}, IO.File.ReadAllLines("a.csv"))
        Assert.Equal(2880, IO.File.ReadAllText("a.fits").IndexOf("x"))
    End Sub

    <Fact>
    Sub StopEndsARun()
        ' A million zero bytes, listed twice, keep the run going long enough for Stop to arrive
        ' before it finishes.
        IO.File.WriteAllBytes("a", New Byte(999999) {})
        ConfigBox.Text = "a" & vbLf & "a"
        CsvBox.Checked = True
        Assert.Equal("a: stopped", Run(True))
    End Sub

    <Fact>
    Sub ClosingKeepsSettings()
        Width = 500
        Close()
        With New MainForm
            .Show()
            Assert.Equal(".", .DirectoryBox.Text)
            Assert.Equal("a" & vbCrLf, .ConfigBox.Text)
            ' Size is this closed form's size, width 500, which the new form restores in Load.
            Assert.Equal(Size, .Size)
        End With
    End Sub
End Class
