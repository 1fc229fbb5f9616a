' Keeps a set of local folders and one mirror folder in step by running hidden robocopy processes,
' with the window living mainly in the notification area. Settings are two text files, folders.ini
' with one source folder per line and mirror.ini whose first line is the mirror root, plus an
' optional Run registry value for start at logon. A sync runs in three stages chained through
' SeqCounter and ProcessCounter: DoSync copies newer files from the mirror into each local folder,
' DoMir mirrors each local folder onto the mirror, and DoMirMon keeps mirroring with robocopy's
' monitor switch. Each robocopy output line is marshalled to the UI thread and parsed in
' Sync_Output for status, progress, file names and errors. MyStrings must run before Restore, Save
' or any stage, since it fills the robocopy and settings paths they read.
Imports System.IO
Imports Microsoft.Win32

Public Class Form1
    ''' <summary>
    ''' Redirected robocopy output is decoded with the OEM code page of the current UI culture, the
    ''' code page console programs write in, so non-ASCII file names reach the labels and text boxes
    ''' intact.
    ''' </summary>
    Dim oemEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(System.Globalization.CultureInfo.CurrentUICulture.TextInfo.OEMCodePage)

    ''' <summary>
    ''' Path of folders.ini, set by MyStrings; each line is one local folder to sync.
    ''' </summary>
    Dim srceFile As String = ""
    ''' <summary>
    ''' Path of mirror.ini, set by MyStrings; only its first line, the mirror root, is read.
    ''' </summary>
    Dim destFile As String = ""
    ''' <summary>
    ''' Source folder of the copy being started; the stage loops overwrite it for each line, so it
    ''' only holds the last folder read.
    ''' </summary>
    Dim srce As String = ""
    ''' <summary>
    ''' Mirror root read from destFile at the start of each stage, not from TextBox1, so unsaved
    ''' edits in the form are never used.
    ''' </summary>
    Dim dest As String = ""

    ''' <summary>
    ''' Stage 1 switches: /E with /XO copies subfolders but skips files older than the target, so
    ''' only newer mirror files replace local ones.
    ''' </summary>
    Dim param As String = "/XJ /E /XO /XA:SHT /COPY:DAT /R:10 /W:1 /MT:16 /NS /NJH"
    ''' <summary>
    ''' Stage 2 switches: /MIR makes the target match the source, deleting files that exist only in
    ''' the mirror subfolder.
    ''' </summary>
    Dim MirParam As String = "/XJ /MIR /XO /XA:SHT /COPY:DAT /R:10 /W:1 /MT:16 /NS /NJH"
    ''' <summary>
    ''' Stage 3 switches: as stage 2, plus /MON:1, which keeps robocopy running and repeats the copy
    ''' after changes, so these processes do not end by themselves.
    ''' </summary>
    Dim MonParam As String = "/XJ /MIR /XO /XA:SHT /COPY:DAT /R:10 /W:1 /MT:16 /MON:1 /NS /NJH"

    Dim robocopyArgs As String = ""

    ''' <summary>
    ''' Full path of robocopy.exe chosen by MyStrings; an empty value makes every Process.Start fail
    ''' inside the stages' empty Catch blocks.
    ''' </summary>
    Dim robocopy As String = ""

    Dim MMirData As String = ""
    Dim MMirSettings As String = ""
    ''' <summary>
    ''' Live robocopy processes of the current stage plus one hold taken by DoSync or DoMir while
    ''' their loop runs; changed only through Interlocked because Exited arrives on thread-pool
    ''' threads.
    ''' </summary>
    Dim ProcessCounter As Integer = 0
    ''' <summary>
    ''' Current stage: 0 stopped, 1 DoSync, 2 DoMir, 3 DoMirMon. MyProcess_Exited reads it to pick
    ''' the next stage and Sync_Output to pick the status shown.
    ''' </summary>
    Dim SeqCounter As Integer = 0

    ''' <summary>
    ''' Name of the value under the user's Run key; Restore reads it to set CheckBox1 and Save
    ''' writes or deletes it.
    ''' </summary>
    Dim applicationName As String = "MMirror"
    Dim applicationPath As String = "C:\users\evnotia\desktop\MagicMirror.exe"
    Dim RunStart As String = ""

    ''' <summary>
    ''' Counts ERROR lines seen in stages 1 and 2; nothing here sets it back, so the balloon shows
    ''' only for the first such line since the program started.
    ''' </summary>
    Dim ErrCounter As Integer = 0

    Dim MyProcess As Process

    Delegate Sub InvokeWithString(ByVal text As String)
    Private dirName As String

    ''' <summary>
    ''' Every process started by any stage since the last StopProcess, so stopping also kills the
    ''' long-running stage 3 monitors.
    ''' </summary>
    Public MyListProcess = New List(Of Process)

    ''' <summary>
    ''' Sets the robocopy switches and locates robocopy, then makes sure the settings folder and
    ''' both ini files exist, so the StreamReaders in Restore and the stages find a file even on
    ''' first run.
    ''' </summary>
    Sub MyStrings()
        ' Version 6.1 and later keep /MT:16 and /NS; older systems get the same switch sets
        ' without those two.
        If Environment.OSVersion.Version < New Version(6, 1) Then
            param = "/XJ /E /XO /XA:SHT /COPY:DAT /R:10 /W:1 /NJH"
            MirParam = "/XJ /XO /XA:SHT /MIR /COPY:DAT /R:10 /W:1 /NJH"
            MonParam = "/XJ /MIR /XO /XA:SHT /COPY:DAT /R:10 /W:1 /MON:1 /NJH"
        End If

        ' The SysWOW64 copy is tried before System32, then a copy shipped under Program
        ' Files\MMirror.
        If IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\sysWOW64\robocopy.exe") Then
            robocopy = Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\sysWOW64\robocopy.exe"
        ElseIf IO.File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\system32\robocopy.exe") Then
            robocopy = Environment.GetFolderPath(Environment.SpecialFolder.Windows) & "\system32\robocopy.exe"
        Else
            ' Only this fallback path has its backslashes turned into the platform's separator, so
            ' under Mono on Linux it becomes a slash path.
            robocopy = (Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\MMirror\robocopy.exe").Replace("\"c, Path.DirectorySeparatorChar)
        End If

        ' This Program Files path replaces the field's initial value and is what Save writes to
        ' the Run key.
        applicationPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) & "\MMirror\MagicMirror.exe"
        If IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMirror") Then
            MMirData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMirror"
        Else
            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMirror")
            MMirData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMirror"
        End If
        If IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMirror\settings") Then
            MMirSettings = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMirror\settings"
        Else
            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMirror\settings")
            MMirSettings = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMirror\settings"
        End If

        ' CreateText followed by Close leaves an empty file, which Restore reads as no folders and
        ' no mirror.
        If IO.File.Exists(MMirSettings & "\folders.ini") Then
            srceFile = MMirSettings & "\folders.ini"
        Else
            Dim iniWriter = IO.File.CreateText(MMirSettings & "\folders.ini")
            iniWriter.Flush()
            iniWriter.Close()
            srceFile = MMirSettings & "\folders.ini"
        End If

        If IO.File.Exists(MMirSettings & "\mirror.ini") Then
            destFile = MMirSettings & "\mirror.ini"
        Else
            Dim iniWriter = IO.File.CreateText(MMirSettings & "\mirror.ini")
            iniWriter.Flush()
            iniWriter.Close()
            destFile = MMirSettings & "\mirror.ini"
        End If

    End Sub

    ''' <summary>
    ''' Hides the window to the tray, loads settings and starts stage 1 at once, so a configured
    ''' sync begins at every launch without user action.
    ''' </summary>
    Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Under Mono a handle recreated while Load runs raises Load again, so that call returns.
        Static loading As Boolean
        If loading Then Exit Sub
        loading = True
        Me.ShowInTaskbar = False
        Me.WindowState = FormWindowState.Minimized
        NotifyIcon1.Visible = True

        ' MyStrings must come first: Restore and DoSync open srceFile and destFile, which are
        ' empty strings until it runs.
        MyStrings()
        Restore()

        Label3.Visible = False
        ProgressBar1.Visible = False
        ' DoSync sleeps five seconds on the UI thread before starting, so the form stays
        ' unresponsive for that time during load.
        DoSync()

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged

    End Sub

    Public Sub TabPage1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabSettings.Click

    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged

    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged

    End Sub

    Private Sub FolderBrowserDialog1_HelpRequest(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FolderBrowserDialog1.HelpRequest

    End Sub

    Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
        ' The selected items are taken first, because Mono clears the selection when an item is
        ' removed.
        For Each item In ListBox1.SelectedItems.Cast(Of Object)().ToList()
            ListBox1.Items.Remove(item)
        Next

    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' A folder already in the list is ignored, so folders.ini never receives the same path
        ' twice from this button.
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            If Not ListBox1.Items.Contains(FolderBrowserDialog1.SelectedPath) Then
                ListBox1.Items.Add(FolderBrowserDialog1.SelectedPath)
            Else
                Exit Sub
            End If
        End If


    End Sub

    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Restore()
    End Sub

    Private Sub btnAddMir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddMir.Click
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = FolderBrowserDialog1.SelectedPath
        End If

    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Save()
    End Sub

    ''' <summary>
    ''' The button caption doubles as the run state; Sync_Output also sets it to Stop or Start as
    ''' stages report output.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        If btnStart.Text = "Start" Then
            ' Save stops running copies first, so a failed validation leaves everything stopped
            ' and the caption at Start.
            If Not Save() Then Exit Sub
            DoSync()
            btnStart.Text = "Stop"
        ElseIf btnStart.Text = "Stop" Then
            StopProcess()
            btnStart.Text = "Start"
        Else

        End If
    End Sub

    ''' <summary>
    ''' Refills ListBox1 and TextBox1 from the ini files and CheckBox1 from the Run key, discarding
    ''' unsaved edits; an empty mirror.ini brings the window up so a mirror can be chosen.
    ''' </summary>
    Private Sub Restore()
        Dim srces As New IO.StreamReader(srceFile)
        Dim dests As New IO.StreamReader(destFile)

        ListBox1.Items.Clear()
        TextBox1.Text = ""

        While srces.Peek > -1
            ListBox1.Items.Add(srces.ReadLine)
            If ListBox1.Items.Count <= 0 Then
                Try
                    Me.Show()
                    Me.WindowState = FormWindowState.Normal
                    Me.ShowInTaskbar = True
                Catch ex As Exception

                End Try

            End If
        End While
        srces.Close()

        ' ReadLine returns Nothing on an empty file, which the TextBox shows as an empty string,
        ' so the test below catches a missing mirror.
        TextBox1.Text = dests.ReadLine

        If TextBox1.Text = "" Then
            Try
                Me.Show()
                Me.WindowState = FormWindowState.Normal
                Me.ShowInTaskbar = True
            Catch ex As Exception

            End Try

        End If

        dests.Close()

        Dim RunKeyReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)

        ' GetValue returns Nothing when the value is absent; in VB Nothing compares equal to "",
        ' so CheckBox1 ends unchecked in that case.
        RunStart = RunKeyReg.GetValue(applicationName)

        If Not RunStart = "" Then
            CheckBox1.Checked = True
        Else
            CheckBox1.Checked = False
        End If

        RunKeyReg.Close()

    End Sub

    ''' <summary>
    ''' Validates the form, writes both ini files and sets or removes the Run value; returns False
    ''' without writing the mirror when validation fails.
    ''' </summary>
    Function Save() As Boolean

        StopProcess()

        If ListBox1.Items.Count <= 0 Then
            MsgBox("You need add at least one folder to Sync")
            Return False
        End If

        For I = 0 To ListBox1.Items.Count - 1
            Dim TestStr As String = ListBox1.Items.Item(I)
            Dim TestStrInfo As New DirectoryInfo(TestStr)
            Dim TestStrInfoName As String
            TestStrInfoName = TestStrInfo.Name
            ' This rejects a folder that would land inside itself. For example, with mirror "D:\M"
            ' and folder "D:\M\Docs", the target "D:\M\Docs" lies in the folder. With mirror
            ' "C:\Work\M" and folder "C:\Work", the target "C:\Work\M\Work" lies in "C:\Work", but
            ' with mirror "C:\Workspace\M" it does not.
            If InStr((TextBox1.Text & "\" & TestStrInfoName & "\").Replace("\"c, Path.DirectorySeparatorChar), TestStr.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar) = 1 Then
                MsgBox("Cannot point Mirror to itself")
                Return False
            End If
        Next

        ' folders.ini is rewritten before the mirror check below, so the folder list is saved even
        ' when Save then returns False for an empty mirror.
        Dim iniWriter As New IO.StreamWriter(srceFile)

        For I = 0 To ListBox1.Items.Count - 1
            iniWriter.WriteLine(ListBox1.Items.Item(I))
        Next
        iniWriter.Close()


        If TextBox1.Text = "" Then
            MsgBox("You need select your Mirror location")
            Return False
        End If

        iniWriter = New IO.StreamWriter(destFile)
        iniWriter.WriteLine(TextBox1.Text)
        iniWriter.Close()

        ' When checked, Windows starts applicationPath at logon; DeleteValue with False does not
        ' throw when the value is already absent.
        If CheckBox1.Checked Then
            Dim RunKeyReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            ' Then I open a key with permissions
            RunKeyReg.SetValue(applicationName, applicationPath)
            RunKeyReg.Close()
        Else
            Dim RunKeyReg = Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            ' Then I open a key with permissions
            RunKeyReg.DeleteValue(applicationName, False)
            RunKeyReg.Close()
        End If

        Return True

    End Function


    ''' <summary>
    ''' Stage 1: for each local folder, copies newer files from its mirror subfolder into it.
    ''' Returns early, after Restore, if the mirror is unset or a folder line is blank.
    ''' </summary>
    Sub DoSync()
        SeqCounter = 1

        System.Threading.Thread.Sleep(5000)

        Dim srces As New IO.StreamReader(srceFile)
        Dim dests As New IO.StreamReader(destFile)

        dest = dests.ReadLine
        ' An empty or missing first line means no mirror; Restore then shows the window so one can
        ' be set.
        If dest = "" Then
            dests.Close()
            srces.Close()
            Restore()

            Exit Sub
        End If
        dests.Close()
        ' The loop holds a count of its own until every copy is started, so a copy that ends
        ' before the rest are started cannot bring the count to zero and start the next stage.
        Threading.Interlocked.Increment(ProcessCounter)
        While srces.Peek > -1
            srce = srces.ReadLine
            ' Releasing the hold without calling MyProcess_Exited means stage 2 starts only if
            ' copies already running bring the count to zero as they end; with none started,
            ' nothing follows.
            If srce = "" Then
                srces.Close()
                Threading.Interlocked.Decrement(ProcessCounter)
                Restore()
                Exit Sub
            End If

            ' The mirror subfolder takes the folder's last path part, e.g. "C:\Users\A\Docs" with
            ' mirror "D:\M" maps to "D:\M\Docs".
            dirName = New System.IO.DirectoryInfo(srce).Name

            ' A failure to create the subfolder is only shown; the copy for that folder is still
            ' attempted.
            If Not System.IO.Directory.Exists(dest & "\" & dirName) Then
                Try
                    System.IO.Directory.CreateDirectory(dest & "\" & dirName)
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try

            End If

            ' Mirror subfolder first, local folder second, so this stage copies from the mirror to
            ' the computer, e.g. "D:\M\Docs" "C:\Users\A\Docs" followed by the switches.
            robocopyArgs = " """ & dest & "\" & dirName & """ """ & srce & """ " & param
            Try
                MyProcess = New Process()
                ' Needed for the Exited event, which drives the count and the move to the next
                ' stage.
                MyProcess.EnableRaisingEvents = True
                With MyProcess.StartInfo
                    .FileName = robocopy
                    .Arguments = robocopyArgs
                    .UseShellExecute = False
                    .CreateNoWindow = True
                    .RedirectStandardInput = True
                    .RedirectStandardOutput = True
                    .RedirectStandardError = True
                    .WindowStyle = ProcessWindowStyle.Hidden
                    .StandardOutputEncoding = oemEncoding
                    .StandardErrorEncoding = oemEncoding
                End With
                AddHandler MyProcess.OutputDataReceived, AddressOf Async_Data_Received
                AddHandler MyProcess.Exited, AddressOf MyProcess_Exited
                'collect into a global process list
                MyListProcess.Add(MyProcess)
                ' The count rises before Start, so a process that ends at once cannot take the
                ' count below the loop's hold.
                Threading.Interlocked.Increment(ProcessCounter)
                MyProcess.Start()
                MyProcess.BeginOutputReadLine()
                MyProcess.BeginErrorReadLine()

            Catch ex As Exception

            End Try
        End While
        srces.Close()
        ' Gives up the loop's hold. With three folders the count peaks at 4; if all three copies
        ' have already ended this call brings it to 0 and runs DoMir here, otherwise the last copy
        ' to end does so on its own thread.
        MyProcess_Exited(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Stage 2: mirrors each local folder onto its mirror subfolder. It runs after stage 1 so that
    ''' newer mirror files already reached the computer before /MIR deletes whatever exists only in
    ''' the mirror.
    ''' </summary>
    Sub DoMir()
        SeqCounter = 2
        Dim srces As New IO.StreamReader(srceFile)
        Dim dests As New IO.StreamReader(destFile)

        dest = dests.ReadLine


        dests.Close()
        ' As in DoSync, the loop holds a count of its own until every copy is started.
        Threading.Interlocked.Increment(ProcessCounter)

        While srces.Peek > -1
            srce = srces.ReadLine

            dirName = New System.IO.DirectoryInfo(srce).Name

            ' Source and target are reversed from stage 1: local folder first, mirror subfolder
            ' second.
            robocopyArgs = " """ & srce & """ """ & dest & "\" & dirName & """ " & MirParam
            Try
                MyProcess = New Process()
                MyProcess.EnableRaisingEvents = True
                With MyProcess.StartInfo
                    .FileName = robocopy
                    .Arguments = robocopyArgs
                    .UseShellExecute = False
                    .CreateNoWindow = True
                    .RedirectStandardInput = True
                    .RedirectStandardOutput = True
                    .RedirectStandardError = True
                    .WindowStyle = ProcessWindowStyle.Hidden
                    .StandardOutputEncoding = oemEncoding
                    .StandardErrorEncoding = oemEncoding
                End With
                AddHandler MyProcess.OutputDataReceived, AddressOf Async_Data_Received
                AddHandler MyProcess.Exited, AddressOf MyProcess_Exited
                'collect into a global process list
                MyListProcess.Add(MyProcess)
                Threading.Interlocked.Increment(ProcessCounter)
                MyProcess.Start()
                MyProcess.BeginOutputReadLine()
                MyProcess.BeginErrorReadLine()
            Catch ex As Exception

            End Try
        End While
        srces.Close()
        ' As in DoSync, releases the hold; at zero, MyProcess_Exited moves on to DoMirMon.
        MyProcess_Exited(Nothing, EventArgs.Empty)
    End Sub


    ''' <summary>
    ''' Stage 3: starts one monitoring robocopy per folder. It takes no hold, since the stage has no
    ''' successor to guard.
    ''' </summary>
    Sub DoMirMon()

        SeqCounter = 3
        Dim srces As New IO.StreamReader(srceFile)
        Dim dests As New IO.StreamReader(destFile)

        dest = dests.ReadLine


        dests.Close()

        While srces.Peek > -1
            srce = srces.ReadLine

            dirName = New System.IO.DirectoryInfo(srce).Name

            ' Same direction as stage 2, with MonParam so each process stays running and keeps the
            ' mirror updated.
            robocopyArgs = " """ & srce & """ """ & dest & "\" & dirName & """ " & MonParam
            Try
                MyProcess = New Process()

                MyProcess.EnableRaisingEvents = True
                With MyProcess.StartInfo
                    .FileName = robocopy
                    .Arguments = robocopyArgs
                    .UseShellExecute = False
                    .CreateNoWindow = True
                    .RedirectStandardInput = True
                    .RedirectStandardOutput = True
                    .RedirectStandardError = True
                    .WindowStyle = ProcessWindowStyle.Hidden
                    .StandardOutputEncoding = oemEncoding
                    .StandardErrorEncoding = oemEncoding
                End With
                AddHandler MyProcess.OutputDataReceived, AddressOf Async_Data_Received
                AddHandler MyProcess.Exited, AddressOf MyProcess_Exited
                'collect into a global process list
                MyListProcess.Add(MyProcess)
                Threading.Interlocked.Increment(ProcessCounter)
                MyProcess.Start()
                MyProcess.BeginOutputReadLine()
                MyProcess.BeginErrorReadLine()

            Catch ex As Exception

            End Try
        End While
        srces.Close()
    End Sub

    ''' <summary>
    ''' This is raised on a thread-pool thread, and called once more by DoSync and DoMir when they
    ''' have started every copy. When the count reaches zero, it starts the next stage, so the order
    ''' is 1 → 2 → 3. Stage 3 has no successor.
    ''' </summary>
    Private Sub MyProcess_Exited(ByVal sender As Object, ByVal e As EventArgs)
        ' Interlocked.Decrement returns the new value to exactly one caller, so only one caller
        ' sees zero and each stage starts its successor at most once.
        If Threading.Interlocked.Decrement(ProcessCounter) = 0 Then
            Select Case SeqCounter
                Case 1 'Mirror is copied to local computer, copy to Mirror now
                    DoMir()
                Case 2
                    DoMirMon()
                Case 3

            End Select

        End If
    End Sub


    ''' <summary>
    ''' This kills every process started since the last stop, then clears the list. Already-exited
    ''' ones are skipped. SeqCounter is set to 0 first, so a killed copy's Exited starts no next
    ''' stage, and Sync_Output shows the paused state. If a Kill throws, the rest are skipped and
    ''' stay listed.
    ''' </summary>
    Sub StopProcess()
        Try
            SeqCounter = 0
            ' SeqCounter is already 0 here, so the Exited events raised by these kills start
            ' nothing.
            For Each MyProcess In MyListProcess
                'check to see if the program hasn't already terminated
                If MyProcess.HasExited = False Then MyProcess.Kill()
            Next
            MyListProcess.Clear()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Raised on a reader thread for each line of standard output; e.Data is Nothing once the
    ''' stream ends.
    ''' </summary>
    Private Sub Async_Data_Received(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
        Try
            ' yikes, gotta get the data back over to the main thread!!!
            Invoke(New InvokeWithString(AddressOf Sync_Output), New Object() {e.Data})
        Catch ex As Exception
            ' too many things going on to deal with exceptions.  Usually happens when user closes the form.
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. It updates the status for the current stage, then treats the line as
    ''' a progress percentage or a file name; lines from all running copies arrive interleaved.
    ''' </summary>
    Private Sub Sync_Output(ByVal text As String)
        Dim msgText As String = ""
        Dim filename As String = ""

        If SeqCounter = 0 Then
            msgLabel.Text = "MMirror service is not running"
            btnStart.Text = "Start"
            Label3.Visible = False
            ProgressBar1.Visible = False

            PictureBox1.Image = My.Resources.paused
            NotifyIcon1.Text = "MMirror service is not running"
            NotifyIcon1.Icon = My.Resources.paused_icon

        End If

        If SeqCounter > 0 Then
            btnStart.Text = "Stop"
        End If

        If SeqCounter = 1 Then
            msgLabel.Text = "Synchronizing Computer" & vbCrLf & vbCrLf & vbCrLf & vbCrLf _
                          & "You can close this window, MMirror continues working in a background"
            PictureBox1.Image = My.Resources.download
            NotifyIcon1.Text = "Synchronizing Computer"
            NotifyIcon1.Icon = My.Resources.download_icon

            ' A Nothing line makes Contains throw and lands in the empty Catch; the progress code
            ' below checks for Nothing itself.
            Try
                If text.Contains("ERROR") Then
                    msgText = text.Replace("ERROR", "")
                    msgText = msgText.Trim
                    ErrCounter = ErrCounter + 1

                    TextBox2.AppendText(msgText & System.Environment.NewLine)
                    TextBox2.ScrollToCaret()

                    ' In stage 1 the first error stops every copy and returns, so stages 2 and 3
                    ' never start and this line is not parsed for progress.
                    If ErrCounter = 1 Then

                        NotifyIcon1.Icon = System.Drawing.SystemIcons.Exclamation
                        NotifyIcon1.BalloonTipTitle = "Some files were not copied from the Mirror."
                        NotifyIcon1.BalloonTipText = "Process terminated. Check Progress Tab and restart the program."
                        NotifyIcon1.BalloonTipIcon = ToolTipIcon.Error
                        NotifyIcon1.ShowBalloonTip(30000)
                        StopProcess()

                        Exit Sub


                    End If
                End If
            Catch

            End Try
        End If

        ' Stage 2 errors are listed and the first one raises a balloon, but the copies keep
        ' running.
        If SeqCounter = 2 Then
            msgLabel.Text = "Synchronizing Mirror" & vbCrLf & vbCrLf & vbCrLf & vbCrLf _
                          & "You can close this window, MMirror continues working in a background"
            PictureBox1.Image = My.Resources.upload
            NotifyIcon1.Text = "Synchronizing Mirror"
            NotifyIcon1.Icon = My.Resources.upload_icon
            Try
                If text.Contains("ERROR") Then
                    msgText = text.Replace("ERROR", "")
                    msgText = msgText.Trim
                    ErrCounter = ErrCounter + 1

                    TextBox2.AppendText(msgText & System.Environment.NewLine)
                    TextBox2.ScrollToCaret()

                    ' Unlike stage 1, no StopProcess here, so the chain still reaches stage 3.
                    If ErrCounter = 1 Then

                        NotifyIcon1.Icon = System.Drawing.SystemIcons.Exclamation
                        NotifyIcon1.BalloonTipTitle = "Some files were not copied to the Mirror."
                        NotifyIcon1.BalloonTipText = "Check Progress Tab."
                        NotifyIcon1.BalloonTipIcon = ToolTipIcon.Error
                        NotifyIcon1.ShowBalloonTip(30000)

                    End If
                End If
            Catch

            End Try
        End If

        ' The bar and label are hidden here, but the steps below can show them again for a line
        ' carrying a percentage or a file keyword.
        If SeqCounter = 3 Then
            msgLabel.Text = "Your data is synchronized" & vbCrLf & vbCrLf _
                          & "MMirror is monitoring your computer" & vbCrLf & vbCrLf _
                          & "You can close this window, MMirror continues working in a background"
            Label3.Visible = False
            ProgressBar1.Visible = False
            PictureBox1.Image = My.Resources.sync
            NotifyIcon1.Text = "Monitoring"
            NotifyIcon1.Icon = My.Resources.sync_icon

        End If

        ' The bar is reset for every line, so it only shows a value while percentage lines are
        ' arriving.
        SetProgressBar1(0)

        If Not text Is Nothing Then
            ProgressBar1.Visible = True
            If text.Contains("%") Then
                ' The text before the first % is parsed, e.g. " 45.5%" gives 45.5, which
                ' Convert.ToInt32 rounds to even, giving 46; an unparsable part leaves 0.
                Dim parts() As String = text.Split("%"c)

                Dim percent As Double = 0
                Double.TryParse(parts(0), percent)

                SetProgressBar1(Convert.ToInt32(percent))
            Else
                ProgressBar1.Visible = False
            End If

            ' The keyword is removed and the rest trimmed, so "  New File   report.txt" becomes
            ' "report.txt"; when a line holds several keywords, the last match decides the name
            ' shown.
            If text.Contains("New File") Then
                Label3.Visible = True
                filename = text.Replace("New File", "")
                filename = filename.Trim

                Label3.Text = filename
            End If

            If text.Contains("Newer") Then
                Label3.Visible = True
                filename = text.Replace("Newer", "")
                filename = filename.Trim

                Label3.Text = filename
            End If

            If text.Contains("Changed") Then
                Label3.Visible = True
                filename = text.Replace("Changed", "")
                filename = filename.Trim

                Label3.Text = filename
            End If

        End If

        ' Every named file is also appended to TextBox3 as a running log.
        If Not filename = "" Then
            TextBox3.AppendText(filename & System.Environment.NewLine)
            TextBox3.ScrollToCaret()
        End If

    End Sub

    Private Sub h2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles h2.Click

    End Sub

    Private Sub Label1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label1.Click

    End Sub

    Delegate Sub SetProgressBar1Callback(ByVal value As Integer)

    ''' <summary>
    ''' Sync_Output already runs on the UI thread, so there the value is set directly; from another
    ''' thread it is posted with BeginInvoke and the call returns without waiting.
    ''' </summary>
    Private Sub SetProgressBar1(ByVal [progress] As Integer)

        ' InvokeRequired required compares the thread ID of the
        ' calling thread to the thread ID of the creating thread.
        ' If these threads are different, it returns true.
        If Me.ProgressBar1.InvokeRequired Then
            Dim d As New SetProgressBar1Callback(AddressOf SetProgressBar1)
            Me.BeginInvoke(d, New Object() {[progress]})
        Else
            Me.ProgressBar1.Value = [progress]
        End If
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.TextChanged

    End Sub

    Private Sub Label3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ProgressBar1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressBar1.Click

    End Sub

    Private Sub Label3_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label3.Click
    End Sub

    Private Sub msgLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles msgLabel.Click

    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        PictureBox1.Image = My.Resources.sync_sq
    End Sub

    ''' <summary>
    ''' Closing only hides the window, with the copies still running; only a Windows shutdown kills
    ''' them, removes the tray icon and ends the program.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        e.Cancel = True
        Me.ShowInTaskbar = False
        Me.WindowState = FormWindowState.Minimized
        If e.CloseReason = CloseReason.WindowsShutDown Then
            e.Cancel = True
            StopProcess()
            NotifyIcon1.Dispose()
            Environment.Exit(0)
        End If
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Try
            ' Hiding a minimized window leaves the tray icon as the only way back to it.
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Minimized
                Me.Hide()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub NotifyIcon1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Try
            Me.Show()
            Me.WindowState = FormWindowState.Normal
            Me.ShowInTaskbar = True
            ' Under Mono a window that a window manager minimized comes back only when activated.
            Me.Activate()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Try
            Me.Show()
            Me.WindowState = FormWindowState.Normal
            Me.ShowInTaskbar = True
            ' Under Mono a window that a window manager minimized comes back only when activated.
            Me.Activate()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click

        ' Kills every listed robocopy, including the stage 3 monitors, which would otherwise keep
        ' running after exit; disposing the icon removes it from the tray at once.
        StopProcess()
        NotifyIcon1.Dispose()
        Environment.Exit(0)
        End
    End Sub

    Private Sub ContextMenuStrip1_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuStrip1.Opening

    End Sub
    Private Sub TabProgress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabProgress.Click

    End Sub

End Class
