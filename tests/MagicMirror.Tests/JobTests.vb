Imports Microsoft.Win32

''' <summary>One test a job of shared/jobs.md.</summary>
Public Class JobTests
    Inherits Harness

    <Fact>
    Sub StartOnNewSettingsCreatesThemAndShowsTheWindow()
        ' The exe itself, on an X server of its own, so that My.Application shows Form1 as the
        ' first form of its process and no window of another test is counted.
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MagicMirror.exe")
        ' The shell runs the program in the background, sleeps 10 seconds, prints the ids of
        ' visible windows titled exactly Magic Mirror Sync and then kills the program through $!.
        Dim run As New ProcessStartInfo("xvfb-run", "-a sh -c ""mono '" & exe & "' & sleep 10; xdotool search --onlyvisible --name '^Magic Mirror Sync$'; kill $!""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' The child keeps its settings in this test's new Root, so it finds none there and Ini can
        ' read what it made.
        run.EnvironmentVariables("XDG_CONFIG_HOME") = Path.Combine(Root, "config")
        ' ReadToEnd returns once the shell exits, and any printed id means the form was shown.
        Dim windows As String = Process.Start(run).StandardOutput.ReadToEnd()
        Assert.NotEqual("", windows.Trim())
        ' Starting without settings must leave both files present and empty.
        Assert.Equal("", Ini("folders.ini"))
        Assert.Equal("", Ini("mirror.ini"))
    End Sub

    <Fact>
    Sub StartLoadsSavedSettings()
        Dim docs = Folder("Docs"), pics = Folder("Pics"), mirror = Folder("M")
        WriteSettings(mirror, docs, pics)
        Start()
        Assert.Equal({docs, pics}, Form.ListBox1.Items.Cast(Of String)())
        Assert.Equal(mirror, Form.TextBox1.Text)
        ' SeqCounter holds the stage that Output sets, and loading saved settings must move it off
        ' stage 0 without any click.
        Assert.NotEqual(0, CInt(Field("SeqCounter")))
    End Sub

    <Fact>
    Sub AddTakesTheChosenFolderOnce()
        Start()
        Dim docs = Folder("Docs")
        Answering(Sub() Form.btnAdd.PerformClick(), docs)
        ' Picking the same folder twice must not add a duplicate.
        Answering(Sub() Form.btnAdd.PerformClick(), docs)
        Assert.Equal({docs}, Form.ListBox1.Items.Cast(Of String)())
    End Sub

    <Fact>
    Sub RemoveTakesEverySelectedFolder()
        Start()
        Form.ListBox1.Items.AddRange({"/a", "/b", "/c"})
        Form.ListBox1.SetSelected(0, True)
        Form.ListBox1.SetSelected(2, True)
        ' Items 0 and 2 go in one click, which leaves only the middle one.
        Form.btnRemove.PerformClick()
        Assert.Equal({"/b"}, Form.ListBox1.Items.Cast(Of String)())
    End Sub

    <Fact>
    Sub SelectPutsTheChosenFolderInTheMirrorBox()
        Start()
        Dim mirror = Folder("M")
        Answering(Sub() Form.btnAddMir.PerformClick(), mirror)
        Assert.Equal(mirror, Form.TextBox1.Text)
    End Sub

    <Fact>
    Sub SaveWritesFoldersAndMirror()
        Start()
        Form.ListBox1.Items.AddRange({"/w/Docs", "/w/Pics"})
        Form.TextBox1.Text = "/m"
        ' No message box may appear, and each saved line, the last included, ends with a newline.
        Answering(Sub() Form.btnSave.PerformClick())
        Assert.Empty(Messages)
        Assert.Equal("/w/Docs" & Environment.NewLine & "/w/Pics" & Environment.NewLine, Ini("folders.ini"))
        Assert.Equal("/m" & Environment.NewLine, Ini("mirror.ini"))
    End Sub

    <Fact>
    Sub StartWithWindowsWritesAndDeletesTheRunValue()
        Start()
        Form.ListBox1.Items.Add("/w/Docs")
        Form.TextBox1.Text = "/m"
        ' Reads the MMirror value of the current user's Run key, which the Harness constructor
        ' leaves empty before each test.
        Dim run As Func(Of Object) = Function() Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run").GetValue("MMirror")

        Form.CheckBox1.Checked = True
        Form.btnSave.PerformClick()
        ' Once backslashes are turned into separators, the whole value must be exactly this path.
        Assert.Equal(Path.DirectorySeparatorChar & "MMirror" & Path.DirectorySeparatorChar & "MagicMirror.exe", CStr(run()).Replace("\"c, Path.DirectorySeparatorChar))
        Form.CheckBox1.Checked = False
        ' Restore takes the box from the Run value, so the unchecking just before it must be
        ' undone.
        Form.btnRestore.PerformClick()
        Assert.True(Form.CheckBox1.Checked)

        Form.CheckBox1.Checked = False
        Form.btnSave.PerformClick()
        ' Saving with the box cleared deletes the value, and Restore then clears the box.
        Assert.Null(run())
        Form.CheckBox1.Checked = True
        Form.btnRestore.PerformClick()
        Assert.False(Form.CheckBox1.Checked)
    End Sub

    <Fact>
    Sub RestoreReloadsTheSavedSettings()
        Start()
        ' The settings are written after Start, so Restore must read the files again rather than
        ' keep what loading saw.
        WriteSettings("/m", "/w/Docs", "/w/Pics")
        Form.ListBox1.Items.Add("/other")
        Form.TextBox1.Text = "/elsewhere"
        Form.btnRestore.PerformClick()
        Assert.Equal({"/w/Docs", "/w/Pics"}, Form.ListBox1.Items.Cast(Of String)())
        Assert.Equal("/m", Form.TextBox1.Text)
    End Sub

    <Fact>
    Sub SyncRunsTheThreeStagesUntilStopped()
        Dim docs = Folder("Work/Docs"), pics = Folder("Work/Pics"), mirror = Folder("M")
        Directory.CreateDirectory(Path.Combine(docs, "sub"))
        File.WriteAllText(Path.Combine(docs, "sub", "grüße.txt"), "local")
        File.WriteAllText(Path.Combine(docs, "n.txt"), "old local")
        ' Here n.txt is older than its mirror copy, so the stage copying from the mirror must
        ' overwrite it, while grüße.txt checks that a non-ASCII name reaches TextBox3 intact.
        File.SetLastWriteTimeUtc(Path.Combine(docs, "n.txt"), New Date(2020, 1, 1))
        File.WriteAllText(Path.Combine(pics, "p.txt"), "picture")
        Directory.CreateDirectory(Path.Combine(mirror, "Docs"))
        File.WriteAllText(Path.Combine(mirror, "Docs", "n.txt"), "newer in the mirror")
        Start()
        Form.ListBox1.Items.AddRange({docs, pics})
        Form.TextBox1.Text = mirror

        Form.btnStart.PerformClick()
        Assert.Equal("Stop", Form.btnStart.Text)
        Assert.True(WaitFor(Function() Form.msgLabel.Text.StartsWith("Your data is synchronized") AndAlso Form.TextBox3.Text.Contains("grüße.txt")))
        Assert.Equal("newer in the mirror", File.ReadAllText(Path.Combine(docs, "n.txt")))
        Assert.Equal("local", File.ReadAllText(Path.Combine(mirror, "Docs", "sub", "grüße.txt")))
        Assert.Equal("picture", File.ReadAllText(Path.Combine(mirror, "Pics", "p.txt")))

        ' Stage 3 keeps mirroring what changes afterwards, deletions included.
        File.WriteAllText(Path.Combine(pics, "late.txt"), "late")
        File.Delete(Path.Combine(pics, "p.txt"))
        ' The mirror copy of Pics must gain late.txt and lose p.txt, so the last stage purges as
        ' well as copies.
        Assert.True(WaitFor(Function() File.Exists(Path.Combine(mirror, "Pics", "late.txt")) AndAlso Not File.Exists(Path.Combine(mirror, "Pics", "p.txt"))))

        ' ToList copies the list before Stop, so each process can still be awaited for 5 seconds
        ' even if Stop empties the list.
        Dim copies = CType(Form.MyListProcess, List(Of Process)).ToList()
        Form.btnStart.PerformClick()
        Assert.Equal("Start", Form.btnStart.Text)
        Assert.All(copies, Sub(p) Assert.True(p.WaitForExit(5000)))
        Assert.True(WaitFor(Function() Form.msgLabel.Text = "MMirror service is not running"))
    End Sub

    <Fact>
    Sub ClosingGoesToTheTrayAndOpenShowsAgain()
        Start()
        ' Closing must hide the form to the tray rather than dispose it, and Open brings it back
        ' into the taskbar at normal size.
        Form.Close()
        Assert.False(Form.IsDisposed)
        Assert.False(Form.ShowInTaskbar)
        Form.OpenToolStripMenuItem.PerformClick()
        Assert.True(Form.Visible)
        Assert.True(Form.ShowInTaskbar)
        Assert.Equal(FormWindowState.Normal, Form.WindowState)
    End Sub
End Class
