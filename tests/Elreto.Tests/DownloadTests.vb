Imports System.IO
Imports System.Net

''' <summary>
''' DownloadProgress, which fetches the program's update and chromedriver, from a web server on
''' this machine. Under Mono the curl step has no curl (README), so the web request does the work.
''' </summary>
Public Class DownloadTests

    <Fact>
    Public Sub Download_FollowsARedirect_AndSavesItsTarget()
        Dim site As String = BrowserTests.FreeRoot()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "elreto-download-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Using listener As New HttpListener
            listener.Prefixes.Add(site)
            listener.Start()
            Task.Run(Sub()
                         Do
                             Dim c As HttpListenerContext = listener.GetContext()
                             If c.Request.Url.AbsolutePath = "/moved" Then c.Response.StatusCode = 302 : c.Response.RedirectLocation = site & "chromedriver.zip"
                             Dim body As Byte() = Text.Encoding.UTF8.GetBytes(c.Request.Url.AbsolutePath)
                             c.Response.OutputStream.Write(body, 0, body.Length)
                             c.Response.Close()
                         Loop
                     End Sub)
            AppPath = folder
            Assert.True(DownloadProgress(site & "moved", Path.Combine(folder, "chromedriver.zip"), "chromedriver.zip", Nothing, False, False, False))
            Assert.Equal("/chromedriver.zip", File.ReadAllText(Path.Combine(folder, "chromedriver.zip")))
        End Using
        Directory.Delete(folder, True)
    End Sub

End Class
