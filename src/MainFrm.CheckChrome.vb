' Gets a download link for the test ChromeDriver archive and manages the Chrome/Selenium session
' used for an e-government login. GetChromeDriverTestLink writes bundled curl binaries that match
' the OS bitness and fetches the driver listing page with them. It falls back to HttpWebRequest
' only when curl.exe is absent, then scans the HTML for the anchor of the zip for this bitness.
' CheckChrome uses GetPID to test whether the window recorded in MeHWND(0) still has an owning
' process, and pauses the form's timers around the check. CheckEDevlet opens Chrome, waits while
' the user signs in, reads the identity number from the page and tears down the driver, its
' service and any driver processes on both its success and failure paths.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Management
Imports System.Math
Imports System.Drawing.Printing
Imports System.Text
Imports System.Data.DataTableExtensions
Imports System.Data.SQLite
Imports Spire.Pdf
Imports Spire.Pdf.Graphics
Imports Spire.Pdf.Annotations
Imports Spire.Pdf.Fields
Imports System.Security.Cryptography
Imports OpenQA.Selenium

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Wraps a value in double quotes for a Windows command line. Backslashes before an embedded
    ''' quote are doubled and the quote is escaped, and trailing backslashes are doubled so they do
    ''' not escape the closing quote. For example a\"b becomes "a\\\"b" and dir\ becomes "dir\\".
    ''' Nothing is treated as an empty string.
    ''' </summary>
    Private Shared Function QuoteArgument(ByVal value As String) As String
        If value Is Nothing Then value = ""
        value = System.Text.RegularExpressions.Regex.Replace(value, "(\\*)""", "$1$1\""")
        value = System.Text.RegularExpressions.Regex.Replace(value, "(\\+)$", "$1$1")
        Return """" & value & """"
    End Function

    ''' <summary>
    ''' Returns the href of the chromedriver_test zip link for the OS bitness, or an empty string
    ''' when no page text was obtained or no such link exists. It returns Nothing if a cancel flag
    ''' is seen while stored credentials are being read. The download goes through a temporary text
    ''' file under AppPath\curl, which is deleted before fetching and again after reading.
    ''' </summary>
    Private Function GetChromeDriverTestLink() As String
        On Error Resume Next
        Dim vIhtml As String = ""
        Dim vResultElreto As RESULTAREO = Nothing
        Dim miscInternetUsername As String = ""
        Dim miscInternetPassword As String = ""
        ' A leftover output file would make the attempt loop below exit at once, so it is removed
        ' first.
        If File.Exists(AppPath & "\curl\uzlastirmacinetareo.txt") Then
            File.Delete(AppPath & "\curl\uzlastirmacinetareo.txt")
        End If
        If Not Directory.Exists(AppPath & "\curl") Then
            Directory.CreateDirectory(AppPath & "\curl")
        End If
        Dim pcommand As ProcessStartInfo = Nothing
        Dim p As System.Diagnostics.Process = Nothing
        ' Each companion file is written from resources only if it is missing or if curl.exe looks
        ' like the build for the other bitness. This keeps the curl folder matched to the OS.
        If Environment.Is64BitOperatingSystem Then
            Dim vRenew As Boolean = False
            If File.Exists(AppPath & "\curl\curl.exe") Then
                Dim vLen = New FileInfo(AppPath & "\curl\curl.exe").Length
                ' On a 64-bit OS, a curl.exe smaller than curl3264LengthLimit bytes is replaced together with
                ' all its companion files. The 32-bit branch below uses the opposite test against
                ' the same size.
                If vLen < curl3264LengthLimit Then
                    vRenew = True
                End If
            End If
            If Not File.Exists(AppPath & "\curl\curl.exe") Or vRenew Then
                File.WriteAllBytes(AppPath & "\curl\curl.exe", My.Resources.curl64)
            End If
            If Not File.Exists(AppPath & "\curl\curl-ca-bundle.crt") Or vRenew Then
                File.WriteAllBytes(AppPath & "\curl\curl-ca-bundle.crt", My.Resources.curl_ca_bundle64)
            End If
            If Not File.Exists(AppPath & "\curl\libcurl-x64.def") Or vRenew Then
                File.WriteAllBytes(AppPath & "\curl\libcurl-x64.def", My.Resources.libcurl_x64_def)
            End If
            If Not File.Exists(AppPath & "\curl\libcurl-x64.dll") Or vRenew Then
                File.WriteAllBytes(AppPath & "\curl\libcurl-x64.dll", My.Resources.libcurl_x64_dll)
            End If
        Else
            ' Here a curl.exe larger than the limit counts as the wrong build and triggers
            ' rewriting all four 32-bit files.
            Dim vRenew As Boolean = False
            If File.Exists(AppPath & "\curl\curl.exe") Then
                Dim vLen = New FileInfo(AppPath & "\curl\curl.exe").Length
                If vLen > curl3264LengthLimit Then
                    vRenew = True
                End If
            End If
            If Not File.Exists(AppPath & "\curl\curl.exe") Or vRenew Then
                File.WriteAllBytes(AppPath & "\curl\curl.exe", My.Resources.curl32)
            End If
            If Not File.Exists(AppPath & "\curl\curl-ca-bundle.crt") Or vRenew Then
                File.WriteAllBytes(AppPath & "\curl\curl-ca-bundle.crt", My.Resources.curl_ca_bundle32)
            End If
            If Not File.Exists(AppPath & "\curl\libcurl.def") Or vRenew Then
                File.WriteAllBytes(AppPath & "\curl\libcurl.def", My.Resources.libcurl_x32_def)
            End If
            If Not File.Exists(AppPath & "\curl\libcurl.dll") Or vRenew Then
                File.WriteAllBytes(AppPath & "\curl\libcurl.dll", My.Resources.libcurl_x32_dll)
            End If
        End If
        ' Without curl the function jumps to the HttpWebRequest code at RETRY. This is the only
        ' route into that code, since the curl path jumps straight to PARSE.
        If Not File.Exists(AppPath & "\curl\curl.exe") Then
            GoTo RETRY
        End If
        pcommand = Nothing
        p = Nothing
        ' Up to three curl attempts are made, and the loop ends as soon as the output file exists.
        ' For isAdalet, attempt 1 uses the proxy with stored admin credentials, attempt 2 uses the
        ' proxy with credentials typed by the user, and attempt 3 goes direct. Otherwise only
        ' attempt 1 runs, directly.
        Dim ci As Integer = 1
        Do While ci <= 3
            If Not File.Exists(AppPath & "\curl\uzlastirmacinetareo.txt") Then
                pcommand = Nothing
                pcommand = New ProcessStartInfo
                pcommand.FileName = AppPath & "\curl\curl.exe"
                If ci = 1 Then
                    If isAdalet Then
                        ' Stored credentials come from a CSV query result. Index 0 is skipped by
                        ' starting the loop at 1. For each later non-blank line rdElreto reads the
                        ' column, so the last such line wins. A cancel flag set meanwhile ends the
                        ' function.
                        If miscInternetUsername.Trim = "" Or miscInternetPassword.Trim = "" Then
                            vResultElreto = New RESULTAREO
                            vResultElreto = GetResultFromElreto("get", "select top 1 adminusername from ugeneral", "csv", False)
                            If vResultElreto.Status And vResultElreto.RowNumber > 0 Then
                                ReDim m_rdRows(-1)
                                m_rdRows = Split(vResultElreto.Result, vbNewLine)
                                If m_rdRows.GetUpperBound(0) > 0 Then
                                    For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                                        If m_rdRows(i).Trim = "" Then Continue For
                                        If bCancel Or bCancelLoad Then
                                            Exit Function
                                        End If
                                        miscInternetUsername = rdElreto(i, "adminusername")
                                    Next
                                End If
                            End If
                            vResultElreto = New RESULTAREO
                            vResultElreto = GetResultFromElreto("get", "select top 1 adminpassword from ugeneral", "csv", False)
                            If vResultElreto.Status And vResultElreto.RowNumber > 0 Then
                                ReDim m_rdRows(-1)
                                m_rdRows = Split(vResultElreto.Result, vbNewLine)
                                If m_rdRows.GetUpperBound(0) > 0 Then
                                    For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                                        If m_rdRows(i).Trim = "" Then Continue For
                                        If bCancel Or bCancelLoad Then
                                            Exit Function
                                        End If
                                        miscInternetPassword = rdElreto(i, "adminpassword")
                                    Next
                                End If
                            End If
                        End If
                        ' The user:password pair passes through QuoteArgument so that spaces,
                        ' quotes or trailing backslashes in either part stay inside one
                        ' --proxy-user argument.
                        pcommand.Arguments = "--connect-timeout 5 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" --proxy ""http://10.201.61.60:80"" --proxy-user " & QuoteArgument(miscInternetUsername & ":" & miscInternetPassword) & " -o """ & AppPath & "\curl\uzlastirmacinetareo.txt"" https://files.tool-portal.example/drivers"
                    Else
                        pcommand.Arguments = "--connect-timeout 5 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" -o """ & AppPath & "\curl\uzlastirmacinetareo.txt"" https://files.tool-portal.example/drivers"
                    End If
                ElseIf ci = 2 Then
                    If isAdalet Then
                        miscInternetUsername = ""
                        ' An empty answer to either prompt stops the attempts. The output file
                        ' then stays absent and the function returns an empty string.
                        miscInternetUsername = InputBox("https://files.tool-portal.example/drivers" & vbNewLine & vbNewLine & " notkasına erişim için sistem kullanıcı adınızı giriniz. Vazgeçmek için boş geçebilirsiniz.", "Kullanıcı Adı")
                        If miscInternetUsername.Trim = "" Then
                            Exit Do
                        End If
                        miscInternetPassword = ""
                        miscInternetPassword = InputBox("https://files.tool-portal.example/drivers" & vbNewLine & vbNewLine & " notkasına erişim için sistem parolanızı giriniz. Vazgeçmek için boş geçebilirsiniz.", "Parola")
                        If miscInternetPassword.Trim = "" Then
                            Exit Do
                        End If
                        pcommand.Arguments = "--connect-timeout 5 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" --proxy ""http://10.201.61.60:80"" --proxy-user " & QuoteArgument(miscInternetUsername & ":" & miscInternetPassword) & " -o """ & AppPath & "\curl\uzlastirmacinetareo.txt"" https://files.tool-portal.example/drivers"
                    Else
                        Exit Do
                    End If
                ElseIf ci = 3 Then
                    If isAdalet Then
                        pcommand.Arguments = "--connect-timeout 5 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" -o """ & AppPath & "\curl\uzlastirmacinetareo.txt"" https://files.tool-portal.example/drivers"
                    Else
                        Exit Do
                    End If
                End If
                ' ShellExecute with a hidden window style keeps the curl console out of sight.
                ' WaitForExit blocks this thread until curl finishes, and the 5 second connect
                ' timeout bounds only the connection phase, not the transfer.
                pcommand.UseShellExecute = True
                pcommand.CreateNoWindow = False
                pcommand.WindowStyle = ProcessWindowStyle.Hidden
                p.Dispose()
                p = Nothing
                p = New System.Diagnostics.Process With {.StartInfo = pcommand}
                p.Start()
                p.WaitForExit()
                ci += 1
            Else
                Exit Do
            End If
        Loop
        If File.Exists(AppPath & "\curl\uzlastirmacinetareo.txt") Then
            vIhtml = ""
            ' Turkish letters that arrive as the Western Latin characters sharing their
            ' single-byte code points are mapped back: Ð, ð, ý, Ý, Þ, þ become Ğ, ğ, ı, İ, Ş, ş.
            vIhtml = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(File.ReadAllText(AppPath & "\curl\uzlastirmacinetareo.txt"), "Ð", "Ğ", 1, -1, CompareMethod.Binary), "ð", "ğ", 1, -1, CompareMethod.Binary), "ý", "ı", 1, -1, CompareMethod.Binary), "Ý", "İ", 1, -1, CompareMethod.Binary), "Þ", "Ş", 1, -1, CompareMethod.Binary), "þ", "ş", 1, -1, CompareMethod.Binary)
        End If
        If File.Exists(AppPath & "\curl\uzlastirmacinetareo.txt") Then
            File.Delete(AppPath & "\curl\uzlastirmacinetareo.txt")
        End If
        ' The curl path continues at PARSE, skipping the HttpWebRequest fallback below.
        GoTo PARSE
        Dim strResult As String = Nothing
        Dim proxy As System.Net.ICredentials = Nothing
        Dim httpRequest As System.Net.HttpWebRequest = Nothing
        Dim httpResponse As Net.HttpWebResponse = Nothing
        Dim proxyCache As System.Net.Cache.HttpRequestCachePolicy = Nothing
        Dim requestCache As System.Net.Cache.HttpRequestCachePolicy = Nothing
        Dim bAuth As Boolean = False
        proxy = Nothing
        bAuth = False
' Fallback fetch, re-entered by GoTo after credentials are found or typed. proxy holds the
' credential for the next try, and bAuth records that the user has already been prompted.
RETRY:
        File.Delete(AppPath & "\curl\uzlastirmacinetareo.txt")
        httpRequest = Nothing
        httpResponse = Nothing
        proxyCache = Nothing
        requestCache = Nothing

        requestCache = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.Default)
        ' DefaultCachePolicy and the ServicePointManager values set below apply to every later
        ' request in the process, not just this one.
        System.Net.HttpWebRequest.DefaultCachePolicy = requestCache

        httpRequest = System.Net.WebRequest.Create("https://files.tool-portal.example/drivers")
        If Not httpRequest Is Nothing Then
            proxyCache = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.NoCacheNoStore)
            httpRequest.CachePolicy = proxyCache
            ' isAdalet routes through the fixed proxy and any other case uses the system proxy.
            ' Default credentials are sent until proxy holds a NetworkCredential.
            httpRequest.Proxy = IIf(isAdalet, New System.Net.WebProxy("http://10.201.61.60:80"), System.Net.WebRequest.GetSystemWebProxy)
            httpRequest.Proxy.Credentials = IIf(Not proxy Is Nothing, proxy, System.Net.CredentialCache.DefaultCredentials)
            ' Getting the response is limited to 5000 ms, while reading the body may take up to
            ' the 100000 ms ReadWriteTimeout.
            httpRequest.Timeout = 5000
            httpRequest.ReadWriteTimeout = 100000
            httpRequest.ContinueTimeout = 100000
            httpRequest.ImpersonationLevel = System.Security.Principal.TokenImpersonationLevel.Impersonation
            httpRequest.MaximumResponseHeadersLength = System.Net.HttpWebRequest.DefaultMaximumResponseHeadersLength

            System.Net.ServicePointManager.DefaultConnectionLimit = 500
            System.Net.ServicePointManager.Expect100Continue = True
            System.Net.ServicePointManager.DnsRefreshTimeout = -1
            System.Net.ServicePointManager.EnableDnsRoundRobin = False
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

            ' Under On Error Resume Next a failed GetResponse leaves httpResponse as Nothing. The
            ' guarded block is then skipped and vIhtml stays empty, which drives the credential
            ' retries below.
            Err.Clear()
            httpResponse = httpRequest.GetResponse
            If httpRequest.HaveResponse Then
                If Not httpResponse Is Nothing Then
                    Dim charSet As String = httpResponse.CharacterSet
                    ' The response's declared charset selects the decoder. The same Turkish letter
                    ' replacements as on the curl path are applied afterwards.
                    Dim encoding__1 As System.Text.Encoding = System.Text.Encoding.GetEncoding(charSet)
                    Dim reader As System.IO.StreamReader = New StreamReader(httpResponse.GetResponseStream, encoding__1)
                    strResult = reader.ReadToEnd
                    vIhtml = ""
                    vIhtml = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(strResult, "Ð", "Ğ", 1, -1, CompareMethod.Binary), "ð", "ğ", 1, -1, CompareMethod.Binary), "ý", "ı", 1, -1, CompareMethod.Binary), "Ý", "İ", 1, -1, CompareMethod.Binary), "Þ", "Ş", 1, -1, CompareMethod.Binary), "þ", "ş", 1, -1, CompareMethod.Binary)
                    reader.Close()
                End If
            End If
            requestCache = Nothing
            proxyCache = Nothing
            If Not httpResponse Is Nothing Then
                httpResponse.Close()
            End If
            httpResponse = Nothing
            If Not httpRequest Is Nothing Then
                httpRequest.Abort()
            End If
            httpRequest = Nothing
        End If
        ' The first retry for isAdalet uses the stored admin credentials, and also copies them
        ' into the form's AdminUsername and AdminPassword fields. Once proxy is set it is no
        ' longer Nothing, so this branch causes at most one retry.
        If vIhtml.Trim = "" And proxy Is Nothing And isAdalet Then
            vResultElreto = New RESULTAREO
            vResultElreto = GetResultFromElreto("get", "select top 1 adminusername from ugeneral", "csv", False)
            If vResultElreto.Status And vResultElreto.RowNumber > 0 Then
                ReDim m_rdRows(-1)
                m_rdRows = Split(vResultElreto.Result, vbNewLine)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Then
                            Exit Function
                        End If
                        miscInternetUsername = rdElreto(i, "adminusername")
                    Next
                End If
            End If
            vResultElreto = New RESULTAREO
            vResultElreto = GetResultFromElreto("get", "select top 1 adminpassword from ugeneral", "csv", False)
            If vResultElreto.Status And vResultElreto.RowNumber > 0 Then
                ReDim m_rdRows(-1)
                m_rdRows = Split(vResultElreto.Result, vbNewLine)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then Continue For
                        If bCancel Or bCancelLoad Then
                            Exit Function
                        End If
                        miscInternetPassword = rdElreto(i, "adminpassword")
                    Next
                End If
            End If
            If miscInternetUsername.Trim <> "" And miscInternetPassword.Trim <> "" Then
                AdminUsername = miscInternetUsername
                AdminPassword = miscInternetPassword
                proxy = New System.Net.NetworkCredential(AdminUsername, AdminPassword)
                GoTo RETRY
            End If
        End If
        ' As a last resort the user is prompted once, which bAuth enforces. Leaving either box
        ' empty falls through to PARSE with an empty page.
        If vIhtml.Trim = "" And Not bAuth Then
            bAuth = True
            AdminUsername = InputBox("https://files.tool-portal.example/drivers" & vbNewLine & vbNewLine & " notkasına erişim için sistem kullanıcı adınızı giriniz. Vazgeçmek için boş geçebilirsiniz.", "Kullanıcı Adı")
            If AdminUsername.Trim <> "" Then
                AdminPassword = InputBox("https://files.tool-portal.example/drivers" & vbNewLine & vbNewLine & " notkasına erişim için sistem parolanızı giriniz. Vazgeçmek için boş geçebilirsiniz.", "Parola")
                If AdminPassword.Trim <> "" Then
                    proxy = New System.Net.NetworkCredential(AdminUsername, AdminPassword)
                    GoTo RETRY
                End If
            End If
        End If
PARSE:
        ' vIhtml is empty when neither curl nor HttpWebRequest produced text.
        If vIhtml.Trim = "" Then Return ""
        Dim strLink As String = ""
        Dim iLen As Long = 0
        Dim idx As Long = 0

        iLen = 0
        ' Finds the link text for this bitness, then walks back to the nearest preceding <a href=
        ' and takes the text between it and the >. For <a href="d/t.zip"
        ' style="x">chromedriver_test_64.zip</a> the slice is "d/t.zip" style="x". Quotes are
        ' removed and everything from style= on is dropped, which gives d/t.zip. Without a style
        ' attribute the whole trimmed slice is used.
        If Environment.Is64BitOperatingSystem Then
            iLen = 0
            iLen = InStr(1, vIhtml, ">chromedriver_test_64.zip</a>", CompareMethod.Text)
            If iLen > 0 Then
                For idx = iLen To 1 Step -1
                    If StrComp(Mid(vIhtml, idx, 8), "<a href=", CompareMethod.Text) = 0 Then
                        strLink = Split(ReplaceStr(Mid(vIhtml, idx + 8, iLen - idx - 8), """", "", 1, -1, CompareMethod.Text), "style=", , CompareMethod.Text)(0).Trim
                        Exit For
                    End If
                Next
            End If
        Else
            ' Same extraction for the 32-bit archive name.
            iLen = 0
            iLen = InStr(1, vIhtml, ">chromedriver_test_32.zip</a>", CompareMethod.Text)
            If iLen > 0 Then
                For idx = iLen To 1 Step -1
                    If StrComp(Mid(vIhtml, idx, 8), "<a href=", CompareMethod.Text) = 0 Then
                        strLink = Split(ReplaceStr(Mid(vIhtml, idx + 8, iLen - idx - 8), """", "", 1, -1, CompareMethod.Text), "style=", , CompareMethod.Text)(0).Trim
                        Exit For
                    End If
                Next
            End If
        End If
        Return strLink
    End Function
    ''' <summary>
    ''' GetWindowThreadProcessId writes the owning process id into retPID, which starts at 0.
    ''' Callers treat 0 as meaning the window has no live owning process.
    ''' </summary>
    Private Function GetPID(pWND As Long) As Integer
        Dim retPID As Integer = 0
        GetWindowThreadProcessId(pWND, retPID)
        Return retPID
    End Function
    ''' <summary>
    ''' Returns True when the Chrome window in MeHWND(0) still belongs to a process. If no handle
    ''' was recorded, the result is Nothing, which as a Boolean is False, and the timers are not
    ''' touched.
    ''' </summary>
    Public Function CheckChrome(Optional ByVal ReOpen As Boolean = True, Optional ByVal ShowMsg As Boolean = True) As Boolean
        On Error Resume Next
        If MeHWND(0) = 0 Then
            Return Nothing
        End If
        ' StopTimers returns the timers' prior state. Each later exit passes that state back to
        ' StartTimers so the check does not leave the timers stopped.
        Dim lEnb As Object = StopTimers()
        ' A dead window counts as a failure only when ChromeDriverExe is set. With it empty the
        ' check passes.
        If GetPID(MeHWND(0)) = 0 And ChromeDriverExe <> "" Then
            isConnected = False
            If ShowMsg Then
                ' ShowingChromeError suppresses repeat messages, for example during polling loops,
                ' until a later successful check clears it below.
                If Not ShowingChromeError Then
                    ShowingChromeError = True
                    MsgBox("Chrome Yönetim Eklentisi çalışmıyor. Eklentinin yeniden başlatılması gerekiyor. Eklenti başlatıldıktan sonra isterseniz Portala yeniden bağlanabilirsiniz.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    ' ReOpen is consulted only when the message is shown. With ShowMsg False,
                    ' Chrome is never reopened, whatever ReOpen says.
                    If ReOpen Then
                        OpenChrome(False)
                    End If
                End If
            End If
            StartTimers(lEnb)
            Return False
        End If
        ShowingChromeError = False
        StartTimers(lEnb)
        Return True
    End Function
    ''' <summary>
    ''' Lets the user sign in on the national e-government portal in a driven Chrome window and
    ''' returns the identity number shown once signed in. It returns an empty string when there is
    ''' no connection, Chrome is not running, navigation returns CANCEL or the login is rejected.
    ''' cOwner is disabled for the duration and re-enabled on both return paths.
    ''' </summary>
    Public Function CheckEDevlet(cOwner As Object, Optional ByVal cTC As String = "") As String
        On Error Resume Next
        Dim TC = ""
        cOwner.Enabled = False
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")
        If Not IsI Then
            GoTo FINISH
        End If
        OpenChrome(True)
        If Not CheckChrome() = True Then GoTo FINISH
        ' Logging out first drops any earlier session, so the login form is shown rather than a
        ' page that is already signed in.
        IHtml = Chrome_Navigate("https://www.turkiye.gov.tr/logout", False)
        IHtml = Chrome_Navigate("https://giris.turkiye.gov.tr/Giris/", True)
        If IHtml.ToString = "CANCEL" Then
            GoTo FINISH
        End If
        driver.FindElement(By.Id("tridField")).Click()
        driver.FindElement(By.Id("tridField")).Clear()
        ' With no identity number the field is only focused for the user. With one, the number is
        ' typed in and focus moves to the password field.
        If cTC = "" Then
            driver.FindElement(By.Id("tridField")).SendKeys(OpenQA.Selenium.Keys.End)
        Else
            driver.FindElement(By.Id("tridField")).SendKeys(cTC)
            driver.FindElement(By.Id("egpField")).Click()
            driver.FindElement(By.Id("egpField")).Clear()
        End If
        TC = ""
        ' Polls the page source, with DoEvents keeping the form responsive, until one of these
        ' happens: the user cancels, Chrome disappears, the page shows both the secure-exit text
        ' and the password-change link of a signed-in page, or the invalid-credentials message
        ' appears.
        Do
            Application.DoEvents()
            IHtml = Chrome_Source()
        Loop Until bCancel Or Not CheckChrome(False, False) Or (InStr(1, IHtml, "Güvenli Çıkış", CompareMethod.Text) > 0 And InStr(1, IHtml, "href=""https://giris.turkiye.gov.tr/Giris/SifreDegistir""", CompareMethod.Text) > 0) Or InStr(1, IHtml, "Kimlik no veya şifre hatalıdır.", CompareMethod.Text) > 0
        If Not CheckChrome(False, False) Then GoTo FINISH
        If InStr(1, IHtml, "Kimlik no veya şifre hatalıdır.", CompareMethod.Text) > 0 Then GoTo FINISH
        ' The number is the trimmed text between the list item labelled as the identity number and
        ' the next </li>. If either marker is missing, TC stays empty.
        Dim iLen As Object = 0, jLen As Object = 0
        iLen = InStr(1, IHtml, "<li class=""trid"" aria-label=""T.C. Kimlik No"">", CompareMethod.Text)
        If iLen > 0 Then
            iLen = iLen + Len("<li class=""trid"" aria-label=""T.C. Kimlik No"">")
            jLen = InStr(iLen, IHtml, "</li>", CompareMethod.Text)
            If jLen > 0 Then
                TC = Mid(IHtml, iLen, jLen - iLen).Trim
            End If
        End If
        ' After the number is read, the session is logged out and the browser is sent back, so no
        ' signed-in state is left behind.
        IHtml = Chrome_Navigate("https://www.turkiye.gov.tr/logout", False)
        OnNavigate = True
        driver.Navigate().Back()
        ' Quit is sent only while the Chrome window still has a process. driver is cleared either
        ' way.
        If Not driver Is Nothing Then
            If GetPID(MeHWND(0)) <> 0 Then
                driver.Quit()
            End If
        End If
        driver = Nothing
        If service.IsRunning Then
            service.Dispose()
        End If
        ' Every process named after ChromeDriverExe is killed. When that name lacks _test, the
        ' _test variant is killed as well, so neither the regular nor the test driver keeps
        ' running.
        Dim processName As String = IO.Path.GetFileNameWithoutExtension(ChromeDriverExe)
        Dim processes As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName(processName)
        For Each process__1 As System.Diagnostics.Process In processes
            process__1.Kill()
        Next
        If InStr(1, processName, "_test", CompareMethod.Text) <= 0 Then
            Dim processes_t As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName(processName & "_test")
            For Each process__1 As System.Diagnostics.Process In processes_t
                process__1.Kill()
            Next
        End If
        cOwner.Enabled = True
        Return TC
FINISH:
        ' The failure path repeats the same teardown as the success path, then returns an empty
        ' string.
        If Not driver Is Nothing Then
            If GetPID(MeHWND(0)) <> 0 Then
                driver.Quit()
            End If
        End If
        driver = Nothing
        If service.IsRunning Then
            service.Dispose()
        End If
        Dim processName1 As String = IO.Path.GetFileNameWithoutExtension(ChromeDriverExe)
        Dim processes1 As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName(processName1)
        For Each process__1 As System.Diagnostics.Process In processes1
            process__1.Kill()
        Next
        If InStr(1, processName1, "_test", CompareMethod.Text) <= 0 Then
            Dim processes1_t As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName(processName1 & "_test")
            For Each process__1 As System.Diagnostics.Process In processes1_t
                process__1.Kill()
            Next
        End If
        cOwner.Enabled = True
        Return ""
    End Function

End Class
