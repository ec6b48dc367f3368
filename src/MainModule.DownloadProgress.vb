' Downloads a URL to a local path with several fallbacks and returns whether the file exists
' afterwards. It first extracts a bundled curl build that matches the OS bitness and runs curl up
' to three times, polling the growing file to drive a late-bound progress bar. If no file results,
' it tries an HttpWebRequest that can be retried with credentials from the GetResultFromElreto
' query or from the user. After that it tries DownloadFileFromWeb, DownloadFileWeb and, if
' dTryChrome is set, DownloadFileWithChrome. Every path ends at Finish, which resets the status
' bar and can show an error message. Success is judged only by whether Local exists, so each stage
' deletes partial or empty output.
Imports System.IO
Imports System.Net
Imports System.Security.Principal
Imports System.Text.RegularExpressions


Partial Module MainModule
    Public Function DownloadProgress(URL As String, Local As String, dText As String, ByRef pBar As Object, Optional dShow As Boolean = True, Optional dTryChrome As Boolean = True, Optional dShowError As Boolean = True) As Boolean
        ' Any failing statement is skipped and execution goes on, with Err.Number recording it.
        ' Lines whose errors are not checked simply have no effect when they fail.
        On Error Resume Next
        ' WTry is the attempt number shown in the status label. It starts at 1 and is increased
        ' before each later attempt.
        Dim Result As Boolean = False, rStruct As New RESULTAREO, ErrDesc As String = "", WTry As Integer = 1
        Dim DownloadedFileSize As Long = 0, dAdminUsername As String = "", dAdminPassword As String = ""
        If Not pBar Is Nothing Then
            pBar.Minimum = 0
            pBar.Value = 0
            pBar.Maximum = 0
        End If
        ' Removing an old copy first means any file found at Local later was written by this call,
        ' which the existence-based success checks depend on.
        If File.Exists(Local) Then File.Delete(Local)
        If Not Directory.Exists(AppPath & "\curl") Then Directory.CreateDirectory(AppPath & "\curl")
        ' A curl.exe whose size is on the wrong side of curl3264LengthLimit is taken as the other
        ' bitness. All four curl files are then rewritten from resources; otherwise only missing
        ' files are extracted.
        If Environment.Is64BitOperatingSystem Then
            Dim w64RewriteFiles As Boolean = False
            If File.Exists(AppPath & "\curl\curl.exe") Then
                Dim curlFileLength As Long = New IO.FileInfo(AppPath & "\curl\curl.exe").Length
                ' On a 64-bit OS a curl.exe shorter than the limit triggers the rewrite.
                If curlFileLength < curl3264LengthLimit Then
                    w64RewriteFiles = True
                End If
            End If
            If Not File.Exists(AppPath & "\curl\curl.exe") Or w64RewriteFiles Then File.WriteAllBytes(AppPath & "\curl\curl.exe", My.Resources.curl64)
            If Not File.Exists(AppPath & "\curl\curl-ca-bundle.crt") Or w64RewriteFiles Then File.WriteAllBytes(AppPath & "\curl\curl-ca-bundle.crt", My.Resources.curl_ca_bundle64)
            If Not File.Exists(AppPath & "\curl\libcurl-x64.def") Or w64RewriteFiles Then File.WriteAllBytes(AppPath & "\curl\libcurl-x64.def", My.Resources.libcurl_x64_def)
            If Not File.Exists(AppPath & "\curl\libcurl-x64.dll") Or w64RewriteFiles Then File.WriteAllBytes(AppPath & "\curl\libcurl-x64.dll", My.Resources.libcurl_x64_dll)

        Else
            Dim w32RewriteFiles As Boolean = False
            If File.Exists(AppPath & "\curl\curl.exe") Then
                Dim curlFileLength As Long = New IO.FileInfo(AppPath & "\curl\curl.exe").Length
                ' On a 32-bit OS the test is reversed: a curl.exe longer than the limit triggers
                ' the rewrite.
                If curlFileLength > curl3264LengthLimit Then
                    w32RewriteFiles = True
                End If
            End If
            If Not File.Exists(AppPath & "\curl\curl.exe") Or w32RewriteFiles Then File.WriteAllBytes(AppPath & "\curl\curl.exe", My.Resources.curl32)
            If Not File.Exists(AppPath & "\curl\curl-ca-bundle.crt") Or w32RewriteFiles Then File.WriteAllBytes(AppPath & "\curl\curl-ca-bundle.crt", My.Resources.curl_ca_bundle32)
            If Not File.Exists(AppPath & "\curl\libcurl.def") Or w32RewriteFiles Then File.WriteAllBytes(AppPath & "\curl\libcurl.def", My.Resources.libcurl_x32_def)
            If Not File.Exists(AppPath & "\curl\libcurl.dll") Or w32RewriteFiles Then File.WriteAllBytes(AppPath & "\curl\libcurl.dll", My.Resources.libcurl_x32_dll)
        End If

        ' If extraction failed and curl.exe is absent, the whole curl stage is skipped and control
        ' goes straight to the HttpWebRequest stage.
        If Not File.Exists(AppPath & "\curl\curl.exe") Then
        Else
            Dim bpi As ProcessStartInfo = Nothing
            Dim pc As Process = Nothing
            Dim FI As System.IO.FileInfo = Nothing
            Dim DownloadedFileLength As Long = 0

            ' A quick size probe reads only the Content-Length response header, using the same
            ' proxy choice as the later stages. A missing or unparsable header leaves
            ' DownloadedFileSize at 0.
            Using webClientX As New WebClient
                If isAdalet Then
                    webClientX.Proxy = New WebProxy("http://10.201.61.60:80")
                    webClientX.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                Else
                    webClientX.Proxy = System.Net.WebRequest.GetSystemWebProxy
                    webClientX.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                End If
                Using urlStream As IO.Stream = webClientX.OpenRead(URL)
                    DownloadedFileSize = Long.Parse(webClientX.ResponseHeaders("Content-Length").ToString.Trim)
                End Using
            End Using
            ' The two slower size probes are tried in an order that depends on isAdalet, and the
            ' second runs only if the first returns 0 or less.
            If DownloadedFileSize <= 0 Then
                'fast check can not get the file size we are trying another approach. it will take longer.
                If isAdalet Then
                    DownloadedFileSize = 0
                    DownloadedFileSize = GetURLSizeProxy(URL)
                    If DownloadedFileSize <= 0 Then DownloadedFileSize = GetURLSize(URL)
                Else
                    DownloadedFileSize = 0
                    DownloadedFileSize = GetURLSize(URL)
                    If DownloadedFileSize <= 0 Then DownloadedFileSize = GetURLSizeProxy(URL)
                End If

            End If
            Dim DownloadedFileSizeText As String = ""
            ' The size text picks the largest unit below the value. For example, 1,572,864 bytes
            ' is between 1,048,576 and 1,073,741,824, so it becomes 1572864 / 1048576 = 1.5, shown
            ' as " 1.50 Mb".
            If DownloadedFileSize > 0 Then

                If DownloadedFileSize < 1024 Then
                    DownloadedFileSizeText = " " & DownloadedFileSize & " Bayt"
                ElseIf DownloadedFileSize > 1024 And DownloadedFileSize < 1048576 Then
                    DownloadedFileSizeText = " " & Format(DownloadedFileSize / 1024, "##,##0.00") & " Kb"
                ElseIf DownloadedFileSize > 1048576 And DownloadedFileSize < 1073741824 Then
                    DownloadedFileSizeText = " " & Format(DownloadedFileSize / 1048576, "##,##0.00") & " Mb"
                ElseIf DownloadedFileSize > 1073741824 And DownloadedFileSize < 1099511627776 Then
                    DownloadedFileSizeText = " " & Format(DownloadedFileSize / 1073741824, "##,##0.00") & " Gb"
                ElseIf DownloadedFileSize > 1099511627776 And DownloadedFileSize < 1125899906842624 Then
                    DownloadedFileSizeText = " " & Format(DownloadedFileSize / 1099511627776, "##,##0.00") & " Tb"
                ElseIf DownloadedFileSize > 1125899906842624 And DownloadedFileSize < 1.152921504606847E+18 Then
                    DownloadedFileSizeText = " " & Format(DownloadedFileSize / 1125899906842624, "##,##0.00") & " Pb"
                End If


            End If

            If dShow Then
                MainFrm.BackgroundImage = Nothing
                MainFrm.Show()
                MainFrm.Refresh()
                pBar.visible = True
                ' Width is measured with a two-digit "(99)" placeholder, so the label doesn't
                ' resize as the attempt counter grows. The minimum is 65, the same width Finish
                ' restores.
                MainFrm.StatusLabel4.Width = IIf(TextRenderer.MeasureText(dText & DownloadedFileSizeText & " (99)", MainFrm.StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText(dText & DownloadedFileSizeText & " (99)", MainFrm.StatusLabel4.Font).Width + 2)
                ' PadLeft turns an attempt number of 1 into "01", so the label reads like "text
                ' 1.50 Mb (01)".
                MainFrm.StatusLabel4.Text = dText & DownloadedFileSizeText & " (" & WTry.ToString.PadLeft(2, "0").Trim & ")"
                MainFrm.StatusStrip1.Refresh()

            End If

            ' There are three curl attempts. KF 0 is the first try, through the proxy with stored
            ' credentials when isAdalet is set, otherwise direct. KF 1 uses credentials typed by
            ' the user and KF 2 goes without a proxy; both run only when isAdalet is set. The loop
            ' stops as soon as Local exists.
            For KF = 0 To 2
                If Not File.Exists(Local) Then
                    If Not pBar Is Nothing Then
                        pBar.Minimum = 0
                        pBar.Value = 0
                        ' With a size of 0 the bar stays at 0 during the run, because the polling
                        ' loop only updates it when the size is known.
                        pBar.Maximum = DownloadedFileSize
                    End If
                    ' The shown attempt is WTry + KF, so the three curl tries display (01), (02)
                    ' and (03) without changing WTry.
                    MainFrm.StatusLabel4.Text = dText & DownloadedFileSizeText & " (" & (WTry + KF).ToString.PadLeft(2, "0").Trim & ")"
                    MainFrm.StatusStrip1.Refresh()
                    bpi = Nothing
                    bpi = New ProcessStartInfo
                    bpi.FileName = AppPath & "\curl\curl.exe"
                    If KF = 0 Then
                        If isAdalet Then

                            ' Credentials are read only when either one is blank. Row 0 of the CSV
                            ' result is the header, so data starts at index 1. If a cancel flag is
                            ' seen, the function returns at once and skips the status-bar reset at
                            ' Finish.
                            If (dAdminUsername.Trim = "") Or (dAdminPassword.Trim = "") Then
                                Dim rsElreto As Boolean = False
                                Dim rsElretoStruct As New RESULTAREO
                                ' The query selects at most one row. The CSV text is split into
                                ' lines, and rdElreto is called with the same row index cr used on
                                ' m_rdRows.
                                rsElretoStruct = GetResultFromElreto("get", "select top 1 adminusername from ugeneral", "csv", False)
                                If rsElretoStruct.Status And rsElretoStruct.RowNumber > 0 Then
                                    ReDim m_rdRows(-1)
                                    m_rdRows = Split(rsElretoStruct.Result, vbCrLf)
                                    If m_rdRows.GetUpperBound(0) > 0 Then
                                        rsElreto = True
                                        For cr = 1 To m_rdRows.GetUpperBound(0)
                                            If m_rdRows(cr).Trim = "" Then Continue For
                                            If bCancel Or bCancelLoad Then
                                                Return Result
                                            End If
                                            ' If several non-blank data rows came back, the last
                                            ' one read would win.
                                            dAdminUsername = rdElreto(cr, "adminusername")
                                        Next
                                    End If
                                End If
                                rsElreto = False
                                rsElretoStruct = New RESULTAREO
                                rsElretoStruct = GetResultFromElreto("get", "select top 1 adminpassword from ugeneral", "csv", False)
                                If rsElretoStruct.Status And rsElretoStruct.RowNumber > 0 Then
                                    ReDim m_rdRows(-1)
                                    m_rdRows = Split(rsElretoStruct.Result, vbCrLf)
                                    If m_rdRows.GetUpperBound(0) > 0 Then
                                        rsElreto = True
                                        For cr = 1 To m_rdRows.GetUpperBound(0)
                                            If m_rdRows(cr).Trim = "" Then Continue For
                                            If bCancel Or bCancelLoad Then
                                                Return Result
                                            End If
                                            dAdminPassword = rdElreto(cr, "adminpassword")
                                        Next
                                    End If
                                End If
                            End If


                            ' QuoteArgument wraps the user:password pair and the URL so spaces,
                            ' quotes and backslashes survive command-line parsing. Local is
                            ' wrapped in plain quotes only.
                            bpi.Arguments = "--connect-timeout 5 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" --proxy ""http://10.201.61.60:80"" --proxy-user " & QuoteArgument(dAdminUsername & ":" & dAdminPassword) & " -o """ & Local & """ " & QuoteArgument(URL)
                        Else
                            bpi.Arguments = "--connect-timeout 5 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" -o """ & Local & """ " & QuoteArgument(URL)
                        End If

                    ElseIf KF = 1 Then
                        If isAdalet Then
                            dAdminUsername = ""
                            dAdminUsername = InputBox(URL & vbCrLf & vbCrLf & " notkasına erişim için sistem kullanıcı adınızı giriniz. Vazgeçmek için boş geçebilirsiniz.", "Kullanıcı Adı")
                            ' A blank entry ends all attempts here. It jumps to Finish and skips
                            ' the web request and the other fallbacks.
                            If dAdminUsername.Trim = "" Then GoTo Finish

                            dAdminPassword = ""
                            dAdminPassword = InputBox(URL & vbCrLf & vbCrLf & " notkasına erişim için sistem parolanızı giriniz. Vazgeçmek için boş geçebilirsiniz.", "Parola")
                            If dAdminPassword.Trim = "" Then GoTo Finish
                            bpi.Arguments = "--connect-timeout 5 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" --proxy ""http://10.201.61.60:80"" --proxy-user " & QuoteArgument(dAdminUsername & ":" & dAdminPassword) & " -o """ & Local & """ " & QuoteArgument(URL)
                        Else
                            Exit For
                        End If
                    ElseIf KF = 2 Then
                        If isAdalet Then
                            bpi.Arguments = "--connect-timeout 5 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" -o """ & Local & """ " & QuoteArgument(URL)
                        Else
                            Exit For
                        End If
                    End If
                    ' --fail makes curl exit non-zero on an HTTP error status instead of saving
                    ' the error page. -L follows redirects.
                    bpi.Arguments = "--fail -L " & bpi.Arguments
                    bpi.UseShellExecute = True
                    bpi.CreateNoWindow = False
                    ' Shell execution with a hidden window style keeps curl's console from
                    ' appearing.
                    bpi.WindowStyle = ProcessWindowStyle.Hidden

                    pc.Dispose()
                    pc = Nothing
                    pc = New Process
                    pc.StartInfo = bpi
                    pc.Start()
                    ' DoEvents keeps the form responsive and lets UI code set bCancel while curl
                    ' runs. Each pass sets the bar to the current length of the output file.
                    Do
                        Application.DoEvents()
                        If Not pBar Is Nothing Then
                            If DownloadedFileSize > 0 Then
                                If File.Exists(Local) Then
                                    FI = New System.IO.FileInfo(Local)
                                    DownloadedFileLength = FI.Length
                                    pBar.Value = DownloadedFileLength
                                    pBar.GetCurrentParent.Refresh()
                                End If
                            End If
                        End If

                    Loop Until bCancel Or pc.HasExited
                    ' Kill stops curl when the loop ended because of bCancel. WaitForExit then
                    ' makes the exit code readable.
                    pc.Kill()
                    pc.WaitForExit()
                    ' OrElse skips reading ExitCode on cancel. Any cancelled or failed run removes
                    ' its partial file, so the next KF attempt starts clean.
                    If bCancel OrElse pc.ExitCode <> 0 Then File.Delete(Local)
                    bpi = Nothing
                    pc.Dispose()
                    pc = Nothing
                    ' A cancel skips every remaining attempt and fallback.
                    If bCancel Then GoTo Finish
                    ' The bar's maximum is set to the last polled length, so the bar shows full
                    ' even when the announced size differed.
                    pBar.Maximum = DownloadedFileLength
                    pBar.Value = pBar.Maximum
                    pBar.GetCurrentParent.Refresh()
                Else
                    Exit For
                End If
            Next
            ' Success is judged by Local existing; a failed or cancelled curl run removes it. Result
            ' is left False here and is set at the end from File.Exists.
            If Not File.Exists(Local) Then
            Else
                GoTo Finish
            End If

        End If

        ' These variables are declared before the RetryWebRequest label, so CredentialsNC and
        ' credentialsAsked keep their values across retries.
        Dim sfs As FileStream = Nothing
        Dim CredentialsNC As ICredentials = Nothing
        Dim FileDownloaded As Boolean = False, credentialsAsked As Boolean = False
        Dim HttpWebRequestX As HttpWebRequest
        Dim HttpWebResponseX As HttpWebResponse
        Dim HttpRequestCachePolicyX1 As System.Net.Cache.HttpRequestCachePolicy
        Dim httpRequestCachePolicyX As System.Net.Cache.HttpRequestCachePolicy
        Dim bytes(999) As Byte
        Dim nRead As Integer = 0

        If System.IO.File.Exists(Local) Then System.IO.File.Delete(Local)
        If dShow Then
            MainFrm.BackgroundImage = Nothing
            MainFrm.Show()
            MainFrm.Refresh()
            pBar.visible = True
            MainFrm.StatusLabel4.Width = IIf(TextRenderer.MeasureText(dText & " (99)", MainFrm.StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText(dText & " (99)", MainFrm.StatusLabel4.Font).Width + 2)
            MainFrm.StatusLabel4.Text = dText & " (" & WTry.ToString.PadLeft(2, "0").Trim & ")"
            MainFrm.StatusStrip1.Refresh()
        End If
' This label is reached first by falling through and later by GoTo after credentials are obtained.
' Each pass increases WTry, so the first web request shows (02).
RetryWebRequest:
        If System.IO.File.Exists(Local) Then System.IO.File.Delete(Local)
        WTry = WTry + 1
        If dShow Then
            MainFrm.StatusLabel4.Text = dText & " (" & WTry.ToString.PadLeft(2, "0").Trim & ")"
            MainFrm.StatusStrip1.Refresh()
        End If
        If System.IO.File.Exists(Local) Then System.IO.File.Delete(Local)
        Err.Clear()
        FileDownloaded = False
        HttpWebRequestX = Nothing
        HttpWebResponseX = Nothing
        HttpRequestCachePolicyX1 = Nothing
        httpRequestCachePolicyX = Nothing
        ' The process-wide default cache policy is set here, then overridden per request with
        ' NoCacheNoStore so this download bypasses any cache.
        httpRequestCachePolicyX = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.Default)
        HttpWebRequest.DefaultCachePolicy = httpRequestCachePolicyX
        HttpWebRequestX = HttpWebRequest.Create(URL)
        If Not Err.Number = 0 Then
            ErrDesc = ErrDesc & IIf(Not ErrDesc.Trim = "", vbCrLf, "") & "(2) " & Err.Description
        End If
        If Not HttpWebRequestX Is Nothing Then
            HttpRequestCachePolicyX1 = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.NoCacheNoStore)
            HttpWebRequestX.CachePolicy = HttpRequestCachePolicyX1
            ' A redirect response is followed to its target.
            HttpWebRequestX.AllowAutoRedirect = True
            ' Once explicit credentials exist, default credentials are turned off for the request.
            ' They are then used for the proxy as well.
            If Not CredentialsNC Is Nothing Then HttpWebRequestX.UseDefaultCredentials = False
            HttpWebRequestX.Proxy = IIf(isAdalet, New WebProxy("http://10.201.61.60:80"), System.Net.WebRequest.GetSystemWebProxy)
            HttpWebRequestX.Proxy.Credentials = IIf(CredentialsNC IsNot Nothing, CredentialsNC, System.Net.CredentialCache.DefaultCredentials)
            ' Timeout (5 s) limits waiting for the response. ReadWriteTimeout (100 s) limits each
            ' stream read and write.
            HttpWebRequestX.Timeout = 5000
            HttpWebRequestX.ReadWriteTimeout = 100000
            HttpWebRequestX.ContinueTimeout = 100000
            HttpWebRequestX.KeepAlive = False
            HttpWebRequestX.ImpersonationLevel = TokenImpersonationLevel.Impersonation
            HttpWebRequestX.MaximumResponseHeadersLength = HttpWebRequest.DefaultMaximumResponseHeadersLength
            ' These ServicePointManager settings are process-wide and stay in effect for every
            ' later request in the application, not only this one.
            ServicePointManager.DefaultConnectionLimit = 500
            ServicePointManager.Expect100Continue = False
            ServicePointManager.DnsRefreshTimeout = -1
            ServicePointManager.EnableDnsRoundRobin = False
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            Err.Clear()
            Using WebResponseX As System.Net.WebResponse = HttpWebRequestX.GetResponse

                ' FileMode.Create truncates any existing file, so a retry never appends to earlier
                ' output.
                sfs = New FileStream(Local, FileMode.Create, FileAccess.Write)
                If Not sfs Is Nothing Then
                    If dShow Then
                        pBar.Minimum = 0
                        pBar.Value = 0
                        ' The bar maximum comes from the response's ContentLength. Updates below
                        ' are clamped to it, so a longer body leaves the bar full rather than
                        ' overflowing.
                        pBar.Maximum = Convert.ToInt32(WebResponseX.ContentLength)
                    End If

                    Err.Clear()
                    Using reader1 As Stream = WebResponseX.GetResponseStream

                        Do
                            Application.DoEvents()
                            ' bCancelDownload is checked in this request only, not in the curl loop.
                            If bCancel Or bCancelDownload Then
                                Exit Do
                            End If
                            ' Read fills at most 256 bytes of the 1000-byte buffer. A return of 0
                            ' means end of stream and ends the loop after a zero-length write.
                            nRead = reader1.Read(bytes, 0, 256)

                            If dShow Then
                                If Not pBar Is Nothing Then
                                    If pBar.Value + nRead <= pBar.Maximum Then
                                        pBar.Value += nRead
                                    Else
                                        pBar.Value = pBar.Maximum
                                    End If
                                End If
                            End If
                            sfs.Write(bytes, 0, nRead)
                        Loop Until nRead = 0
                        If dShow Then
                            If Not pBar Is Nothing Then
                                pBar.Value = pBar.Maximum
                            End If
                        End If
                        reader1.Close()
                        ' FileDownloaded becomes True after a cancel exit too. That is why the
                        ' cancel check below runs before FileDownloaded is tested.
                        FileDownloaded = True
                    End Using
                    If Not Err.Number = 0 Then
                        ' Errors are appended with a "(2)" tag, one per line, and the final error
                        ' message shows them.
                        ErrDesc = ErrDesc & IIf(Not ErrDesc.Trim = "", vbCrLf, "") & "(2) " & Err.Description
                    End If
                End If
            End Using

            If Not Err.Number = 0 Then
                ErrDesc = ErrDesc & IIf(Not ErrDesc.Trim = "", vbCrLf, "") & "(2) " & Err.Description
            End If

            ' The stream is closed before any later File.Delete or File.Exists check on Local.
            sfs.Close()
            httpRequestCachePolicyX = Nothing
            HttpRequestCachePolicyX1 = Nothing
            If Not HttpWebResponseX Is Nothing Then HttpWebResponseX.Close()
            HttpWebResponseX = Nothing
            If Not HttpWebRequestX Is Nothing Then HttpWebRequestX.Abort()
            HttpWebRequestX = Nothing
            ' This is the only path that sets Result before Finish. The final value is still
            ' taken from File.Exists.
            If bCancel Or bCancelDownload Then File.Delete(Local) : GoTo Finish
            If FileDownloaded And File.Exists(Local) Then Result = True : GoTo Finish
        End If

        ' Stored credentials are looked up only while CredentialsNC is Nothing. The retry below
        ' sets it, so this block runs at most once.
        If CredentialsNC Is Nothing And isAdalet Then
            Dim rsElreto As Boolean = False
            Dim rsElretoStruct As New RESULTAREO
            rsElretoStruct = GetResultFromElreto("get", "select top 1 adminusername from ugeneral", "csv", False)
            If rsElretoStruct.Status And rsElretoStruct.RowNumber > 0 Then
                ReDim m_rdRows(-1)
                m_rdRows = Split(rsElretoStruct.Result, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    rsElreto = True
                    For cr = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(cr).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Then
                            Return Result
                        End If
                        dAdminUsername = rdElreto(cr, "adminusername")
                    Next
                End If
            End If
            rsElreto = False
            rsElretoStruct = New RESULTAREO
            rsElretoStruct = GetResultFromElreto("get", "select top 1 adminpassword from ugeneral", "csv", False)
            If rsElretoStruct.Status And rsElretoStruct.RowNumber > 0 Then
                ReDim m_rdRows(-1)
                m_rdRows = Split(rsElretoStruct.Result, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    rsElreto = True
                    For cr = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(cr).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Then
                            Return Result
                        End If
                        dAdminPassword = rdElreto(cr, "adminpassword")
                    Next
                End If
            End If
            ' Both values must be non-blank. WTry is raised here and again at RetryWebRequest, so
            ' this retry shows an attempt two higher, for example (04) after (02).
            If Not dAdminUsername.Trim = "" And Not dAdminPassword.Trim = "" Then
                WTry = WTry + 1
                ' The values also go into the module-level AdminUsername and AdminPassword, where
                ' they remain after this function returns.
                AdminUsername = dAdminUsername
                AdminPassword = dAdminPassword
                CredentialsNC = New System.Net.NetworkCredential(AdminUsername, AdminPassword)
                GoTo RetryWebRequest
            End If
        End If
        ' A zero-length file is deleted so it counts as a failure for the checks that follow.
        If System.IO.File.Exists(Local) Then
            Dim LocalFileInfo As System.IO.FileInfo = New System.IO.FileInfo(Local)
            Dim LocalFileLength As Long = LocalFileInfo.Length
            If LocalFileLength <= 0 Then
                System.IO.File.Delete(Local)
            End If
        End If
        ' credentialsAsked is declared before RetryWebRequest and keeps its value across
        ' retries, so the user is asked only once.
        If (Not System.IO.File.Exists(Local) And Not credentialsAsked) Then
            credentialsAsked = True
            ' A blank user name or password skips the retry and falls through to the other
            ' fallbacks.
            AdminUsername = InputBox(URL & vbCrLf & vbCrLf & " notkasına erişim için sistem kullanıcı adınızı giriniz. Vazgeçmek için boş geçebilirsiniz.", "Kullanıcı Adı")
            If Not AdminUsername.Trim = "" Then
                AdminPassword = InputBox(URL & vbCrLf & vbCrLf & " notkasına erişim için sistem parolanızı giriniz. Vazgeçmek için boş geçebilirsiniz.", "Parola")
                If Not AdminPassword.Trim = "" Then CredentialsNC = New System.Net.NetworkCredential(AdminUsername, AdminPassword) : GoTo RetryWebRequest
            End If
        End If
        ' The return values are kept in FileDownloaded, but whether each fallback runs is decided
        ' only by File.Exists(Local).
        If Not File.Exists(Local) Then
            If System.IO.File.Exists(Local) Then System.IO.File.Delete(Local)
            WTry = WTry + 1
            If dShow Then
                MainFrm.StatusLabel4.Text = dText & " (" & WTry.ToString.PadLeft(2, "0").Trim & ")"
                MainFrm.StatusStrip1.Refresh()
            End If
            FileDownloaded = DownloadFileFromWeb(URL, Local)
            If Not File.Exists(Local) Then
                If System.IO.File.Exists(Local) Then System.IO.File.Delete(Local)
                WTry = WTry + 1
                If dShow Then
                    MainFrm.StatusLabel4.Text = dText & " (" & WTry.ToString.PadLeft(2, "0").Trim & ")"
                    MainFrm.StatusStrip1.Refresh()
                End If
                FileDownloaded = DownloadFileWeb(URL, Local)
            End If
        End If
        ' The DownloadFileWithChrome attempt is the last one and runs only when dTryChrome is set.
        If dTryChrome And Not File.Exists(Local) Then

            If System.IO.File.Exists(Local) Then System.IO.File.Delete(Local)
            WTry = WTry + 1
            If dShow Then
                MainFrm.StatusLabel4.Text = dText & " (" & WTry.ToString.PadLeft(2, "0").Trim & ")"
                MainFrm.StatusStrip1.Refresh()
            End If
            FileDownloaded = DownloadFileWithChrome(URL, Local)

        End If

' Every path except the early cancel returns while reading stored credentials reaches this point.
' The status label is cleared here and shrunk back to 65.
Finish:
        If dShow Then
            pBar.visible = False
            MainFrm.StatusLabel4.Width = 65
            MainFrm.StatusLabel4.Text = ""
            MainFrm.StatusStrip1.Refresh()
        End If
        If Not File.Exists(Local) Then
            ' The message includes the collected ErrDesc lines when any were recorded.
            If dShowError Then MsgBox(dText & " indirilirken hata oluştu." & IIf(Not ErrDesc.Trim = "", vbCrLf & vbCrLf & ErrDesc, ""), vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
        End If
        ' The return value is recomputed from the file's existence, whatever Result held before.
        Result = File.Exists(Local)
        Return Result
    End Function

    ''' <summary>
    ''' Quotes a value for a Windows command line. Backslashes before a quote are doubled and the
    ''' quote is escaped, so a\"b becomes "a\\\"b". Trailing backslashes are doubled so they do not
    ''' escape the closing quote, so C:\d\ becomes "C:\d\\". Nothing becomes "".
    ''' </summary>
    Private Function QuoteArgument(value As String) As String
        If value Is Nothing Then value = ""
        value = Regex.Replace(value, "(\\*)""", "$1$1\""")
        Return """" & Regex.Replace(value, "(\\+)$", "$1$1") & """"
    End Function

End Module
