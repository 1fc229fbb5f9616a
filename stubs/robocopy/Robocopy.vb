' Stand-in for robocopy, the Windows copy tool that MagicMirror runs. It copies for real, but takes
' only what Form1 passes: "source" "target", then /E /MIR /XO /XA:SHT /XJ /COPY:DAT /R:n /W:n /MON:n;
' /MT, /NS and /NJH are taken and change nothing. Its lines have the shapes Form1.Sync_Output reads,
' written in the OEM code page that Form1 decodes with.
Imports System.IO
Imports System.Text

''' <summary>
''' Main sets module-wide switches from the flags, then CopyFolder walks the tree folder by folder,
''' running reads, creates, deletes and copies through Attempt, whose failures and the copies made
''' decide the exit code.
''' </summary>
Module Robocopy
    Dim out As New StreamWriter(Console.OpenStandardOutput(), Encoding.GetEncoding(Globalization.CultureInfo.CurrentUICulture.TextInfo.OEMCodePage))
    Dim subfolders, purge, excludeOlder, excludeSHT, excludeLinks, monitor As Boolean
    Dim retries As Integer = 1000000, waitSeconds As Integer = 30, copied As Integer, failed As Integer

    Function Main(ByVal args As String()) As Integer
        out.AutoFlush = True
        For Each flag In args.Skip(2).Select(Function(a) a.ToUpperInvariant())
            Dim value As String = flag.Substring(flag.IndexOf(":"c) + 1)
            If flag = "/E" OrElse flag = "/MIR" Then subfolders = True
            If flag = "/MIR" Then purge = True
            If flag = "/XO" Then excludeOlder = True
            If flag = "/XA:SHT" Then excludeSHT = True
            If flag = "/XJ" Then excludeLinks = True
            If flag.StartsWith("/R:") Then retries = CInt(value)
            If flag.StartsWith("/W:") Then waitSeconds = CInt(value)
            ' The number after /MON: is ignored: real robocopy waits for more than that many
            ' changes, while this reruns on any change.
            If flag.StartsWith("/MON:") Then monitor = True
        Next
        ' Paths arrive as Windows writes them, mirror & "\" & leaf name.
        Dim source As String = args(0).Replace("\"c, Path.DirectorySeparatorChar)
        Dim target As String = args(1).Replace("\"c, Path.DirectorySeparatorChar)
        Do
            ' /MON: runs again after each change seen in the source since this pass began, until
            ' the process is killed.
            Dim seen As String = Snapshot(source)
            CopyFolder(New DirectoryInfo(source), New DirectoryInfo(target))
            If Not monitor Then Exit Do
            Do
                Threading.Thread.Sleep(1000)
            Loop While Snapshot(source) = seen
        Loop
        ' Real robocopy ORs its exit bits, so failures with copies give 9 and purged extras add 2;
        ' here 8 hides the copies and extras never count.
        Return If(failed > 0, 8, If(copied > 0, 1, 0))
    End Function

    Function Snapshot(ByVal folder As String) As String
        If Not Directory.Exists(folder) Then Return ""
        Return String.Join("|", Directory.GetFileSystemEntries(folder, "*", SearchOption.AllDirectories) _
                                .Select(Function(p) p & ">" & File.GetLastWriteTimeUtc(p).Ticks))
    End Function

    Function Wanted(ByVal item As FileSystemInfo) As Boolean
        If excludeLinks AndAlso item.Attributes.HasFlag(FileAttributes.ReparsePoint) Then Return False
        Return Not (excludeSHT AndAlso (item.Attributes And (FileAttributes.System Or FileAttributes.Hidden Or FileAttributes.Temporary)) <> 0)
    End Function

    ' A failed step is retried /R: times, /W: seconds apart, then reported on one ERROR line.
    Function Attempt(ByVal doing As String, ByVal name As String, ByVal action As Action) As Boolean
        For tries = 0 To retries
            Try
                action()
                Return True
            Catch ex As Exception When tries < retries
                Threading.Thread.Sleep(waitSeconds * 1000)
            Catch ex As Exception
                failed += 1
                ' Real robocopy writes an error number after ERROR and puts the system message on
                ' the next line.
                out.WriteLine(Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & " ERROR " & doing & " " & name & " : " & ex.Message)
            End Try
        Next
        Return False
    End Function

    Sub CopyFolder(ByVal source As DirectoryInfo, ByVal target As DirectoryInfo)
        Dim files As FileInfo() = Nothing, folders As DirectoryInfo() = Nothing
        If Not Attempt("Accessing Source Directory", source.FullName, Sub()
                                                                            files = source.GetFiles().Where(AddressOf Wanted).ToArray()
                                                                            folders = source.GetDirectories().Where(AddressOf Wanted).ToArray()
                                                                        End Sub) Then Return
        If Not Attempt("Creating Destination Directory", target.FullName, AddressOf target.Create) Then Return
        out.WriteLine(vbTab & files.Length & vbTab & source.FullName & Path.DirectorySeparatorChar)

        If purge Then
            For Each extra In target.GetFiles().Where(Function(f) Wanted(f) AndAlso Not files.Any(Function(s) s.Name = f.Name))
                out.WriteLine(vbTab & "*EXTRA File" & vbTab & vbTab & extra.Name)
                Attempt("Deleting Extra File", extra.FullName, AddressOf extra.Delete)
            Next
            For Each extra In target.GetDirectories().Where(Function(d) Wanted(d) AndAlso Not folders.Any(Function(s) s.Name = d.Name))
                out.WriteLine(vbTab & "*EXTRA Dir" & vbTab & vbTab & extra.FullName)
                Attempt("Deleting Extra Directory", extra.FullName, Sub() extra.Delete(True))
            Next
        End If

        For Each file In files
            Dim copy As New FileInfo(Path.Combine(target.FullName, file.Name))
            ' Times less than a millisecond apart are the same: Mono sets a copy's time to the microsecond.
            Dim newer As Double = (file.LastWriteTimeUtc - copy.LastWriteTimeUtc).TotalMilliseconds
            Dim tag As String
            If Not copy.Exists Then
                tag = "New File"
            ElseIf newer >= 1 Then
                tag = "Newer"
            ElseIf newer <= -1 Then
                If excludeOlder Then Continue For
                tag = "Older"
            ElseIf file.Length <> copy.Length Then
                tag = "Changed"
            Else
                Continue For
            End If
            out.WriteLine(vbTab & tag & vbTab & vbTab & file.Name)
            out.WriteLine("  0%")
            ' /COPY:DAT: data, attributes and times.
            If Attempt("Copying File", file.FullName, Sub()
                                                          Using reading = file.OpenRead(), writing As New FileStream(copy.FullName, FileMode.Create)
                                                              reading.CopyTo(writing)
                                                          End Using
                                                          IO.File.SetLastWriteTimeUtc(copy.FullName, file.LastWriteTimeUtc)
                                                          IO.File.SetAttributes(copy.FullName, file.Attributes)
                                                      End Sub) Then
                copied += 1
                out.WriteLine("100%")
            End If
        Next

        If subfolders Then
            For Each folder In folders
                CopyFolder(folder, New DirectoryInfo(Path.Combine(target.FullName, folder.Name)))
            Next
        End If
    End Sub
End Module
