' Obtains a chromedriver executable for the test run by downloading and unpacking a zip into
' AppPath, leaving the driver as chromedriver_test.exe. DownloadChromeDriverTest runs the work. On
' its first pass it asks GetChromeForTesting for a link built from the Stable version in the
' Chrome for Testing last-known-good JSON, and on a second pass it takes the link from
' GetChromeDriverTestLink. Both passes share the same steps: download through DownloadProgress,
' wait for the zip, extract it, move the exe out of the win64 or win32 folder, then delete the zip
' and folders. The result goes out through the shared ChromeDriverExe field, and the shared
' bCancel flag ends every wait loop early.
Imports System.Net
Imports System.IO
Imports System.IO.Compression
Imports System.ComponentModel
Imports System.Threading
Imports SD = System.Drawing
Imports System.Text.Encoding
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when ChromeDriverExe ends up naming an existing file that FileInUse no
    ''' longer reports as busy. With isAdalet the first pass is skipped and only the
    ''' GetChromeDriverTestLink source is tried; otherwise a failed first pass falls through to one
    ''' retry with that source.
    ''' </summary>
    Private Function DownloadChromeDriverTest() As Boolean
        ' Each failing statement is skipped, so deleting files or folders that do not exist, a
        ' failed extraction or a failed move leaves ChromeDriverExe blank instead of raising an
        ' error.
        On Error Resume Next
        ChromeDriverExe = ""
        Dim iTestCnt As Integer = IIf(isAdalet, 2, 1)
        Dim dtStart As Object
' Retry target. Each pass first clears leftovers, because ZipFile.ExtractToDirectory raises when a
' file it would write already exists and File.Move raises when its destination exists.
RetryTestDownload:
        File.Delete(AppPath & "\chromedriver_test.zip")
        File.Delete(AppPath & "\chromedriver_test.exe")
        File.Delete(ReplaceStr(ChromeDriverExe, ".exe", ".zip", 1, -1, CompareMethod.Text))
        File.Delete(ChromeDriverExe)
        Directory.Delete(AppPath & "\chromedriver-win32", True)
        Directory.Delete(AppPath & "\chromedriver-win64", True)
        ChromeDriverExe = ""
        UygunLink = ""
        If iTestCnt = 1 Then
            ' Tries the Chrome for Testing source only when IsInternet reports the fixed host as
            ' reachable; otherwise this pass produces nothing and the retry check after the label
            ' takes over.
            If IsInternet("uzlastirmaci.uyap.gov.tr") Then
                UygunLink = GetChromeForTesting()
                ' A blank link means the JSON could not be fetched or held no Stable version, so
                ' go straight to the retry check.
                If UygunLink.Trim = "" Then GoTo SkipToChromeDriverTest1
                File.Delete(AppPath & "\chromedriver_test.zip")
                If DownloadProgress(UygunLink, AppPath & "\chromedriver_test.zip", "chromedriver_test.zip", ToolStripProgressBar1, True, True,
                                    True) Then
                    ' Waits while the zip is absent, for at most 90 seconds from here; for
                    ' example, a wait started at 10:00:00 gives up at 10:01:30. Setting bCancel
                    ' ends it at once, and DoEvents keeps the form responsive in the meantime.
                    dtStart = Now
                    Do
                        Application.DoEvents()
                    Loop While Not bCancel And Not File.Exists(AppPath & "\chromedriver_test.zip") And
                            Math.Abs(DateDiff(DateInterval.Second, CDate(dtStart), Now)) < 90

                End If
                If File.Exists(AppPath & "\chromedriver_test.zip") Then
                    ' Waits until FileInUse stops reporting the zip as held, so extraction reads a
                    ' finished file.
                    Do
                        Application.DoEvents()
                    Loop While Not bCancel And FileInUse(AppPath & "\chromedriver_test.zip")
                    File.Delete(AppPath & "\chromedriver.exe")
                    File.Delete(AppPath & "\chromedriver_test.exe")
                    ZipFile.ExtractToDirectory(AppPath & "\chromedriver_test.zip", AppPath)
                    dtStart = Now
                    ' The zip is expected to unpack into a chromedriver-win64 or
                    ' chromedriver-win32 folder, matching the link GetChromeForTesting built for
                    ' this OS bitness, so the code waits up to 90 seconds for that same folder.
                    If Environment.Is64BitOperatingSystem Then
                        Do
                            Application.DoEvents()
                        Loop While Not bCancel And Not Directory.Exists(AppPath & "\chromedriver-win64") _
                        And Math.Abs(DateDiff(DateInterval.Second, CDate(dtStart), Now)) < 90
                        If File.Exists(AppPath & "\chromedriver-win64\chromedriver.exe") Then
                            Do
                                Application.DoEvents()
                            Loop While Not bCancel And FileInUse(AppPath & "\chromedriver-win64\chromedriver.exe")
                            ' Moving the exe out of the folder lets the folder be deleted below
                            ' while the driver survives as chromedriver_test.exe.
                            File.Move(AppPath & "\chromedriver-win64\chromedriver.exe", AppPath & "\chromedriver_test.exe")
                            ' ChromeDriverExe is set only once the move is confirmed, so it stays
                            ' blank after any earlier failure.
                            If File.Exists(AppPath & "\chromedriver_test.exe") Then
                                ChromeDriverExe = AppPath & "\chromedriver_test.exe"
                            End If
                        End If
                    Else
                        Do
                            Application.DoEvents()
                        Loop While Not bCancel And Not Directory.Exists(AppPath & "\chromedriver-win32") _
                        And Math.Abs(DateDiff(DateInterval.Second, CDate(dtStart), Now)) < 90
                        If File.Exists(AppPath & "\chromedriver-win32\chromedriver.exe") Then
                            Do
                                Application.DoEvents()
                            Loop While Not bCancel And FileInUse(AppPath & "\chromedriver-win32\chromedriver.exe")
                            File.Move(AppPath & "\chromedriver-win32\chromedriver.exe", AppPath & "\chromedriver_test.exe")
                            If File.Exists(AppPath & "\chromedriver_test.exe") Then
                                ChromeDriverExe = AppPath & "\chromedriver_test.exe"
                            End If
                        End If
                    End If
                End If
                ' Clean-up runs whether or not a driver was obtained; by this point any driver has
                ' already been moved out of the folders.
                File.Delete(AppPath & "\chromedriver_test.zip")
                Directory.Delete(AppPath & "\chromedriver-win32", True)
                Directory.Delete(AppPath & "\chromedriver-win64", True)
            End If
        ElseIf iTestCnt = 2 Then

            Dim strLnk As String = ""
            ' Second source: the link comes from GetChromeDriverTestLink and is used without a
            ' reachability check. The steps below repeat those of the first pass.
            strLnk = GetChromeDriverTestLink()
            My.Computer.FileSystem.DeleteFile(AppPath & "\chromedriver_test.zip")
            If DownloadProgress(strLnk, AppPath & "\chromedriver_test.zip", "chromedriver_test.zip", ToolStripProgressBar1, True, True,
                                True) Then
                dtStart = Now
                Do
                    Application.DoEvents()
                Loop While Not bCancel And Not File.Exists(AppPath & "\chromedriver_test.zip") And Math.Abs(DateDiff(DateInterval.Second, CDate(dtStart), Now)) < 90

            End If
            If File.Exists(AppPath & "\chromedriver_test.zip") Then
                Do
                    Application.DoEvents()
                Loop While Not bCancel And FileInUse(AppPath & "\chromedriver_test.zip")
                File.Delete(AppPath & "\chromedriver.exe")
                File.Delete(AppPath & "\chromedriver_test.exe")
                ZipFile.ExtractToDirectory(AppPath & "\chromedriver_test.zip", AppPath)
                dtStart = Now
                If Environment.Is64BitOperatingSystem Then
                    Do
                        Application.DoEvents()
                    Loop While Not bCancel And Not Directory.Exists(AppPath & "\chromedriver-win64") _
                        And Math.Abs(DateDiff(DateInterval.Second, CDate(dtStart), Now)) < 90
                    If File.Exists(AppPath & "\chromedriver-win64\chromedriver.exe") Then
                        Do
                            Application.DoEvents()
                        Loop While Not bCancel And FileInUse(AppPath & "\chromedriver-win64\chromedriver.exe")
                        File.Move(AppPath & "\chromedriver-win64\chromedriver.exe", AppPath & "\chromedriver_test.exe")
                        If File.Exists(AppPath & "\chromedriver_test.exe") Then
                            ChromeDriverExe = AppPath & "\chromedriver_test.exe"
                        End If
                    End If
                Else
                    Do
                        Application.DoEvents()
                    Loop While Not bCancel And Not Directory.Exists(AppPath & "\chromedriver-win32") _
                        And Math.Abs(DateDiff(DateInterval.Second, CDate(dtStart), Now)) < 90
                    If File.Exists(AppPath & "\chromedriver-win32\chromedriver.exe") Then
                        Do
                            Application.DoEvents()
                        Loop While Not bCancel And FileInUse(AppPath & "\chromedriver-win32\chromedriver.exe")
                        File.Move(AppPath & "\chromedriver-win32\chromedriver.exe", AppPath & "\chromedriver_test.exe")
                        If File.Exists(AppPath & "\chromedriver_test.exe") Then
                            ChromeDriverExe = AppPath & "\chromedriver_test.exe"
                        End If
                    End If
                End If
            End If
            File.Delete(AppPath & "\chromedriver_test.zip")
            Directory.Delete(AppPath & "\chromedriver-win32", True)
            Directory.Delete(AppPath & "\chromedriver-win64", True)
        End If
SkipToChromeDriverTest1:
        ' Retries only once. A pass with iTestCnt 1 that yields nothing moves to 2 and jumps back;
        ' after pass 2 there is no further retry.
        If ChromeDriverExe.Trim = "" And iTestCnt < 2 Then
            iTestCnt += 1
            GoTo RetryTestDownload
        End If
        ' Not applies to the whole comparison, so this tests that ChromeDriverExe is non-blank and
        ' that the file exists.
        If Not ChromeDriverExe = "" And File.Exists(ChromeDriverExe) Then
            Do
                Application.DoEvents()
            Loop While Not bCancel And FileInUse(ChromeDriverExe)
            DownloadChromeDriverTest = True
        Else
            DownloadChromeDriverTest = False
        End If
    End Function

    ''' <summary>
    ''' Returns the chromedriver zip link for the Stable channel, or an empty string when the JSON
    ''' cannot be fetched or holds no version. There are up to four fetch attempts, each run only if
    ''' the one before left tJson blank: HttpWebRequest through the default proxy with default
    ''' credentials, WebClient through the default proxy, HttpWebRequest with no proxy, and
    ''' WebClient with no proxy and default credentials.
    ''' </summary>
    Private Function GetChromeForTesting() As String
        On Error Resume Next
        ' tJson starts blank, so the first attempt always runs.
        Dim tJson As String = ""
        If tJson.Trim = "" Then
            Dim myhttp As HttpWebRequest = DirectCast(HttpWebRequest.Create("https://googlechromelabs.github.io/chrome-for-testing/last-known-good-versions-with-downloads.json"), HttpWebRequest)
            myhttp.Proxy = WebRequest.DefaultWebProxy
            myhttp.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
            ' Each of these is 100000 milliseconds, or 100 seconds: one for the whole request, one
            ' for each read or write, and one for the 100-Continue wait.
            myhttp.Timeout = 100000
            myhttp.ReadWriteTimeout = 100000
            myhttp.ContinueTimeout = 100000
            myhttp.MaximumResponseHeadersLength = HttpWebRequest.DefaultMaximumResponseHeadersLength
            Err.Clear()
            Using vrspns As HttpWebResponse = myhttp.GetResponse
                If vrspns.StatusCode = HttpStatusCode.OK Then
                    Using vstrm As Stream = vrspns.GetResponseStream
                        Using vsr As New StreamReader(vstrm)
                            ' Blanking tJson before the read means a failing ReadToEnd, which On
                            ' Error Resume Next skips, leaves it empty, so the next attempt runs.
                            tJson = "" : tJson = vsr.ReadToEnd()
                        End Using
                    End Using
                End If
            End Using
            Dim iErr As String = Err.Description
            myhttp.Abort()
        End If
        If tJson.Trim = "" Then
            Using client As New WebClient
                Dim proxy As IWebProxy = WebRequest.DefaultWebProxy
                proxy.Credentials = CredentialCache.DefaultNetworkCredentials
                client.Proxy = proxy
                Err.Clear()
                tJson = ""
                tJson = client.DownloadString("https://googlechromelabs.github.io/chrome-for-testing/last-known-good-versions-with-downloads.json")
                Dim iErr2 As String = Err.Description
            End Using
            Dim iErr As String = Err.Description
        End If
        If tJson.Trim = "" Then
            Dim myhttp As HttpWebRequest = DirectCast(HttpWebRequest.Create("https://googlechromelabs.github.io/chrome-for-testing/last-known-good-versions-with-downloads.json"), HttpWebRequest)
            ' Same request as the first attempt, but with the proxy set to Nothing so the
            ' connection is made directly.
            myhttp.Proxy = Nothing
            myhttp.Timeout = 100000
            myhttp.ReadWriteTimeout = 100000
            myhttp.ContinueTimeout = 100000
            myhttp.MaximumResponseHeadersLength = HttpWebRequest.DefaultMaximumResponseHeadersLength
            Err.Clear()
            Using vrspns As HttpWebResponse = myhttp.GetResponse
                If vrspns.StatusCode = HttpStatusCode.OK Then
                    Using vstrm As Stream = vrspns.GetResponseStream
                        Using vsr As New StreamReader(vstrm)
                            tJson = "" : tJson = vsr.ReadToEnd()
                        End Using
                    End Using
                End If
            End Using
            Dim iErr As String = Err.Description
            myhttp.Abort()
        End If
        If tJson.Trim = "" Then
            Using client As New WebClient
                client.UseDefaultCredentials = True
                client.Proxy = Nothing
                Err.Clear()
                tJson = ""
                tJson = client.DownloadString("https://googlechromelabs.github.io/chrome-for-testing/last-known-good-versions-with-downloads.json")
            End Using
            Dim iErr As String = Err.Description
        End If
        ' No attempt produced any text, so there is nothing to parse.
        If tJson.Trim = "" Then Return ""
        tJson = JSonParse(tJson)
        ' The search reads the JSonParse output line by line, so it finds the version only when
        ' the key and its value sit on one line.
        Dim kelimeler() As String = Strings.Split(tJson, vbCrLf, , CompareMethod.Binary)
        Dim strStble As String = ""
        For j As Integer = kelimeler.GetLowerBound(0) To kelimeler.GetUpperBound(0)
            ' The first line containing the quoted Stable key (case-insensitive) starts a forward
            ' scan for the first later line containing the quoted version key.
            If InStr(1, kelimeler(j).Trim, """Stable""", CompareMethod.Text) > 0 Then
                For k As Integer = j + 1 To kelimeler.GetUpperBound(0)
                    If InStr(1, kelimeler(k).Trim, """version""", CompareMethod.Text) > 0 Then
                        strStble = ReplaceStr(ReplaceStr(ReplaceStr(Split(kelimeler(k).Trim, ":", , CompareMethod.Binary)(1).Trim, """", "", 1, -1, CompareMethod.Text), ",", "", 1, -1, CompareMethod.Text), vbCrLf, "", 1, -1, CompareMethod.Text).Trim
                        Exit For
                    End If
                Next
            End If
            ' Stops at the first version found, so any later matches are ignored.
            If Not strStble = "" Then
                Exit For
            End If
        Next
        If strStble.Trim = "" Then Return ""
        ' The version is placed into a fixed download path whose platform folder and file name
        ' follow the OS bitness, matching the folder DownloadChromeDriverTest later waits for.
        If Environment.Is64BitOperatingSystem Then
            GetChromeForTesting = "https://edgedl.me.gvt1.com/edgedl/chrome/chrome-for-testing/" & strStble & "/win64/chromedriver-win64.zip"
        Else
            GetChromeForTesting = "https://edgedl.me.gvt1.com/edgedl/chrome/chrome-for-testing/" & strStble & "/win32/chromedriver-win32.zip"
        End If
    End Function

End Class
