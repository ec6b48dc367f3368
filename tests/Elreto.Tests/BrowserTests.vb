Imports System.IO
Imports System.Net
Imports OpenQA.Selenium.Chrome

''' <summary>
''' The browser step that runs here: Debian's chromium, headless, through chromium-driver, on a
''' loopback address that this test serves. The page sets a session cookie; the data answers only
''' within that session, as the portal's .ajx addresses do for the program.
''' </summary>
Public Class BrowserTests

    ''' <summary>The root address of a loopback port that nothing listens on yet.</summary>
    Friend Shared Function FreeRoot() As String
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim root As String = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port & "/"
        probe.Stop()
        Return root
    End Function

    Private Shared Sub Serve(listener As HttpListener)
        Do While listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch ex As HttpListenerException
                Exit Do
            End Try
            Dim body As String
            If ctx.Request.Url.AbsolutePath = "/data.json" Then
                ctx.Response.ContentType = "application/json; charset=utf-8"
                body = If(ctx.Request.Cookies("SID")?.Value = "s1", "{""adi"":""AYŞE"",""soyadi"":""YILMAZ""}", "{""errorCode"":""nosessionobject""}")
            Else
                ctx.Response.ContentType = "text/html; charset=utf-8"
                ctx.Response.AppendHeader("Set-Cookie", "SID=s1; Path=/")
                body = "<html><body>Elreto</body></html>"
            End If
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

    ''' <summary>Runs a step on the served page, in a new browser with its own profile.</summary>
    Private Shared Sub OnThePage(stepOnPage As Action(Of ChromeDriver, String))
        Dim root As String = FreeRoot()
        Dim profile As String = Path.Combine(Path.GetTempPath(), "elreto-chromium-" & Guid.NewGuid.ToString("N"))
        Using listener As New HttpListener
            listener.Prefixes.Add(root)
            listener.Start()
            Dim server As New Threading.Thread(Sub() Serve(listener)) With {.IsBackground = True}
            server.Start()
            Dim service As ChromeDriverService = ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver")
            service.SuppressInitialDiagnosticInformation = True
            Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
            options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--disable-background-networking", "--disable-component-update",
                                 "--disable-sync", "--no-first-run", "--user-data-dir=" & profile)
            Using driver As New ChromeDriver(service, options)
                Try
                    driver.Navigate().GoToUrl(root)
                    stepOnPage(driver, root)
                Finally
                    driver.Quit()
                End Try
            End Using
            listener.Stop()
        End Using
        Directory.Delete(profile, True)
    End Sub

    <Fact>
    Public Sub LoadHTML_FetchesAnAddressWithinTheBrowsersSession()
        OnThePage(Sub(driver, root) Assert.Equal("{""adi"":""AYŞE"",""soyadi"":""YILMAZ""}", driver.LoadHTML(root & "data.json")))
    End Sub

    ''' <summary>
    ''' The page has no JSESSIONID. No Chrome window of the program's own is known here, so the
    ''' wait ends at once through the cancel exit, with the click possibly still running.
    ''' </summary>
    <Fact>
    Public Sub ChromeElement_WaitingForASessionCookieNotYetSet_EndsItsWaitWithoutAnError()
        OnThePage(Sub(driver, root)
                      Dim frm As New MainFrm With {.driver = driver}
                      Assert.Equal("CANCEL", CallPrivate(frm, "Chrome_Element", "TagName~body~~ACTION~Click~", True))
                  End Sub)
    End Sub

End Class
