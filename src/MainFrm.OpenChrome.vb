' Starts a Selenium ChromeDriver session whose Chrome window opens in app mode on a locally
' generated HTML page. It then finds that window by a randomized page title, and either embeds it
' in PanelChrome or shows it centered at 700x700 when only checking. Each attempt starts the
' driver twice: the first time with verbose logging, so the driver's major and minor version can
' be read from the log, and the second time without logging for actual use. Errors from driver
' creation, and any runtime error after the handler switch, reach L1. There, leftover driver
' processes are killed and a Chrome version mismatch leads to CheckDriver or
' DownloadChromeDriverTest and another pass of the loop. OnOpeningChrome is true while an attempt
' runs and is reset before each return that follows it.
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.Security.Permissions
Imports System.IO
Imports System.Runtime.InteropServices


Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' Returns True only when a driver was created and CheckChrome confirmed the browser within
    ''' about 10 seconds. OnlyCheck keeps the window out of PanelChrome, adds a 700x700 window size
    ''' and later centers the window on screen.
    ''' </summary>
    Public Function OpenChrome(Optional ByVal OnlyCheck As Boolean = False) As Boolean
        ' Under Resume Next a failing statement falls through, so Err.Number is tested after the
        ' service and driver constructors. From the On Error GoTo L1 line onward, errors jump to
        ' L1 instead.
        On Error Resume Next
        Dim DriverChecked As Boolean = False
        Dim browserVersionText As String = ""
        Dim DriverVersion As String = ""
        Dim BrowserVersion As String = ""
        Dim ErrPlace As Object

        ' DriverChecked records that CheckDriver already ran in this call. A later version
        ' mismatch at L1 then skips a second CheckDriver and goes straight to the download
        ' attempt.
        If ChromeDriverExe = "" Or Not IO.File.Exists(ChromeDriverExe) Then
            DriverChecked = True
            CheckDriver()
        End If
        If ChromeDriverExe = "" Or Not IO.File.Exists(ChromeDriverExe) Then
            Return False
        End If

        ' i is increased only on the version-mismatch retry that calls CheckDriver, which limits
        ' that particular retry to one per call.
        Dim i As Integer = 1
        Do
            OnOpeningChrome = True

            ' The value StopTimers returns is passed back to StartTimers(TT) on the return paths
            ' inside the loop, so the paused timers resume there.
            Dim TT As Object = StopTimers()
            Err.Clear()
            MainERR = ""

            If Not My.Computer.FileSystem.DirectoryExists(DownloadPath) Then
                My.Computer.FileSystem.CreateDirectory(DownloadPath)
            End If

            ' The old driver is quit only when GetPID succeeds for the last window handle. Either
            ' way the reference is dropped before a new driver is built.
            If driver IsNot Nothing Then
                If GetPID(MeHWND(0)) Then
                    driver.Quit()
                End If
                driver = Nothing
            End If

            ' Driver processes are matched by the executable name without extension. A sibling
            ' with the same name plus "_test" is also killed, unless the configured driver already
            ' has "_test" in its name.
            Dim tmpFName As String = Path.GetFileNameWithoutExtension(ChromeDriverExe)
            Dim p1 As Diagnostics.Process
            For Each p1 In Diagnostics.Process.GetProcessesByName(tmpFName)
                p1.Kill()
            Next
            If InStr(1, tmpFName, "_test", CompareMethod.Text) <= 0 Then
                For Each p1 In Diagnostics.Process.GetProcessesByName(tmpFName & "_test")
                    p1.Kill()
                Next
            End If
            ' The old log is removed so that the version parsed later comes only from this
            ' attempt's first driver start.
            If IO.File.Exists(Path.GetTempPath & "\chromedriverservice.log") Then
                IO.File.Delete(Path.GetTempPath & "\chromedriverservice.log")
            End If

            If service IsNot Nothing Then
                If service.IsRunning Then
                    service.Dispose()
                End If
                If service IsNot Nothing Then
                    service.Dispose()
                End If
            End If
            service = Nothing

            Err.Clear()
            ' If creating the service fails, the whole Else block is skipped and control falls
            ' straight to L1 with that error still in Err.
            service = ChromeDriverService.CreateDefaultService(AppPath, ChromeDriverExe)
            If Err.Number Then
            Else
                service.HideCommandPromptWindow = True
                ' Verbose logging to this temp file makes the driver write its "Starting
                ' ChromeDriver" line, which is parsed after the first start.
                service.LogPath = Path.GetTempPath & "\\chromedriverservice.log"
                service.EnableVerboseLogging = True

                ' Only slot 0 of cOptions, MeHWND and Guids is used. The loop resets it to fresh
                ' options, no window handle and an empty title.
                For k As Integer = 0 To 0
                    If cOptions(k) IsNot Nothing Then
                        cOptions(k) = Nothing
                    End If
                    cOptions(k) = New ChromeOptions
                    MeHWND(k) = 0
                    Guids(k) = ""
                Next

                ' Windows whose title contains the fixed title prefix are killed, so the later
                ' title search cannot match a window left over from an earlier run.
                For Each p1 In Diagnostics.Process.GetProcesses
                    If InStr(1, p1.MainWindowTitle, "Elreto Uzlaştırmacı Uygulaması GUID ", CompareMethod.Text) > 0 Then
                        Diagnostics.Process.GetProcessById(p1.Id).Kill()
                    End If
                Next

                Dim theRan As String
                ' The random number is padded to five digits and appended to the prefix; for
                ' example, 42 becomes "00042". The resulting string is the page title used to
                ' locate the Chrome window.
                theRan = GetRandom(1, 32000).ToString.PadLeft(5, "0").Trim
                If theRan = "" Then theRan = "32000"
                Guids(0) = "Elreto Uzlaştırmacı Uygulaması GUID " & theRan

                ' The page is rebuilt on each attempt. The panel's background image is saved
                ' beside it as fonweb.jpg and referenced by relative URL, and the panel's back
                ' color becomes the body's rgb() color, so the embedded window matches the panel.
                If My.Computer.FileSystem.FileExists(AppPath & "\Elreto1.html") Then
                    My.Computer.FileSystem.DeleteFile(AppPath & "\Elreto1.html")
                End If
                PanelChrome.BackgroundImage.Save(AppPath & "\fonweb.jpg", Imaging.ImageFormat.Jpeg)

                Dim file1 As Object = New IO.StreamWriter(AppPath & "\Elreto1.html", False)
                file1.Write("<!DOCTYPE html><html><head><title>" & Guids(0) & "</title></head><body style=""text-align:center;background-color: rgb(" _
                            & PanelChrome.BackColor.R.ToString & "," _
                            & PanelChrome.BackColor.G.ToString & "," _
                            & PanelChrome.BackColor.B.ToString & "); background-image: url(fonweb.jpg);background-repeat:no-repeat;background-attachment:fixed;background-size:cover;background-position:center;""><p></p></body></html>")
                file1.Close()
                file1 = Nothing

                ' If either path is unset, the chrome.exe folder is read from the App Paths
                ' registry key. The profile is then taken as the current user's Default folder
                ' under that path's drive root.
                If ChromePath = "" Or ChromeProfilePath = "" Then
                    ChromePath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\chrome.exe", "Path", Nothing).ToString.Trim
                    ChromeProfilePath = Path.GetPathRoot(ChromePath).Trim & "Users\" & Environment.UserName.Trim & "\AppData\Local\Google\Chrome\User Data\Default"
                End If

                ' This failure returns immediately instead of going through L1. The logged Err is
                ' whatever the registry lookup left behind, if anything.
                If ChromePath = "" Or ChromeProfilePath = "" Then
                    If service IsNot Nothing Then
                        service.Dispose()
                    End If
                    service = Nothing

                    MainERR = "Sisteminizde Chrom uygulaması ya da profil yolu tespit edilemedi."
                    MainERR = MainERR & " (Error Number: " & Err.Number & "): " & Err.Description
                    ErrPlace = ""
                    WriteLog(Err, ErrPlace & IIf(ErrPlace <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(ErrPlace <> "", ")", ""), "")

                    StartTimers(TT)
                    OnOpeningChrome = False
                    Return False
                End If

                cOptions(0).UnhandledPromptBehavior = UnhandledPromptBehavior.Ignore
                ' The profile directory is passed with its backslashes replaced by forward
                ' slashes.
                cOptions(0).AddArgument("--user-data-dir=" & Replace(ChromeProfilePath, "\", "/"))
                cOptions(0).AddUserProfilePreference("download.default_directory", DownloadPath)
                cOptions(0).AddUserProfilePreference("security.cookie_behavior", 0)
                cOptions(0).AddUserProfilePreference("profile.cookie_controls_mode", 0)
                cOptions(0).AddExcludedArgument("--enable-logging")
                cOptions(0).AddArgument("--disable-gpu")
                cOptions(0).AddArgument("--disable-frame-rate-limit")
                cOptions(0).AddArgument("--disable-logging")
                cOptions(0).AddArgument("--no-default-browser-check")
                cOptions(0).AddArgument("--disable-notifications")
                cOptions(0).AddArgument("--disable-infobars")
                cOptions(0).AddArgument("--disable-cookie-encryption")
                cOptions(0).AddArgument("--noerrdialogs")
                cOptions(0).AddArgument("--enable-file-cookies")
                cOptions(0).AddArgument("--content-shell-hide-toolbar")

                If OnlyCheck = False Then
                    cOptions(0).PageLoadStrategy = PageLoadStrategy.Normal
                Else
                    cOptions(0).PageLoadStrategy = PageLoadStrategy.Normal
                    cOptions(0).AddArgument("--window-size=700,700")
                End If

                ' An x position of 32000 puts the window off screen until it is reparented into
                ' the panel or moved to the center.
                cOptions(0).AddArgument("--window-position=32000,0")
                ' --app opens the generated page as a window without browser controls. ChromeIsApp
                ' records that this mode is in use.
                cOptions(0).AddArgument("--app=" & To83IfTurkish(AppPath & "\Elreto1.html"))
                ChromeIsApp = True

                ' Padding makes the browser version comparable to the driver version. For example,
                ' FileVersion "120.0.6099.110" gives "0120" & "0000" = "01200000", and Val later
                ' compares it with ChromeDriverVersion built the same way. The unpadded text is
                ' kept for the user message.
                BrowserVersion = Diagnostics.FileVersionInfo.GetVersionInfo(ChromePath & "\chrome.exe").FileVersion.Trim
                browserVersionText = BrowserVersion.Trim
                BrowserVersion = Split(BrowserVersion, ".")(0).Trim.PadLeft(4, "0") & Split(BrowserVersion, ".")(1).Trim.PadLeft(4, "0")

                Err.Clear()
                ' This first start exists only to produce the log. A failure here, including a
                ' version mismatch, jumps to L1.
                driver = New ChromeDriver(service, cOptions(0))
                If Err.Number <> 0 Then GoTo L1

                ' Waits about one second while pumping window messages, so the log can be written.
                ' Setting bCancel ends the wait early.
                Dim Time As Object = Now

                Do
                    Application.DoEvents()
                Loop Until bCancel = True Or Math.Abs(DateDiff(DateInterval.Second, CType(Time, Date), Now)) >= 1

                ' The logging service and its driver processes are discarded before the log is
                ' read. The driver object is replaced by the second start further down.
                If service IsNot Nothing Then
                    If service.IsRunning Then
                        service.Dispose()
                    End If
                    If service IsNot Nothing Then
                        service.Dispose()
                    End If
                End If
                service = Nothing

                For Each p1 In Diagnostics.Process.GetProcessesByName(tmpFName)
                    p1.Kill()
                Next
                If InStr(1, tmpFName, "_test", CompareMethod.Text) <= 0 Then
                    For Each p1 In Diagnostics.Process.GetProcessesByName(tmpFName & "_test")
                        p1.Kill()
                    Next
                End If

                ' Only the first line containing "[INFO]: Starting ChromeDriver" is used, taking
                ' the text between that marker and the first "(". For example, " 120.0.6099.109
                ' (…)" gives "120.0.6099.109", which is padded like the browser version.
                ' ChromeDriverVersion keeps its previous value if no such line exists.
                If IO.File.Exists(Path.GetTempPath & "\chromedriverservice.log") Then
                    Dim ChromeLogs As String = IO.File.ReadAllText(Path.GetTempPath & "\chromedriverservice.log")
                    Dim ChromeLogsLines() As String = Split(ChromeLogs, vbCrLf)
                    If ChromeLogs.Trim <> "" Then
                        For Each Ln As String In ChromeLogsLines
                            If InStr(1, Ln, "[INFO]: Starting ChromeDriver", CompareMethod.Text) > 0 Then
                                Dim s1 As Object = InStr(1, Ln, "[INFO]: Starting ChromeDriver", CompareMethod.Text)
                                If s1 > 0 Then
                                    Dim s2 As Object = InStr(s1, Ln, "(", CompareMethod.Text)
                                    If s2 > 0 Then
                                        DriverVersion = Split(Mid(Ln, s1 + Len("[INFO]: Starting ChromeDriver")), "(")(0).Trim
                                        ChromeDriverVersion = Split(DriverVersion, ".")(0).Trim.PadLeft(4, "0") & Split(DriverVersion, ".")(1).Trim.PadLeft(4, "0")
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                    End If
                End If
                If IO.File.Exists(Path.GetTempPath & "\chromedriverservice.log") Then
                    IO.File.Delete(Path.GetTempPath & "\chromedriverservice.log")
                End If

                If service IsNot Nothing Then
                    If service.IsRunning Then
                        service.Dispose()
                    End If
                    If service IsNot Nothing Then
                        service.Dispose()
                    End If
                End If
                service = Nothing

                ' The second service writes no log and serves the session that is actually used.
                Err.Clear()
                service = ChromeDriverService.CreateDefaultService(AppPath, ChromeDriverExe)
                If Err.Number <> 0 Then GoTo L1
                service.HideCommandPromptWindow = True
                service.LogPath = ""
                service.EnableVerboseLogging = False

                Err.Clear()
                driver = New ChromeDriver(service, cOptions(0))
                If Err.Number <> 0 Then GoTo L1
                If InStr(1, Err.Description, "This version of ChromeDriver only supports Chrome version", CompareMethod.Text) > 0 Then GoTo L1

                ' From here on, any runtime error jumps to L1, where only a version-mismatch
                ' message leads to another attempt.
                On Error GoTo L1

                ' The window is searched for twice by its random title among all process main
                ' windows. If it is not found, Chrome_Navigate reloads the page and the search
                ' runs once more.
                For tx As Integer = 1 To 2
                    MeHWND(0) = 0
                    For Each p1 In Diagnostics.Process.GetProcesses
                        Application.DoEvents()
                        If InStr(1, p1.MainWindowTitle, Guids(0), CompareMethod.Text) > 0 Then
                            MeHWND(0) = Diagnostics.Process.GetProcessById(p1.Id).MainWindowHandle.ToInt32()
                            Exit For
                        End If
                    Next
                    If MeHWND(0) = 0 Then
                        Chrome_Navigate("file:///" & AppPath & "\Elreto1.html", True)
                    Else
                        Exit For
                    End If
                Next

                ' When the window is found, the page file is deleted. In normal mode the window is
                ' reparented into PanelChrome and sized through PanelChrome_ClientSizeChanged. In
                ' check mode it is placed 350 pixels left of and above the center of the primary
                ' working area.
                If MeHWND(0) Then
                    My.Computer.FileSystem.DeleteFile(AppPath & "\Elreto1.html")

                    If OnlyCheck = False Then
                        ShowWindow(MeHWND(0), SW_SHOWNORMAL)

                        SetParent(MeHWND(0), PanelChrome.Handle.ToInt64)

                        PanelChrome_ClientSizeChanged(Nothing, Nothing)
                    Else
                        ShowWindow(MeHWND(0), SW_SHOWNORMAL)

                        MoveWindow(MeHWND(0), Screen.PrimaryScreen.WorkingArea.Width / 2 - 350, Screen.PrimaryScreen.WorkingArea.Height / 2 - 350, 700, 700, 1)
                    End If
                End If

                ' CheckChrome(False, False) is polled until it returns True, bCancel is set, or 10
                ' seconds pass. ChromeIsOk is an Object, so its value is what gets compared.
                Time = Now
                Dim ChromeIsOk As Object = Nothing
                Do
                    Application.DoEvents()
                    ChromeIsOk = CheckChrome(False, False)
                Loop Until bCancel = True Or ChromeIsOk = True Or Math.Abs(DateDiff(DateInterval.Second, CType(Time, Date), Now)) >= 10

                ' On failure the service is disposed, the message and the method name are logged
                ' through WriteLog, and the timers are restarted before returning False.
                If ChromeIsOk = False Then
                    If service IsNot Nothing Then
                        service.Dispose()
                    End If
                    service = Nothing

                    MainERR = "Chrom uygulaması başlatılamadı."
                    MainERR = MainERR & " (Error Number: " & Err.Number & "): " & Err.Description
                    ErrPlace = ""
                    WriteLog(Err, ErrPlace & IIf(ErrPlace <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(ErrPlace <> "", ")", ""), "")

                    StartTimers(TT)
                    OnOpeningChrome = False
                    Return False
                Else
                    ' On success, focus returns to the form and DosyaList when the window is
                    ' embedded, or goes to the Chrome window when only checking.
                    If OnlyCheck = False Then
                        SetForegroundWindow(Me.Handle.ToInt32)
                        ShowingChromeError = False
                        Me.Focus()
                        DosyaList.Focus()
                    Else
                        SetForegroundWindow(MeHWND(0))
                        ShowingChromeError = False
                    End If
                    StartTimers(TT)
                    OnOpeningChrome = False
                    Return True
                End If
            End If

' L1 is reached when the first service cannot be created, or through a GoTo. The Else block above
' always returns before this point.
L1:
            ' The description is saved first, because the statements below run under the active
            ' handler and can change Err.
            Dim errDescription As String = Err.Description

            Dim tmpFName1 As String = Path.GetFileNameWithoutExtension(ChromeDriverExe)
            For Each p1 In Diagnostics.Process.GetProcessesByName(tmpFName1)
                p1.Kill()
            Next
            If InStr(1, tmpFName1, "_test", CompareMethod.Text) <= 0 Then
                For Each p1 In Diagnostics.Process.GetProcessesByName(tmpFName1 & "_test")
                    p1.Kill()
                Next
            End If

            If service IsNot Nothing Then
                service.Dispose()
            End If
            service = Nothing

            ' Only the driver/browser version mismatch message leads to another pass. The first
            ' time, if CheckDriver has not already run in this call, it runs and the loop repeats.
            ' Otherwise DownloadChromeDriverTest is tried, and the loop repeats when it returns
            ' True. If the download fails and the browser's padded version is lower than the
            ' driver's, for example "01190000" against "01200000", the user is told to update
            ' Chrome.
            If InStr(1, errDescription, "This version of ChromeDriver only supports Chrome version", CompareMethod.Text) > 0 Then
                If i < 2 And DriverChecked = False Then
                    i = i + 1
                    CheckDriver()
                Else
                    If DownloadChromeDriverTest() Then
                    Else
                        If Val(BrowserVersion) < Val(ChromeDriverVersion) Then
                            MsgBox("Chrome Web Tarayıcınızın sürümü (" & browserVersionText & ")" & vbCrLf &
                                   "Ancak Chrome eklentisinin sürümü (" & DriverVersion & ") daha yeni." & vbCrLf & vbCrLf &
                                   "Chrome eklentisinin çalışabilmesi için Chrome Web Tarayıcınızın güncellenmesi gerekiyor.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                        End If
                        Exit Do
                    End If
                End If
            Else
                ' Any other error ends the loop and leads to the final log-and-return.
                Exit Do
            End If
        Loop
        ' Logs whatever remains in Err, with the method name, before returning False.
        ErrPlace = ""
        WriteLog(Err, ErrPlace & IIf(ErrPlace <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(ErrPlace <> "", ")", ""), "")
        OnOpeningChrome = False
        Return False
    End Function

End Class
