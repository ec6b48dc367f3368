Imports System.IO
Imports System.IO.Compression
Imports System.Threading
Imports System.Drawing.Drawing2D
Imports System.Management

Partial Module MainModule

    ''' <summary>
    ''' Returns False at once when CheckDLLVersion reports True for the target path, so False here
    ''' means either "skipped" or "failed". Otherwise it shows a progress window and reads a
    ''' byte-array resource named after the file. It writes the bytes to TEMP and then moves them
    ''' into dFolder. It returns True once that staging has run, even when the size check kept the
    ''' move from happening.
    ''' </summary>
    Public Function CheckDLLIOFile(dFolder As String, dFile As String) As Boolean

        Try

            If CheckDLLVersion(dFolder & "\" & dFile) Then
                CheckDLLIOFile = False
                Exit Function
            End If

            ' OnCheckDLL is shared with CheckDLLINFile, so the window is built only by the first
            ' call of either function. Later calls only relabel the window.
            If OnCheckDLL = False Then
                OnCheckDLL = True
                CheckDLLFrm = New Form With {.StartPosition = FormStartPosition.CenterScreen,
                                             .TopMost = True,
                                             .FormBorderStyle = FormBorderStyle.FixedSingle,
                                             .Width = 300,
                                             .Height = 60,
                                             .BackColor = Color.LightBlue,
                                             .ControlBox = False,
                                             .Opacity = 75,
                                             .ShowInTaskbar = False,
                                             .Name = "CheckDLLFrm"}
                CheckDLLLblTitle = New System.Windows.Forms.Label
                CheckDLLFrm.Controls.Add(CheckDLLLblTitle)
                With CheckDLLLblTitle
                    .Name = "CheckDLLLblTitle"
                    .BorderStyle = BorderStyle.None
                    .Left = 10
                    .Top = 10
                    .Width = CheckDLLFrm.Width - 20
                    .Height = 20
                    .BackColor = Color.Transparent
                    .TextAlign = ContentAlignment.MiddleCenter
                    .Text = "Sistem Ayarları Tamamlanıyor..."
                    .ForeColor = Color.DarkRed
                End With
                CheckDLLLbl = New System.Windows.Forms.Label
                CheckDLLFrm.Controls.Add(CheckDLLLbl)
                With CheckDLLLbl
                    ' Must stay in step with the lookup by name in the Else branch, which finds
                    ' this label through Controls("CheckDLLLbl").
                    .Name = "CheckDLLLbl"
                    .BorderStyle = BorderStyle.None
                    .Left = 10
                    .Top = 30
                    .Width = CheckDLLFrm.Width - 20
                    .Height = 20
                    .BackColor = Color.Transparent
                    .TextAlign = ContentAlignment.MiddleCenter
                    .Text = dFile
                    .ForeColor = Color.DarkBlue
                End With
                CheckDLLFrm.Show()

            Else
                CheckDLLFrm.Controls("CheckDLLLbl").Text = dFile
                CheckDLLFrm.Refresh()

            End If


            ' The resource key is the bare file name with its extension dropped. For example,
            ' dFile "a.b.dll" gives "a.b", and the fallback below tries "a_b".
            Dim rName As String = IO.Path.GetFileNameWithoutExtension(dFolder & "\" & dFile).Trim
            Dim r_Byte() As Byte
            Try
                ' When no resource has that name, r_Byte ends up Nothing. Reading Length on the
                ' next line then throws, and that moves control to the underscore fallback.
                r_Byte = ResourceSet.GetObject(rName)
                Dim xCnt As Object = r_Byte.Length
            Catch ex As Exception
                r_Byte = ResourceSet.GetObject(ReplaceStr(rName, ".", "_", 1, -1, CompareMethod.Text))
                ' When the fallback name is also missing, Length throws inside the Catch. That
                ' exception reaches the outer handler, which shows a message box and returns
                ' False.
                If r_Byte.Length <= 1 Then
                    Exit Function
                End If
            End Try
            ' Empty or one-byte resources count as absent. The exit leaves the default return
            ' value of False.
            If r_Byte.Length <= 1 Then
                Exit Function
            End If

            ' The bytes are staged in TEMP first, so the file in dFolder is only replaced by a
            ' complete copy.
            If File.Exists(Environ("TEMP") & "\" & dFile) Then
                File.Delete(Environ("TEMP") & "\" & dFile)
            End If
            File.WriteAllBytes(Environ("TEMP") & "\" & dFile, r_Byte)
            Thread.Sleep(200)
            If File.Exists(Environ("TEMP") & "\" & dFile) Then
                ' Spins with no timeout until FileInUse reports the staged file free.
                Do While FileInUse(Environ("TEMP") & "\" & dFile)
                Loop
                ' A staged file of 100 bytes or less never replaces the destination. It is still
                ' removed from TEMP by the cleanup below.
                If New FileInfo(Environ("TEMP") & "\" & dFile).Length > 100 Then
                    If File.Exists(dFolder & "\" & dFile) Then
                        File.Delete(dFolder & "\" & dFile)
                    End If
                    File.Move(Environ("TEMP") & "\" & dFile, dFolder & "\" & dFile)
                End If
            End If
            If File.Exists(Environ("TEMP") & "\" & dFile) Then
                File.Delete(Environ("TEMP") & "\" & dFile)
            End If

            r_Byte = Nothing

            r_Byte = Nothing


            CheckDLLIOFile = True

        Catch ex As Exception
            MsgBox(dFile & vbCrLf & vbCrLf & ex.Message)
            CheckDLLIOFile = False
        End Try

    End Function

    ''' <summary>
    ''' Skips work and shows the progress window the same way as CheckDLLIOFile. The source here is
    ''' a zip archive resource cached at a fixed TEMP path. The entry matching dFile is extracted,
    ''' staged in TEMP and moved into dFolder. Returns True only when the destination file exists at
    ''' the end.
    ''' </summary>
    Public Function CheckDLLINFile(dFolder As String, dFile As String) As Boolean

        Dim r_ZipPath As String = Trim(Environ("TEMP") & "\ElretoUzlastirmaDLL.zip")

        Try

            If CheckDLLVersion(dFolder & "\" & dFile) Then
                CheckDLLINFile = False
                Exit Function
            End If

            If OnCheckDLL = False Then
                OnCheckDLL = True
                CheckDLLFrm = New Form With {.StartPosition = FormStartPosition.CenterScreen,
                                             .TopMost = True,
                                             .FormBorderStyle = FormBorderStyle.FixedSingle,
                                             .Width = 300,
                                             .Height = 60,
                                             .BackColor = Color.LightBlue,
                                             .ControlBox = False,
                                             .Opacity = 75,
                                             .ShowInTaskbar = False,
                                             .Name = "CheckDLLFrm"}
                CheckDLLLblTitle = New System.Windows.Forms.Label
                CheckDLLFrm.Controls.Add(CheckDLLLblTitle)
                With CheckDLLLblTitle
                    .Name = "CheckDLLLblTitle"
                    .BorderStyle = BorderStyle.None
                    .Left = 10
                    .Top = 10
                    .Width = CheckDLLFrm.Width - 20
                    .Height = 20
                    .BackColor = Color.Transparent
                    .TextAlign = ContentAlignment.MiddleCenter
                    .Text = "Sistem Ayarları Tamamlanıyor..."
                    .ForeColor = Color.DarkRed
                End With
                CheckDLLLbl = New System.Windows.Forms.Label
                CheckDLLFrm.Controls.Add(CheckDLLLbl)
                With CheckDLLLbl
                    .Name = "CheckDLLLbl"
                    .BorderStyle = BorderStyle.None
                    .Left = 10
                    .Top = 30
                    .Width = CheckDLLFrm.Width - 20
                    .Height = 20
                    .BackColor = Color.Transparent
                    .TextAlign = ContentAlignment.MiddleCenter
                    .Text = dFile
                    .ForeColor = Color.DarkBlue
                End With
                CheckDLLFrm.Show()

            Else
                CheckDLLFrm.Controls("CheckDLLLbl").Text = dFile
                CheckDLLFrm.Refresh()

            End If

            ' When the cache is missing, it is written without touching CreateDLLZip. When it
            ' exists and CreateDLLZip is False, it is deleted and rewritten, and only then is the
            ' flag set. Later calls after that reuse the cached zip as it is.
            If Not File.Exists(r_ZipPath) Then
                Dim r_Byte() As Byte
                r_Byte = ResourceSet.GetObject("ElretoUzlastirmaDLL")
                If r_Byte Is Nothing Then
                    Exit Function
                End If


                File.WriteAllBytes(r_ZipPath, r_Byte)
                r_Byte = Nothing

                r_Byte = Nothing
            ElseIf CreateDLLZip = False Then
                If File.Exists(r_ZipPath) Then
                    File.Delete(r_ZipPath)
                    If File.Exists(r_ZipPath) Then
                        ' Kill is a second attempt for the case where File.Delete returned but the
                        ' file is still present.
                        Kill(r_ZipPath)
                    End If
                End If
                Dim r_Byte() As Byte
                r_Byte = ResourceSet.GetObject("ElretoUzlastirmaDLL")
                If r_Byte Is Nothing Then
                    Exit Function
                End If

                File.WriteAllBytes(r_ZipPath, r_Byte)
                r_Byte = Nothing

                r_Byte = Nothing

                If File.Exists(r_ZipPath) Then
                    CreateDLLZip = True
                End If
            End If


            If File.Exists(r_ZipPath) Then

                Dim rFName As String = ""
                Dim rFExt As String = ""

                ' A backslash in dFile means one folder level. For "x64\foo.dll", rFName is "x64",
                ' rFExt is "foo.dll", and the entry looked up is "x64/foo.dll". Only the first and
                ' last segments are used. The folder is created under both dFolder and TEMP so the
                ' staging paths below exist.
                If InStr(1, dFile, "\", CompareMethod.Binary) > 0 Then
                    rFName = Split(dFile, "\", , CompareMethod.Binary)(0).Trim
                    rFExt = Split(dFile, "\", , CompareMethod.Binary)(Split(dFile, "\", , CompareMethod.Binary).GetUpperBound(0)).Trim
                    If Not IO.Directory.Exists(dFolder & "\" & rFName) Then
                        MkDir(dFolder & "\" & rFName)
                    End If
                    If Not IO.Directory.Exists(Environ("TEMP") & "\" & rFName) Then
                        MkDir(Environ("TEMP") & "\" & rFName)
                    End If
                Else
                    rFExt = dFile.Trim
                End If


                Using r_Zip = ZipFile.OpenRead(r_ZipPath)
                    ' Zip entry names use forward slashes. If no entry matches, ze is Nothing,
                    ' ze.Open throws, and the outer handler returns False.
                    Dim ze = r_Zip.GetEntry(IIf(rFName <> "", rFName & "/", "") & rFExt)
                    Using br = New IO.BinaryReader(ze.Open())
                        Using entryData = New MemoryStream()
                            Const arrSz As Integer = 4096
                            Dim byteArray(arrSz) As Byte
                            Dim readCount As Integer
                            Do
                                ' Copies in chunks until Read returns 0, which marks the end of
                                ' the entry stream.
                                readCount = br.Read(byteArray, 0, byteArray.Length)
                                If readCount > 0 Then
                                    entryData.Write(byteArray, 0, readCount)
                                End If
                            Loop While readCount <> 0
                            Err.Clear()

                            If File.Exists(Environ("TEMP") & "\" & dFile) Then
                                File.Delete(Environ("TEMP") & "\" & dFile)
                            End If

                            File.WriteAllBytes(Environ("TEMP") & "\" & dFile, entryData.ToArray())
                            Thread.Sleep(200)

                            If File.Exists(Environ("TEMP") & "\" & dFile) Then
                                ' Waits with no timeout until the staged file is no longer in use.
                                Do While FileInUse(Environ("TEMP") & "\" & dFile)
                                Loop
                                If New FileInfo(Environ("TEMP") & "\" & dFile).Length > 100 Then
                                    If File.Exists(dFolder & "\" & dFile) Then
                                        File.Delete(dFolder & "\" & dFile)
                                    End If
                                    File.Move(Environ("TEMP") & "\" & dFile, dFolder & "\" & dFile)
                                End If
                            End If

                            If File.Exists(Environ("TEMP") & "\" & dFile) Then
                                File.Delete(Environ("TEMP") & "\" & dFile)
                            End If

                            ' Success is judged only by the destination existing. That also holds
                            ' when an earlier copy stayed in place because the new one was 100
                            ' bytes or smaller.
                            If File.Exists(dFolder & "\" & dFile) Then
                                CheckDLLINFile = True
                                Exit Function
                            End If
                        End Using
                    End Using
                End Using

            End If


            ' Reached when the zip cache could not be found or the destination file did not
            ' appear.
            CheckDLLINFile = False

        Catch ex As Exception
            MsgBox(dFile & vbCrLf & vbCrLf & ex.Message)
            CheckDLLINFile = False
        End Try

    End Function

    ''' <summary>
    ''' Returns "" when cancelled or when the file already exists, "OK~" &amp; dFile when the
    ''' download produced the file, and the bare dFile when it did not. It starts DownloadProgress
    ''' for the zip form of the name and then polls the file system.
    ''' </summary>
    Public Function DownloadDLL(ByVal dSite As String, ByVal dFolder As String, ByVal dFile As String) As String
        ' With On Error Resume Next, any failing statement is skipped and the function carries on
        ' with the next one.
        On Error Resume Next

        If bCancel Then
            DownloadDLL = ""
            Exit Function
        End If

        dFolder = dFolder.Trim
        ' The trailing backslash is stripped because every path below adds its own separator.
        If Right(dFolder, 1) = "\" Then
            dFolder = Left(dFolder, Len(dFolder) - 1)
        End If

        ' The extension loses its dot and is added after the fixed suffix. For example, "foo.dll"
        ' becomes "foo", then the suffix, then "dll", then ".zip". This zip name is what gets
        ' requested from dSite.
        Dim dZipFile As String = Path.GetFileNameWithoutExtension(dFile).Trim & "_elreto" & ReplaceStr(Path.GetExtension(dFile), ".", "", 1, -1, CompareMethod.Text).Trim & ".zip"


        If My.Computer.FileSystem.FileExists(dFolder & "\" & dFile) Then
            DownloadDLL = ""
            Exit Function
        End If


        ' The bar is created once and reused: a borderless window, 30 pixels high, across the full
        ' working-area width at the top-left corner.
        If DWFRM Is Nothing Then
            DWFRM = New Form
            With DWFRM
                .MinimumSize = New Size(Screen.PrimaryScreen.WorkingArea.Width, 30)
                .MaximumSize = New Size(Screen.PrimaryScreen.WorkingArea.Width, 30)
                .StartPosition = FormStartPosition.Manual
                .FormBorderStyle = FormBorderStyle.None
                .BackColor = Color.DarkOrange
                .ForeColor = Color.White
            End With
            DWFRM.BringToFront()
            DWFRM.Left = 0
            DWFRM.Top = 0
            DWFRM.Width = Screen.PrimaryScreen.WorkingArea.Width
            DWFRM.Height = 30
            DWFRM.Show()
        End If
        SetForegroundWindow(DWFRM.Handle)
        ' The caption is painted straight onto the window's current surface on each call, not in a
        ' Paint handler. Each call therefore clears the bar and draws the new file name.
        Using g = DWFRM.CreateGraphics
            g.SmoothingMode = SmoothingMode.HighQuality
            g.CompositingQuality = CompositingQuality.HighQuality
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            g.Clear(DWFRM.BackColor)
            Using dFont As New Drawing.Font("Calibri", 10, FontStyle.Bold)
                TextRenderer.DrawText(g, "İndirilen dosya : " & dSite & dFile, dFont, New Rectangle(10, 0, DWFRM.Width - 20, DWFRM.Height), DWFRM.ForeColor, DWFRM.BackColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine)
            End Using
        End Using


        ' dSite is joined directly to the zip name, so it must already end with a URL separator.
        DownloadProgress(dSite & dZipFile, dFolder & "\" & dFile, dFile, Nothing, False, True, True)

        Dim bDtSec As Object

        ' DoEvents keeps the UI alive and gives bCancel a chance to change. The loop ends on
        ' cancel, on the file appearing, or after 90 seconds. Math.Abs keeps the limit working if
        ' the clock moves backwards.
        bDtSec = Now()
        Do
            Application.DoEvents()
        Loop Until bCancel _
               Or My.Computer.FileSystem.FileExists(dFolder & "\" & dFile) _
                    Or Math.Abs(DateDiff(DateInterval.Second, bDtSec, Now)) >= 90

        If bCancel Then
            DownloadDLL = ""
            Exit Function
        End If

        If My.Computer.FileSystem.FileExists(dFolder & "\" & dFile) Then
            ' This wait has no timeout. Only bCancel or the file being released ends it.
            Do
                Application.DoEvents()
            Loop Until bCancel _
                   Or Not FileInUse(dFolder & "\" & dFile)
        End If

        If bCancel Then
            DownloadDLL = ""
            Exit Function
        End If

        If My.Computer.FileSystem.FileExists(dFolder & "\" & dFile) Then
            DownloadDLL = "OK~" & dFile
        Else
            DownloadDLL = dFile
        End If
    End Function

    ''' <summary>
    ''' Queries WMI for chrome.exe processes. Returns the ProcessId of the first one whose command
    ''' line contains gSearch, compared without regard to case. Processes that report no command
    ''' line are skipped. Returns 0 when nothing matches or when the query raises an error.
    ''' </summary>
    Public Function GetChromeProcessCommandLine(ByVal gSearch As String) As Integer
        On Error Resume Next

        Using r_Win32_Process As ManagementObjectSearcher =
                New ManagementObjectSearcher("SELECT Name,CommandLine,ProcessId FROM Win32_Process WHERE Name = 'chrome.exe'")
            If Not r_Win32_Process Is Nothing Then
                Using r_Results As ManagementObjectCollection = r_Win32_Process.Get
                    For Each r_Item As ManagementObject In r_Results
                        Dim r_cmdline = r_Item("CommandLine")
                        If Not r_cmdline Is Nothing Then
                            If InStr(1, r_cmdline.ToString, gSearch, CompareMethod.Text) > 0 Then
                                Return CInt(r_Item("ProcessId"))
                            End If
                        End If
                    Next
                End Using
            End If
        End Using
        Return 0

    End Function

    ''' <summary>
    ''' Finds the Chrome folder in the registry and the DownloadPath folder from a shell-folder
    ''' registry value. It launches Chrome with the URL in a tiny off-screen window and waits for
    ''' the file to appear in DownloadPath. Then it ends Chrome and moves the file to dlLocalFile.
    ''' Returns True only when dlLocalFile exists at the end.
    ''' </summary>
    Public Function DownloadFileWithChrome(dlUrl As String, dlLocalFile As String) As Boolean
        On Error Resume Next

        Dim chromeFolder As Object

        chromeFolder = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\chrome.exe", "Path", Nothing)
        chromeFolder = chromeFolder.ToString.Trim

        DownloadPath = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders", "{374DE290-123F-4565-9164-39C4925E467B}", String.Empty).ToString.Trim
        If DownloadPath.Trim = "" OrElse chromeFolder = "" Then
            Return (False)
        End If

        Dim zDosya As String = ""

        dlUrl = Trim(dlUrl)
        ' The file name expected in DownloadPath is the last URL segment, or the one before it
        ' when the URL ends with "/". For example, ".../a/b.zip" gives "b.zip" and ".../a/b/"
        ' gives "b".
        If Right(dlUrl, 1) = "/" Then
            zDosya = Trim(Split(dlUrl, "/")(Split(dlUrl, "/").GetUpperBound(0) - 1))
        Else
            zDosya = Trim(Split(dlUrl, "/")(Split(dlUrl, "/").GetUpperBound(0)))
        End If

        ' Old copies are removed first so that a file found later can only come from this
        ' download.
        If File.Exists(dlLocalFile) Then
            File.Delete(dlLocalFile)
        End If

        If File.Exists(DownloadPath & "\" & zDosya) Then
            File.Delete(DownloadPath & "\" & zDosya)
        End If

        ' Deletes every file in DownloadPath whose name starts with the base name. When none
        ' match, Kill raises an error, which is ignored here.
        Kill(DownloadPath & "\" & Path.GetFileNameWithoutExtension(zDosya) & "*.*")

        Dim bProcess As System.Diagnostics.Process
        Dim bProcessInfo As ProcessStartInfo
        bProcessInfo = New ProcessStartInfo()
        bProcessInfo.FileName = chromeFolder & "\chrome.exe"
        ' Double quotes in the URL become %22 so they cannot end the quoted argument early. The
        ' window switches give a 0,0 size at x 32000, which places it off-screen.
        bProcessInfo.Arguments = """" & Replace(dlUrl, """", "%22") & """" +
                                 " --disable-gpu" +
                                 " --no-default-browser-check" +
                                 " --disable-infobars" +
                                 " --noerrdialogs" +
                                 " --window-size=""0,0""" +
                                 " --window-position=""32000,0"""

        bProcessInfo.UseShellExecute = True
        bProcessInfo.CreateNoWindow = False

        bProcessInfo.WindowStyle = ProcessWindowStyle.Normal
        bProcess = New Process
        bProcess.StartInfo = bProcessInfo
        bProcess.Start()
        Dim bProcId As Integer = bProcess.Id
        ' When Id is still 0 right after Start, it is polled for up to 2 seconds or until cancel.
        If bProcId = 0 Then
            Dim bDtSec As Object

            bDtSec = Now()
            Do
                bProcId = bProcess.Id
            Loop Until bCancel _
                   Or bProcId <> 0 _
                    Or Math.Abs(DateDiff(DateInterval.Second, bDtSec, Now)) >= 2


        End If
        ' Returns focus to the main window after Chrome starts.
        SetForegroundWindow(MainFrm.Handle.ToInt32)

        Dim bDtSec1 As Object

        bDtSec1 = Now()
        ' Waits up to 90 seconds, or until cancel, for the expected file to appear.
        Do
            Application.DoEvents()
        Loop Until bCancel _
               Or File.Exists(DownloadPath & "\" & zDosya) _
                    Or Math.Abs(DateDiff(DateInterval.Second, bDtSec1, Now)) >= 90

        ' A one-second pause comes before Chrome is ended.
        Threading.Thread.Sleep(1000)

        ' Both the started process and the process with the recorded Id are killed. Under Resume
        ' Next, a failure in either call does not stop the function.
        bProcess.Kill()
        Process.GetProcessById(bProcId).Kill()
        bProcess.Dispose()

        If File.Exists(DownloadPath & "\" & zDosya) Then
            Dim bDtSec11 As Object

            bDtSec11 = Now()
            ' Waits up to 5 seconds for the downloaded file to be released before moving it.
            Do
                Application.DoEvents()
            Loop Until bCancel _
                   Or Not FileInUse(DownloadPath & "\" & zDosya) _
                        Or Math.Abs(DateDiff(DateInterval.Second, bDtSec11, Now)) >= 5

            File.Move(DownloadPath & "\" & zDosya, dlLocalFile)

            ' If the move did not produce dlLocalFile, a copy followed by a delete of the source
            ' is tried instead.
            If Not File.Exists(dlLocalFile) Then
                File.Copy(DownloadPath & "\" & zDosya, dlLocalFile)
                File.Delete(DownloadPath & "\" & zDosya)
            End If
        End If

        Return (File.Exists(dlLocalFile))

    End Function

    ''' <summary>
    ''' Turns a string into something usable as a file name. \ / : * ? and | become "-", a double
    ''' quote becomes an apostrophe, &lt; and &gt; become spaces, and "=" is removed. For example,
    ''' "a/b:c?.txt" becomes "a-b-c-.txt".
    ''' </summary>
    Public Function FixPath(sPath As String) As String
        On Error Resume Next

        Dim r_Fix As String
        r_Fix = ReplaceStr(sPath, "\", "-", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, "/", "-", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, ":", "-", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, "*", "-", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, "?", "-", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, Chr(34), "'", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, "<", " ", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, ">", " ", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, "|", "-", 1, -1, CompareMethod.Text)
        r_Fix = ReplaceStr(r_Fix, "=", "", 1, -1, CompareMethod.Text)
        Return (r_Fix)

    End Function

    ''' <summary>
    ''' Runs the bundled curl.exe with -sI, which fetches headers only and silently, and writes them
    ''' to a file under AppPath\curl. It then reads the Content-Length value from that file. Returns
    ''' 0 when curl fails, no header file is written, or the header is absent.
    ''' </summary>
    Public Function GetURLSize(URL As String) As Long
        On Error Resume Next

        Dim xSize, wSize As Object
        Dim startInfo As System.Diagnostics.ProcessStartInfo = Nothing
        Dim curlProcess As Process = Nothing
        Dim sGetURLSize As Long = 0

        ' The header file is named from the URL. For example, ".../pkg.zip" gives
        ' "pkg.contentlength", and a URL with no file name gives "Content-Length.contentlength".
        Dim zFile As String = Path.GetFileName(URL)
        If zFile.Trim = "" Then
            zFile = "Content-Length" & ".contentlength"
        Else
            zFile = ReplaceStr(zFile, Path.GetExtension(zFile), ".contentlength", 1, -1, CompareMethod.Text).Trim
        End If

        ' A header file left over from an earlier call is deleted so it cannot be read as this
        ' result.
        If File.Exists(AppPath & "\curl\" & zFile) Then
            File.Delete(AppPath & "\curl\" & zFile)
        End If

        startInfo = New ProcessStartInfo()
        startInfo.FileName = AppPath & "\curl\curl.exe"
        startInfo.WorkingDirectory = AppPath & "\curl"
        ' Curl gives up on connecting after 5 seconds and stops the whole request after 30. That
        ' limit keeps the unbounded WaitForExit below from blocking much longer.
        startInfo.Arguments = "--connect-timeout 5 --max-time 30 -H " & Chr(34) & "User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36" & Chr(34) & " -sI " & Chr(34) & Replace(URL, Chr(34), "%22") & Chr(34) & " -o " & Chr(34) & AppPath & "\curl\" & zFile & Chr(34)
        startInfo.UseShellExecute = True
        startInfo.CreateNoWindow = False
        startInfo.WindowStyle = ProcessWindowStyle.Hidden

        curlProcess.Dispose()
        curlProcess = Nothing

        curlProcess = New Process
        curlProcess.StartInfo = startInfo
        curlProcess.Start()
        curlProcess.WaitForExit()
        curlProcess.Dispose()
        curlProcess = Nothing

        If File.Exists(AppPath & "\curl\" & zFile) Then
            Dim zURL As String = File.ReadAllText(AppPath & "\curl\" & zFile).Trim
            Dim cz As String = ""
            If zURL <> "" Then
                xSize = 0
                ' Finds the first "Content-Length" header in the text. For example, with
                ' "Content-Length: 1234" followed by CRLF, Mid starts 15 characters after the
                ' match, just past the colon. It stops at the CRLF, so trimming leaves "1234".
                xSize = InStr(1, zURL, "Content-Length", vbTextCompare)
                If xSize > 0 Then
                    wSize = 0
                    wSize = InStr(xSize, zURL, vbCrLf, 0)
                    ' When the header is the last line and has no CRLF after it, the end of the
                    ' text stands in for the line end.
                    If wSize = 0 Then
                        wSize = Len(zURL) + 1
                    End If
                    If wSize > 0 Then
                        cz = ReplaceStr(ReplaceStr(Mid(zURL, xSize + 15, wSize - xSize - 15), vbCrLf, "", 1, -1, CompareMethod.Text).Trim, ":", "", 1, -1, CompareMethod.Text).Trim
                    End If
                End If
                If cz <> "" Then
                    ' Val reads leading digits and stops at the first character that is not part
                    ' of a number. A value that is not numeric yields 0.
                    sGetURLSize = CLng(Val(cz))
                End If
            End If
        End If

        ' The header file is deleted after parsing so only the returned number remains.
        If File.Exists(AppPath & "\curl\" & zFile) Then
            File.Delete(AppPath & "\curl\" & zFile)
        End If

        Return (sGetURLSize)

    End Function

End Module
