Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs Form1 as the program shows it, with its settings in a folder of the test's own (HOME, where
''' Mono keeps its registry, comes from test.runsettings), and answers the message boxes and folder
''' dialogs it opens.
''' </summary>
Public MustInherit Class Harness
    Implements IDisposable

    Protected ReadOnly Root As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), Guid.NewGuid().ToString("N"))
    Protected ReadOnly Settings As String = Path.Combine(Root, "config", "MMirror", "settings")
    Protected ReadOnly Messages As New List(Of String)
    Protected Form As Form1

    Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Root, "config"))
        Dim registry As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".mono", "registry")
        If Directory.Exists(registry) Then Directory.Delete(registry, True)
        Directory.CreateDirectory(Path.Combine(registry, "CurrentUser/software/microsoft/windows/currentversion/run"))
    End Sub

    Protected Function Folder(ByVal name As String) As String
        Return Directory.CreateDirectory(Path.Combine(Root, name)).FullName
    End Function

    Protected Sub WriteSettings(ByVal mirror As String, ByVal ParamArray folders As String())
        Directory.CreateDirectory(Settings)
        File.WriteAllLines(Path.Combine(Settings, "folders.ini"), folders)
        File.WriteAllLines(Path.Combine(Settings, "mirror.ini"), {mirror})
    End Sub

    Protected Function Ini(ByVal name As String) As String
        Return File.ReadAllText(Path.Combine(Settings, name))
    End Function

    Protected Sub Start()
        Form = New Form1()
        Form.Show()
        ' Mono may still hide a later form of the same process on the minimize that Load asked
        ' for; the tray's Open shows it again, as a user would.
        WaitFor(Function() False, 1)
        If Not Form.Visible Then Form.OpenToolStripMenuItem.PerformClick()
    End Sub

    Protected Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30) As Boolean
        Dim limit As Date = Date.Now.AddSeconds(seconds)
        While Not condition() AndAlso Date.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Return condition()
    End Function

    ''' <summary>Runs the action, picking the folder in any folder dialog and noting and closing any message box.</summary>
    Protected Sub Answering(ByVal action As Action, Optional ByVal pick As String = Nothing)
        Form.FolderBrowserDialog1.SelectedPath = pick
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each dialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot Form).ToList()
                                       Dim text = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                       If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(dialog)))
                                       Dim ok = dialog.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "OK")
                                       If ok IsNot Nothing Then ok.PerformClick() Else dialog.Close()
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    Private Shared Function Member(ByVal name As String) As FieldInfo
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance)
    End Function

    Protected Function Field(ByVal name As String) As Object
        Return Member(name).GetValue(Form)
    End Function

    ''' <summary>Hands Form1 one line of robocopy's output, as it arrives in the given stage.</summary>
    Protected Sub Output(ByVal stage As Integer, ByVal line As String)
        Member("SeqCounter").SetValue(Form, stage)
        GetType(Form1).GetMethod("Sync_Output", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {line})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form IsNot Nothing Then
            Form.StopProcess()
            Form.Dispose()
        End If
        Try
            Directory.Delete(Root, True)
        Catch
        End Try
    End Sub
End Class
