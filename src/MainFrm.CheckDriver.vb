Imports System.Security.Principal
Imports System.IO.Compression.ZipFile
Imports Microsoft.VisualBasic.FileIO
Imports System.Reflection
Imports System.Data.SQLite
Imports System.Threading
Imports Spire.Pdf


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Sub CheckDriver()
        ' Every failing statement below is skipped and execution resumes at the next one, so the
        ' method never throws. The repeated empty-string checks on sO and the -1 defaults on iD
        ' are how a failed step hands control to the next strategy or to the fallback table.
        On Error Resume Next
        ' StopTimers returns the state that StartTimers later restores. The early return, the
        ' no-driver return and the normal end all hand it back; the path that closes the form does
        ' not.
        Dim timerState = StopTimers()
        ' The reachability result is kept in the shared IsI field, and the download branch further
        ' down tests that field again.
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")
        ' Without connectivity nothing is listed or downloaded. Timers resume and the method ends
        ' with ChromeDriver and ChromeDriverExe left as they were.
        If IsI = False Then
            StartTimers(timerState)
            Exit Sub
        End If
        ' These are late-bound Object locals. TempI in particular is reused for a parsed prefix
        ' string, an index into the fallback table and a MsgBox result.
        Dim G, I, n, TempI As Object
        ' -1 means no slot has been picked yet; the append logic further down turns it into the
        ' next free index.
        Dim iD As Integer = -1
        ' Holds the listing text, and stays empty when every download attempt fails.
        Dim sO As String = ""
        Err.Clear()
        ' sO was just set to empty, so this first attempt always runs. Each later block repeats
        ' the same test, so it runs only while all earlier attempts have produced nothing.
        If sO.Trim = "" Then
            Dim hreq As System.Net.HttpWebRequest = Nothing
            Dim hres As System.Net.HttpWebResponse = Nothing
            Dim reqPC As System.Net.Cache.HttpRequestCachePolicy = Nothing
            Dim defPC As System.Net.Cache.HttpRequestCachePolicy = Nothing
            ' Assigning DefaultCachePolicy changes the default for every HttpWebRequest created
            ' later in the process, not just for this one.
            defPC = New Net.Cache.HttpRequestCachePolicy(Net.Cache.HttpRequestCacheLevel.Default)
            Net.HttpWebRequest.DefaultCachePolicy = defPC
            ' The query asks the storage service for top-level folder prefixes only, using a '/'
            ' delimiter and an empty prefix. The service lists these as CommonPrefixes elements,
            ' which are parsed further down.
            hreq = Net.WebRequest.Create("http://chromedriver.storage.googleapis.com/?delimiter=/&prefix=")
            If hreq IsNot Nothing Then
                ' The per-request NoCacheNoStore policy overrides the default set above, so no
                ' cached, older listing is returned and the response is not stored.
                reqPC = New Net.Cache.HttpRequestCachePolicy(Net.Cache.HttpRequestCacheLevel.NoCacheNoStore)
                hreq.CachePolicy = reqPC
                ' Routes the request through the system proxy and sends the logged-on user's
                ' credentials to that proxy.
                hreq.Proxy = System.Net.WebRequest.GetSystemWebProxy()
                hreq.Proxy.Credentials = System.Net.CredentialCache.DefaultCredentials
                ' All three limits are in milliseconds, so 100000 allows up to 100 seconds for
                ' each phase. A call that runs past its limit fails and falls through to the next
                ' attempt.
                hreq.Timeout = 100000 : hreq.ReadWriteTimeout = 100000 : hreq.ContinueTimeout = 100000
                ' Sets the impersonation level allowed when the request authenticates with the
                ' user's Windows credentials.
                hreq.ImpersonationLevel = TokenImpersonationLevel.Impersonation
                ' Keeps the framework's default limit on response header size.
                hreq.MaximumResponseHeadersLength = System.Net.HttpWebRequest.DefaultMaximumResponseHeadersLength
                ' These ServicePointManager settings are process-wide and affect every later
                ' connection the application opens, including the driver download further down.
                System.Net.ServicePointManager.DefaultConnectionLimit = 500
                ' With Expect100Continue off, requests that send a body no longer wait for a
                ' 100-Continue reply. This GET sends no body, but the setting still applies to the
                ' whole process.
                System.Net.ServicePointManager.Expect100Continue = False
                ' -1 keeps resolved DNS entries for the rest of the process instead of refreshing
                ' them.
                System.Net.ServicePointManager.DnsRefreshTimeout = -1
                ' Process-wide: a host that resolves to several addresses keeps using one address
                ' instead of rotating among them.
                System.Net.ServicePointManager.EnableDnsRoundRobin = False
                ' Casting 0 to SecurityProtocolType sets the protocol choice for all later secure
                ' connections in the process.
                System.Net.ServicePointManager.SecurityProtocol = CType(0, Net.SecurityProtocolType)
                ' Cleared right before the request, so an error logged at the end comes from this
                ' attempt or a later one, not from the setup above.
                Err.Clear()
                ' GetResponse raises for non-success status codes and for network failures. The
                ' statement is then skipped, hres stays Nothing and sO stays empty.
                hres = hreq.GetResponse
                If hreq.HaveResponse = True Then
                    If hres IsNot Nothing Then
                        ' If the charset is missing or unknown, GetEncoding raises. The reader is
                        ' then never created and ReadToEnd fails, so sO stays empty and the next
                        ' attempt runs.
                        Dim rCharset As String = hres.CharacterSet
                        Dim rEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(rCharset)
                        ' The reader decodes the body with the charset the server declared.
                        Dim rStream As New IO.StreamReader(hres.GetResponseStream(), rEncoding)
                        Dim rText As String = rStream.ReadToEnd
                        ' Reset before the assignment, so if the replacement chain raises, sO is
                        ' left empty rather than holding an earlier value.
                        sO = ""
                        ' Each pair maps a Western single-byte letter to the Turkish letter that
                        ' shares its byte value. Text decoded with the wrong code page then reads
                        ' correctly. The version prefixes needed below are digits and dots, which
                        ' these swaps leave untouched.
                        sO = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(rText, "Ð", "Ğ", 1, -1, CompareMethod.Binary), "ð", "ğ", 1, -1, CompareMethod.Binary), "ý", "ı", 1, -1, CompareMethod.Binary), "Ý", "İ", 1, -1, CompareMethod.Binary), "Þ", "Ş", 1, -1, CompareMethod.Binary), "þ", "ş", 1, -1, CompareMethod.Binary)
                        rStream.Close()
                    End If
                End If
                ' Local references are dropped and the response is closed before Abort, so the
                ' connection is released even when reading failed part way.
                defPC = Nothing : reqPC = Nothing
                ' The response is closed even if decoding or reading failed, because hres was set
                ' as soon as GetResponse succeeded.
                If hres IsNot Nothing Then hres.Close()
                hres = Nothing
                ' Abort frees the connection slot held by this request.
                If hreq IsNot Nothing Then hreq.Abort()
                hreq = Nothing
            End If
        End If
        If sO.Trim = "" Then
            ' The second attempt uses WebClient, which raises on failure instead of returning
            ' partial text.
            Using wb1 As New Net.WebClient
                Dim myWebProxy As System.Net.IWebProxy = System.Net.WebRequest.DefaultWebProxy
                ' DefaultWebProxy is the process-wide proxy object. Attaching the network
                ' credentials here also applies them to later requests that use the default proxy.
                myWebProxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
                wb1.Proxy = myWebProxy
                Err.Clear()
                ' sO is reset first, so a DownloadString call that raises leaves it empty rather
                ' than stale, and the next attempt still runs.
                sO = "" : sO = wb1.DownloadString("http://chromedriver.storage.googleapis.com/?delimiter=/&prefix=")
            End Using
        End If
        If sO.Trim = "" Then
            ' The third attempt sets Proxy to Nothing, so it connects directly without any proxy.
            Dim req As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create("http://chromedriver.storage.googleapis.com/?delimiter=/&prefix="), System.Net.HttpWebRequest)
            req.Proxy = Nothing
            ' Uses the same 100-second limits as the first attempt.
            req.Timeout = 100000 : req.ReadWriteTimeout = 100000 : req.ContinueTimeout = 100000 : req.MaximumResponseHeadersLength = System.Net.HttpWebRequest.DefaultMaximumResponseHeadersLength
            Err.Clear()
            Using resp As System.Net.HttpWebResponse = CType(req.GetResponse(), System.Net.HttpWebResponse)
                ' Only a 200 response is read; any other status leaves sO empty.
                If resp.StatusCode = System.Net.HttpStatusCode.OK Then
                    Using data As IO.Stream = resp.GetResponseStream()
                        Using reader As New IO.StreamReader(data)
                            ' A successful read replaces sO. This reader uses its default UTF-8
                            ' decoding, and no Turkish letter swaps are applied to this result.
                            sO = "" : sO = reader.ReadToEnd
                        End Using
                    End Using
                End If
            End Using
            ' Releases the request after its response has been read or the attempt has failed.
            req.Abort()
        End If
        If sO.Trim = "" Then
            ' The last attempt uses WebClient with no proxy and sends the current user's default
            ' credentials to the server itself.
            Using wb2 As New Net.WebClient
                wb2.UseDefaultCredentials = True
                wb2.Proxy = Nothing
                Err.Clear()
                ' Same pattern as above: a failure leaves sO empty, which then skips the parsing
                ' below.
                sO = "" : sO = wb2.DownloadString("http://chromedriver.storage.googleapis.com/?delimiter=/&prefix=")
            End Using
        End If
        ' Each attempt clears Err before its request, so a nonzero number here means the last
        ' attempt that ran failed. Failures from earlier attempts that a later Err.Clear wiped are
        ' not logged.
        If Err.Number <> 0 Then
            I = ""
            WriteLog(Err, I & IIf(I <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(I <> "", ")", ""), "")
        End If
        ' Parsing runs only when some attempt returned text. Otherwise ChromeDriver keeps whatever
        ' it held before this call, and only if that is Nothing does the fallback table below take
        ' over.
        If sO <> "" And Not sO Is Nothing Then
            ' Text before the first CommonPrefixes element is dropped. If the tag is absent, InStr
            ' gives 0 and Mid raises for a start of 0. sg then stays Nothing, Split yields a
            ' single empty piece, and nothing is added.
            Dim sg As String = Mid(sO, InStr(1, sO, "<CommonPrefixes>"))
            ' After splitting on the closing tag, each piece holds one prefix element plus any
            ' markup in front of it. The last piece holds only the trailing closing tags.
            Dim Prefixes() As String = Split(sg, "</CommonPrefixes>")
            ' Both arrays are reset so entries from an earlier run never mix with this listing.
            ' The first append below depends on them being Nothing.
            ChromeDriver = Nothing : ChromeDriverLink = Nothing
            ChromeDriver = Nothing : ChromeDriverLink = Nothing
            For Each s In Prefixes
                ' Removes the element tags and slashes, ignoring case. E.g.
                ' "<CommonPrefixes><Prefix>114.0.5735.90/</Prefix>" becomes "114.0.5735.90", and
                ' the final piece holding only "</ListBucketResult>" becomes empty.
                TempI = "" : TempI = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(s, "</CommonPrefixes>", "", 1, -1, CompareMethod.Text), "<CommonPrefixes>", "", 1, -1, CompareMethod.Text), "</Prefix>", "", 1, -1, CompareMethod.Text), "<Prefix>", "", 1, -1, CompareMethod.Text), "/", "", 1, -1, CompareMethod.Text), "</ListBucketResult>", "", 1, -1, CompareMethod.Text), "<ListBucketResult>", "", 1, -1, CompareMethod.Text).Trim
                ' Empty leftovers and the non-version "icons" folder are skipped, so only version
                ' names get a slot.
                If TempI <> "" And TempI <> "icons" Then
                    ' On the first entry the array is Nothing, so GetUpperBound raises and is
                    ' skipped; iD stays -1 and becomes 0. After that, each new index is the old
                    ' upper bound plus one.
                    iD = -1 : iD = ChromeDriver.GetUpperBound(0) : If iD < 0 Then iD = 0 Else iD = iD + 1
                    ' Both arrays grow together, so index k in ChromeDriver always pairs with
                    ' index k in ChromeDriverLink.
                    ReDim Preserve ChromeDriver(iD) : ReDim Preserve ChromeDriverLink(iD)
                    ' Splitting on dots gives the version parts. G is reassigned on each pass, so
                    ' no parts carry over between entries.
                    G = Nothing : G = Nothing : G = Split(TempI, ".")
                    ' The key starts empty so the loop below can build it by appending.
                    ChromeDriver(iD) = ""
                    For Each t As Object In G
                        ' Each part is left-padded to four digits and appended. This makes a
                        ' fixed-width key that compares as a string the way the numbers do:
                        ' "114.0.5735.90" gives "0114000057350090". PadLeft never truncates, so a
                        ' part longer than four digits would widen the key.
                        ChromeDriver(iD) = ChromeDriver(iD) & t.ToString.Trim.PadLeft(4, "0"c)
                    Next
                    ' The download link is built from the listed version on a fixed upload path,
                    ' not taken from the listing itself. Each listed version therefore needs a
                    ' matching zip at that path.
                    ChromeDriverLink(iD) = "https://www.driverstore.example/Upload/" & "chromedriver_" & TempI & ".zip"
                End If
            Next
        End If
        ' Only ChromeDriver is passed, while the scans below read ChromeDriverLink at the same
        ' index, so the two arrays must still line up after this call. If ChromeDriver is Nothing,
        ' evaluating its bounds raises and the whole call is skipped.
        SortChromeVersion(ChromeDriver, ChromeDriver.GetLowerBound(0), ChromeDriver.GetUpperBound(0))
        ' For a Nothing array the bound call raises and iD keeps -1, which routes into the
        ' built-in table below.
        iD = -1 : iD = ChromeDriver.GetUpperBound(0)
        ' A negative upper bound means no driver entries came from the listing or from an earlier
        ' call.
        If iD < 0 Then
            ' ChromeDriverTemp keeps the dotted strings, so each link can use the readable version
            ' while ChromeDriver gets the padded key.
            Dim ChromeDriverTemp(99) As String
            ' Both arrays are cleared before resizing, so nothing from an earlier listing survives
            ' in the table.
            ChromeDriver = Nothing : ChromeDriverLink = Nothing
            ' ReDim(98) gives 99 slots, indices 0 to 98, filled one per line below.
            ReDim ChromeDriver(98) : ReDim ChromeDriverLink(98)
            ' Every table line follows the same pattern: store the dotted version, build the key
            ' from its four padded parts, and build the link from the dotted form. Here
            ' "70.0.3538.16" becomes "0070000035380016". All four parts must exist, since index 3
            ' of the split is read directly.
            TempI = 0 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "70.0.3538.16" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 1 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "70.0.3538.67" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 2 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "70.0.3538.97" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            ' The table is not sorted after filling, so the top-down scans below see slots in this
            ' written order. Here .137 sits below .30 and .33 of the same build.
            TempI = 3 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "71.0.3578.137" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 4 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "71.0.3578.30" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 5 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "71.0.3578.33" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 6 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "71.0.3578.80" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 7 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "72.0.3626.69" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 8 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "72.0.3626.7" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 9 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "73.0.3683.20" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 10 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "73.0.3683.68" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 11 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "74.0.3729.6" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 12 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "75.0.3770.8" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 13 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "75.0.3770.90" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 14 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "75.0.3770.140" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 15 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "76.0.3809.12" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 16 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "76.0.3809.25" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 17 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "76.0.3809.68" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 18 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "76.0.3809.126" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 19 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "77.0.3865.10" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 20 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "77.0.3865.40" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 21 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "78.0.3904.11" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 22 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "78.0.3904.70" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 23 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "78.0.3904.105" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 24 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "79.0.3945.16" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 25 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "79.0.3945.36" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 26 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "80.0.3987.16" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 27 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "80.0.3987.106" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 28 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "81.0.4044.20" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 29 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "81.0.4044.69" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 30 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "81.0.4044.138" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 31 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "83.0.4103.14" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 32 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "83.0.4103.39" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 33 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "84.0.4147.30" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 34 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "85.0.4183.38" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 35 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "85.0.4183.83" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 36 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "85.0.4183.87" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 37 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "86.0.4240.22" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 38 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "87.0.4280.20" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 39 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "87.0.4280.88" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 40 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "88.0.4324.27" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 41 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "88.0.4324.96" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 42 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "89.0.4389.23" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 43 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "90.0.4430.24" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 44 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "91.0.4472.19" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 45 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "91.0.4472.101" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 46 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "92.0.4515.43" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 47 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "92.0.4515.107" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 48 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "93.0.4577.15" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 49 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "93.0.4577.63" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 50 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "94.0.4606.41" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 51 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "94.0.4606.61" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 52 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "95.0.4638.10" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 53 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "95.0.4638.17" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 54 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "96.0.4664.18" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 55 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "96.0.4664.35" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 56 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "96.0.4664.45" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 57 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "97.0.4692.20" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 58 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "97.0.4692.36" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 59 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "97.0.4692.71" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            ' Within this build, .102 is placed before .48 and .80. A three-part prefix scan
            ' running down from the top therefore reaches .80 first.
            TempI = 60 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "98.0.4758.102" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 61 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "98.0.4758.48" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 62 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "98.0.4758.80" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 63 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "99.0.4844.17" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 64 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "99.0.4844.35" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 65 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "99.0.4844.51" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            ' Padding keeps majors of different lengths comparable: "0100" sorts after "0099",
            ' whereas an unpadded "100" would sort before "99" as text.
            TempI = 66 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "100.0.4896.20" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 67 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "100.0.4896.60" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 68 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "101.0.4951.15" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 69 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "101.0.4951.41" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 70 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "102.0.5005.27" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 71 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "102.0.5005.61" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 72 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "103.0.5060.24" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 73 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "103.0.5060.53" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 74 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "103.0.5060.134" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 75 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "104.0.5112.20" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 76 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "104.0.5112.29" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 77 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "104.0.5112.79" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 78 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "105.0.5195.19" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 79 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "105.0.5195.52" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 80 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "106.0.5249.21" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 81 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "106.0.5249.61" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 82 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "107.0.5304.18" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 83 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "107.0.5304.62" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 84 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "108.0.5359.22" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 85 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "108.0.5359.71" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 86 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "109.0.5414.25" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 87 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "109.0.5414.74" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 88 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "110.0.5481.30" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 89 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "110.0.5481.77" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 90 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "111.0.5563.19" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 91 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "111.0.5563.41" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 92 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "111.0.5563.64" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 93 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "112.0.5615.28" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 94 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "112.0.5615.49" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 95 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "113.0.5672.24" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 96 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "113.0.5672.63" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            TempI = 97 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "114.0.5735.16" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
            ' This is the last slot, index 98, matching the upper bound from the ReDim above.
            ' Adding entries also needs a larger ReDim.
            TempI = 98 : ChromeDriverTemp(TempI) = "" : ChromeDriverTemp(TempI) = "114.0.5735.90" : ChromeDriver(TempI) = Split(ChromeDriverTemp(TempI), ".")(0).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(1).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(2).Trim.PadLeft(4, "0"c) & Split(ChromeDriverTemp(TempI), ".")(3).Trim.PadLeft(4, "0"c) : ChromeDriverLink(TempI) = "https://www.driverstore.example/Upload/" & "chromedriver_" & ChromeDriverTemp(TempI) & ".zip"
        End If
        ' If the App Paths key or its Path value is absent, GetValue returns Nothing and ToString
        ' raises. That assignment is skipped, ChromePath stays empty, and the not-installed branch
        ' runs.
        ChromeDriverExe = "" : ChromePath = "" : ChromePath = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\chrome.exe", "Path", Nothing).ToString.Trim
        ' Empty means no registered browser install was found, whether the key is missing or its
        ' value is blank.
        If ChromePath = "" Then
            ' TempI receives the MsgBox result, which is compared against vbYes next.
            TempI = MsgBox("Bu bilgisayarda, Chrome Web Tarayıcının herhangi bir sürümü tespit edilemedi." & _
            " Uygulamanın çalışması için Chrome Web Tarayıcının sisteminizde kurulu olması gerekir." & " Uygulama kapatılacak." & vbNewLine & vbNewLine & _
            "Chrome Web Tarayıcıyı şimdi kurmak ister misiniz?", vbYesNo + vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            ' Yes runs that menu item's click handler with no sender or event args before the form
            ' closes; No goes straight to closing.
            If TempI = vbYes Then ToolStripMenuItem7_Click(Nothing, Nothing)
            ' This exit leaves the timers stopped, since StartTimers is not called on this path.
            Me.Close()
            Exit Sub
        End If
        ' The profile path is built on the same drive as the browser install, under Users\ and the
        ' login name. An install under C:\Program Files gives a path starting C:\Users\, so
        ' profiles are assumed to live on that drive.
        ChromeProfilePath = System.IO.Path.GetPathRoot(ChromePath).Trim & "Users\" & Environment.UserName.Trim & "\AppData\Local\Google\Chrome\User Data\Default"
        ' Declared as Object so the same variable can hold the dotted version string and then the
        ' padded key.
        Dim chVersion As Object = ""
        ' The version is read from the file version resource of the executable in the registered
        ' folder.
        chVersion = Diagnostics.FileVersionInfo.GetVersionInfo(ChromePath & "\chrome.exe").FileVersion.Trim
        ' Builds the same four-digits-per-part key as the driver list, so the two compare as
        ' strings. A version with fewer than four parts makes this statement raise and be skipped.
        ' The dotted string it leaves matches no key, so the newest-entry rule below applies.
        chVersion = Split(chVersion, ".")(0).Trim.PadLeft(4, "0"c) & Split(chVersion, ".")(1).Trim.PadLeft(4, "0"c) & Split(chVersion, ".")(2).Trim.PadLeft(4, "0"c) & Split(chVersion, ".")(3).Trim.PadLeft(4, "0"c)
        ' Both are cleared so a result from an earlier call never counts as a match here.
        UygunDriver = "" : UygunLink = ""
        ' Pass one looks for an exact four-part match, scanning from the highest index down and
        ' stopping at the first hit.
        For k As Integer = ChromeDriver.GetUpperBound(0) To ChromeDriver.GetLowerBound(0) Step -1
            If chVersion = ChromeDriver(k) Then
                ' The link is taken from the same index as the key, relying on the two arrays
                ' staying aligned.
                UygunDriver = ChromeDriver(k) : UygunLink = ChromeDriverLink(k) : Exit For
            End If
        Next
        ' Each later pass compares a shorter key prefix, four characters per version part: 12
        ' characters covers the first three parts, 8 the first two, and 4 only the major.
        If UygunDriver = "" Then
            For k As Integer = ChromeDriver.GetUpperBound(0) To ChromeDriver.GetLowerBound(0) Step -1
                ' E.g. browser key "0114000057350199" has no exact entry, but its first 12
                ' characters "011400005735" match "0114000057350090". That driver is chosen, and
                ' scanning downward picks the highest such index.
                If Strings.Left(chVersion, 12) = Strings.Left(ChromeDriver(k), 12) Then UygunDriver = ChromeDriver(k) : UygunLink = ChromeDriverLink(k) : Exit For
            Next
        End If
        ' Reached only when no entry shares the first three parts.
        If UygunDriver = "" Then
            For k As Integer = ChromeDriver.GetUpperBound(0) To ChromeDriver.GetLowerBound(0) Step -1
                ' Matches the first two parts only, taking the highest-indexed entry that agrees
                ' on them.
                If Strings.Left(chVersion, 8) = Strings.Left(ChromeDriver(k), 8) Then UygunDriver = ChromeDriver(k) : UygunLink = ChromeDriverLink(k) : Exit For
            Next
        End If
        ' Reached only when no entry shares even the first two parts.
        If UygunDriver = "" Then
            For k As Integer = ChromeDriver.GetUpperBound(0) To ChromeDriver.GetLowerBound(0) Step -1
                ' Matches the major version alone, taking the highest-indexed entry with that
                ' major.
                If Strings.Left(chVersion, 4) = Strings.Left(ChromeDriver(k), 4) Then UygunDriver = ChromeDriver(k) : UygunLink = ChromeDriverLink(k) : Exit For
            Next
        End If
        ' With no prefix match at all, the entry at the upper bound is taken, which is the newest
        ' when the list is in ascending order.
        If UygunDriver = "" Then UygunDriver = ChromeDriver(ChromeDriver.GetUpperBound(0)) : UygunLink = ChromeDriverLink(ChromeDriver.GetUpperBound(0))
        ' UygunDriver can still be empty, for instance when ChromeDriver is Nothing, since
        ' indexing it raises and each assignment is skipped. Timers then resume and nothing is
        ' downloaded.
        If UygunDriver = "" Then
            ' Timers are restored before this early exit, unlike on the close path above.
            StartTimers(timerState)
            Exit Sub
        End If

        ' Strips the fixed upload prefix and the ".zip" suffix from the link to recover the dotted
        ' version. A link ending "chromedriver_114.0.5735.90.zip" gives "114.0.5735.90", which is
        ' used for file names and for the second download source.
        Dim chLastLink As Object = Split(Split(UygunLink, "https://www.driverstore.example/Upload/chromedriver_")(1).Trim, ".zip")(0).Trim
        ' The service name is fixed to the standard executable name, whichever file
        ' ChromeDriverExe ends up pointing at.
        ChromeDriverServiceName = "chromedriver.exe"

        ' A chromedriver_test.exe in the application folder takes priority and skips the whole
        ' download.
        If System.IO.File.Exists(AppPath & "\chromedriver_test.exe") = True Then
            ' ChromeDriverExe points at the test file directly; no zip is fetched or extracted.
            ChromeDriverExe = AppPath & "\chromedriver_test.exe"
        ElseIf IsI = True Then
            ' A leftover zip of the same name is removed first, so the existence checks below only
            ' see a fresh download. Deleting a missing file raises nothing.
            IO.File.Delete(AppPath & "\chromedriver_" & chLastLink & ".zip")
            ' When DownloadProgress reports success, the loop waits until the file appears, the
            ' user cancels via bCancel, or 90 seconds pass. Math.Abs makes a backward clock jump
            ' count as elapsed time instead of stalling the wait.
            If DownloadProgress(UygunLink, AppPath & "\chromedriver_" & chLastLink & ".zip", "chromedriver_" & chLastLink & ".zip", ToolStripProgressBar1, True, True, True) = True Then
                ' n marks when the wait began; DateDiff against it gives the elapsed seconds.
                n = Now
                Do
                    ' DoEvents lets the form repaint, update the progress bar and handle the
                    ' cancel action while this loop spins.
                    Application.DoEvents()
                Loop Until bCancel = True Or System.IO.File.Exists(AppPath & "\chromedriver_" & chLastLink & ".zip") = True Or Math.Abs(DateDiff(DateInterval.Second, n, Now)) >= 90
            End If
            ' The second source is tried only when the first left no zip on disk. It uses the same
            ' file name and the same 90-second wait.
            If IO.File.Exists(AppPath & "\chromedriver_" & chLastLink & ".zip") = False Then
                ' The second source's address is built from the same dotted version and saves to
                ' the same zip path as the first.
                If DownloadProgress("http://mirror.example/Files/chromedrivers/chromedriver_" & chLastLink & ".zip", AppPath & "\chromedriver_" & chLastLink & ".zip", "chromedriver_" & chLastLink & ".zip", ToolStripProgressBar1, True, True, True) = True Then
                    n = Now
                    Do
                        Application.DoEvents()
                    Loop Until bCancel = True Or System.IO.File.Exists(AppPath & "\chromedriver_" & chLastLink & ".zip") = True Or Math.Abs(DateDiff(DateInterval.Second, n, Now)) >= 90
                End If
            End If
            ' This wait has no time limit: it ends only when FileInUse reports the zip free or
            ' bCancel is set.
            If IO.File.Exists(AppPath & "\chromedriver_" & chLastLink & ".zip") = True Then
                Do
                    Application.DoEvents()
                Loop Until bCancel = True Or Not FileInUse(AppPath & "\chromedriver_" & chLastLink & ".zip")
                ' Cleared so the check after extraction reports only a failure of the delete or of
                ' the extraction.
                Err.Clear()
                ' The two-argument ExtractToDirectory raises if a file it writes already exists,
                ' so the old executable must be removed first. If the old executable is locked,
                ' this delete fails and the extraction then fails as well.
                IO.File.Delete(AppPath & "\chromedriver.exe")
                ' The archive must hold chromedriver.exe at its root for the file to land directly
                ' in the application folder, which is where the next steps look.
                ExtractToDirectory(AppPath & "\chromedriver_" & chLastLink & ".zip", AppPath)
                If Err.Number <> 0 Then WriteLog(Err, MethodBase.GetCurrentMethod.Name, "")
                ' Starts a fresh 90-second timer for the extracted executable to appear, unless
                ' the user cancels first.
                n = Now
                Do
                    Application.DoEvents()
                Loop Until bCancel = True Or System.IO.File.Exists(AppPath & "\chromedriver.exe") = True Or Math.Abs(DateDiff(DateInterval.Second, n, Now)) >= 90
                ' If the executable never appeared within the wait, ChromeDriverExe stays empty
                ' and the manual-download prompt below is shown.
                If System.IO.File.Exists(AppPath & "\chromedriver.exe") = True Then
                    ' Again there is no time limit: only a free file or bCancel ends this wait,
                    ' after which the path is published in ChromeDriverExe.
                    Do
                        Application.DoEvents()
                    Loop Until bCancel = True Or Not FileInUse(AppPath & "\chromedriver.exe")
                    ChromeDriverExe = AppPath & "\chromedriver.exe"
                End If
                ' The downloaded archive is removed whether or not extraction produced the
                ' executable.
                System.IO.File.Delete(AppPath & "\chromedriver_" & chLastLink & ".zip")
            End If
        End If

        ' Sweeps every chromedriver*.zip in the application folder, including archives from other
        ' versions or earlier runs, but not those in subfolders.
        For Each fn In IO.Directory.GetFiles(AppPath, "chromedriver*.zip", IO.SearchOption.TopDirectoryOnly)
            ' Deleting a file that is still locked raises and is skipped, leaving that file for a
            ' later run.
            IO.File.Delete(fn)
        Next
        ' Reached with an empty path when both downloads or the extraction failed, or when the
        ' user cancelled.
        If ChromeDriverExe = "" Then
            ' The message embeds the chosen dotted version in the page address and in the
            ' instructions. Only a Yes answer leads to any further action.
            If MsgBox("ChromeDriver eklentisi tespit edilemedi." & vbNewLine & vbNewLine & _
            "http://chromedriver.storage.googleapis.com/index.html?path=" & chLastLink & "/" & vbNewLine & _
            vbNewLine & "adresinden 'CHROMEDRIVER_WIN32.ZIP' dosyasını uygulama klasörüne indirerek açın ve içindeki " & _
            "'CHROMEDRIVER.EXE' dosyasını çıkarın ve ismini 'CHROMEDRIVER_" & chLastLink & ".EXE' olarak değiştirin." & vbNewLine & vbNewLine & _
            "İndirmek için siteye gitmek istiyor musunuz?" & vbNewLine & vbNewLine & _
            "(Bu adres hafızaya kopyalandı)", vbYesNo + vbInformation, "Elreto Uzlaştırmacı Uygulaması") = vbYes Then
                ' The address is copied only after the user answers Yes.
                Clipboard.Clear()
                Clipboard.SetText("http://chromedriver.storage.googleapis.com/index.html?path=" & chLastLink & "/")
                ' UseShellExecute with a web address as FileName hands it to the shell, which
                ' opens it with the system's default handler for web addresses.
                Dim f_Start As New ProcessStartInfo With {.WorkingDirectory = AppPath, .UseShellExecute = True, .FileName = "http://chromedriver.storage.googleapis.com/index.html?path=" & chLastLink & "/"}
                System.Diagnostics.Process.Start(f_Start)
            End If
        End If
        ' Normal end: timers are restored to the state captured at the start, whether or not a
        ' driver executable was found.
        StartTimers(timerState)
    End Sub
End Class
