''' <summary>The rules that Save and the progress display rest on.</summary>
Public Class RuleTests
    Inherits Harness

    <Fact>
    Sub SaveRejectsBadSettingsAndWritesOnlyWhatComesBefore()
        Start()
        Dim saved As Boolean = True
        Form.TextBox1.Text = "/m"
        ' Save must return False with one message when no folder is listed, and folders.ini keeps
        ' the empty content it had after Start.
        Answering(Sub() saved = Form.Save())
        Assert.False(saved)
        Assert.Equal({"You need add at least one folder to Sync"}, Messages)
        Assert.Equal("", Ini("folders.ini"))

        Messages.Clear()
        Dim mirror = Folder("M")
        ' The only folder is the mirror's Docs, so its copy, the mirror plus the leaf name Docs,
        ' would be the folder itself.
        Form.ListBox1.Items.Add(Path.Combine(mirror, "Docs"))
        Form.TextBox1.Text = mirror
        Answering(Sub() saved = Form.Save())
        Assert.False(saved)
        Assert.Equal({"Cannot point Mirror to itself"}, Messages)
        Assert.Equal("", Ini("folders.ini"))

        Messages.Clear()
        Form.ListBox1.Items.Clear()
        Form.ListBox1.Items.Add("/w/Docs")
        Form.TextBox1.Text = ""
        ' The folders are valid here, so they are written before the empty mirror fails, and only
        ' mirror.ini stays empty.
        Answering(Sub() saved = Form.Save())
        Assert.False(saved)
        Assert.Equal({"You need select your Mirror location"}, Messages)
        Assert.Equal("/w/Docs" & Environment.NewLine, Ini("folders.ini"))
        Assert.Equal("", Ini("mirror.ini"))
    End Sub

    <Fact>
    Sub PercentLinesSetTheProgressBar()
        Start()
        ' Percent lines round half to even and ignore leading spaces, so 45.5 gives 46 and 44.5
        ' gives 44.
        Output(2, "  45.5%")
        Assert.Equal(46, Form.ProgressBar1.Value)
        Assert.True(Form.ProgressBar1.Visible)
        Output(2, "44.5%")
        Assert.Equal(44, Form.ProgressBar1.Value)
        ' A folder line of the form tab, file count, tab, path resets the bar to 0 and hides it.
        Output(2, vbTab & "1" & vbTab & "/w/Docs/")
        Assert.Equal(0, Form.ProgressBar1.Value)
        Assert.False(Form.ProgressBar1.Visible)
    End Sub

    <Fact>
    Sub FileLinesNameTheFilesProcessed()
        Start()
        Output(2, vbTab & "New File" & vbTab & vbTab & "a.txt")
        Assert.Equal("a.txt", Form.Label3.Text)
        Output(2, vbTab & "Newer" & vbTab & vbTab & "b.txt")
        Output(2, vbTab & "1" & vbTab & "/w/Docs/")
        Output(2, vbTab & "Changed" & vbTab & vbTab & "c.txt")
        Assert.Equal("c.txt", Form.Label3.Text)
        ' A folder line between file lines does not clear the list: each name is appended, and the
        ' label shows the latest one.
        Assert.Equal({"a.txt", "b.txt", "c.txt"}, Form.TextBox3.Lines.Where(Function(l) l <> ""))
    End Sub

    <Fact>
    Sub FirstErrorOfStageOneStopsEveryCopy()
        Start()
        Dim copy = Process.Start("sleep", "60")
        Form.MyListProcess.Add(copy)
        Output(1, "2026/12/15 10:00:00 ERROR Copying File /m/Docs/a.txt : denied")
        ' The word ERROR is cut out but the spaces on both sides stay, so the timestamp and the
        ' text end up two spaces apart.
        Assert.Equal({"2026/12/15 10:00:00  Copying File /m/Docs/a.txt : denied"}, Form.TextBox2.Lines.Where(Function(l) l <> ""))
        Assert.Equal("Some files were not copied from the Mirror.", Form.NotifyIcon1.BalloonTipTitle)
        ' A first-stage error must end every process in MyListProcess and send the stage back to
        ' 0.
        Assert.True(copy.WaitForExit(5000))
        Assert.Equal(0, CInt(Field("SeqCounter")))
    End Sub

    <Fact>
    Sub ErrorsOfStageTwoAreListedAndCopyingGoesOn()
        Start()
        Dim copy = Process.Start("sleep", "60")
        Form.MyListProcess.Add(copy)
        Output(2, "ERROR Copying File /w/Docs/a.txt : denied")
        Output(2, "ERROR Copying File /w/Docs/b.txt : denied")
        Assert.Equal({"Copying File /w/Docs/a.txt : denied", "Copying File /w/Docs/b.txt : denied"}, Form.TextBox2.Lines.Where(Function(l) l <> ""))
        Assert.Equal("Some files were not copied to the Mirror.", Form.NotifyIcon1.BalloonTipTitle)
        ' In stage two each error is listed, but the process keeps running and the stage stays 2.
        Assert.False(copy.HasExited)
        Assert.Equal(2, CInt(Field("SeqCounter")))
    End Sub
End Class
