' Runs Selenium driver queries and plain HTTP GETs on worker threads and hands their results back
' to the form. Most methods follow one pattern: build a thread whose lambda writes into the
' closure local outRes, add it to WaitThread, start it, spin with Application.DoEvents until it
' ends so window messages keep being processed, then call RemoveWaitThread and return outRes.
' Failures inside the worker are logged through WriteLog and become an empty string instead of an
' exception. The shared driver, the AllCook cookie list and the WaitThread list come from the rest
' of the form. GetHttpSync alone returns without waiting for its worker.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Net
Imports OpenQA.Selenium

Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' Issues a GET on a background thread and returns right after starting it. Inside, a Do loop
    ''' repeats the whole attempt only when it throws while isConnected is true and under five
    ''' seconds have passed; every other outcome, success included, reaches Exit Do after one pass.
    ''' </summary>
    Sub GetHttpSync(ByVal Link As String,
                     Optional Header As Boolean = False, Optional ByVal GetRedirectUrl As Boolean = False, Optional ByVal QmTime As Boolean = False)
        Dim CurrentThread As Thread
        Dim outRes As String
        Dim errDescription As Object
        Dim errMessage As Object
        Dim ICmdLine As Object

        Dim r As New Thread(
            Sub()
                ' Start time of the first attempt. Both the TLS choice and the retry window are
                ' measured from it, so it sits outside the loop and is not reset on retry.
                Dim baslangicTarih As DateTime = Now

                Do
                    Try
                        CurrentThread = Thread.CurrentThread
                        Dim webRequest As HttpWebRequest = Nothing
                        Dim webResponse As HttpWebResponse = Nothing
                        Dim cachePolicy As System.Net.Cache.HttpRequestCachePolicy = Nothing
                        Dim cookieContainer As New CookieContainer

                        ' Selenium cookies are copied into a new container on every attempt, each
                        ' one registered against Link's Uri. A relative or malformed Link makes
                        ' New Uri throw here, which is handled like any request failure.
                        If AllCook IsNot Nothing Then
                            If AllCook.Count > 0 Then
                                For Each Cookie As OpenQA.Selenium.Cookie In AllCook
                                    cookieContainer.Add(New Uri(Link), New System.Net.Cookie With {
                                        .Domain = Cookie.Domain,
                                        .Name = Cookie.Name,
                                        .Path = Cookie.Path,
                                        .Value = Cookie.Value})
                                Next
                            End If
                        End If

                        webRequest = HttpWebRequest.Create(Link)

                        If (webRequest IsNot Nothing) Then
                            ' NoCacheNoStore means every attempt, retries included, goes to the
                            ' server instead of a local cache.
                            cachePolicy = New System.Net.Cache.HttpRequestCachePolicy(System.Net.Cache.HttpRequestCacheLevel.NoCacheNoStore)
                            webRequest.CachePolicy = cachePolicy
                            ' With redirects off, a 3xx reply is returned as the response itself
                            ' rather than followed to its target.
                            webRequest.AllowAutoRedirect = False
                            webRequest.PreAuthenticate = True
                            webRequest.Proxy = System.Net.WebRequest.DefaultWebProxy
                            webRequest.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
                            ' All three limits are in milliseconds, so each phase may take up to
                            ' 100 seconds before the request throws.
                            webRequest.Timeout = 100000
                            webRequest.ReadWriteTimeout = 100000
                            webRequest.ContinueTimeout = 100000
                            webRequest.KeepAlive = False
                            webRequest.ImpersonationLevel = System.Security.Principal.TokenImpersonationLevel.Impersonation
                            webRequest.MaximumResponseHeadersLength = System.Net.HttpWebRequest.DefaultMaximumResponseHeadersLength
                            webRequest.CookieContainer = cookieContainer

                            ' ServicePointManager settings are process-wide: they are reassigned
                            ' on every attempt and apply to every other request the application
                            ' makes, not just this one.
                            ServicePointManager.DefaultConnectionLimit = 500
                            ServicePointManager.Expect100Continue = True

                            ' -1 makes resolved DNS entries never expire for the process.
                            ServicePointManager.DnsRefreshTimeout = -1
                            ServicePointManager.EnableDnsRoundRobin = False

                            ' DateDiff counts whole second boundaries crossed, and Math.Abs covers
                            ' a clock moved backwards. Attempts that start at a difference of 0 to
                            ' 3 force TLS 1.2; one that starts at 4 assigns Nothing, the zero
                            ' value of the enum. Example: a failure at difference 2 retries with
                            ' TLS 1.2; a failure at difference 4 retries once more with the zero
                            ' value.
                            If Math.Abs(DateDiff(DateInterval.Second, baslangicTarih, Now)) < 4 Then
                                ServicePointManager.SecurityProtocol =
                                        SecurityProtocolType.Tls12
                            Else
                                ServicePointManager.SecurityProtocol = Nothing
                            End If

                            ' GetResponse throws for timeouts, connection failures and 4xx/5xx
                            ' statuses, sending control to the Catch.
                            webResponse = webRequest.GetResponse

                            If webRequest.HaveResponse Then
                                If webResponse IsNot Nothing Then
                                    ' The whole body is read as text into outRes, using
                                    ' StreamReader's default encoding detection.
                                    Using readStream = New StreamReader(webResponse.GetResponseStream())
                                        outRes = readStream.ReadToEnd()
                                    End Using
                                End If
                            End If

                            cachePolicy = Nothing

                            If webResponse IsNot Nothing Then
                                ' Closing the response frees its connection; Abort afterwards
                                ' cancels anything still pending on the request before both
                                ' references are dropped.
                                webResponse.Close()
                            End If

                            webResponse = Nothing

                            If webRequest IsNot Nothing Then
                                webRequest.Abort()
                            End If

                            webRequest = Nothing

                        End If

                    Catch ex As Exception
                        ' Retry rule: only while isConnected is true and fewer than five second
                        ' boundaries have passed. And evaluates both sides. Example: a timeout
                        ' after 100 seconds is far past the window, so it is logged instead of
                        ' retried.
                        If isConnected And Math.Abs(DateDiff(DateInterval.Second, baslangicTarih, Now)) < 5 Then
                            Continue Do
                        End If
                        errDescription = Err.Description
                        errMessage = ex.Message.ToString
                        ' ICmdLine is never assigned here, so the comparisons with "" are false,
                        ' no parentheses are added, and the log label is just the current method's
                        ' name.
                        WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        outRes = ""
                        ' Exit Try skips to the Exit Do below, so a failure outside the retry
                        ' window ends the loop with outRes cleared.
                        Exit Try
                    End Try
                    Exit Do
                Loop

            End Sub)

        r.Start()
        ' Sleep(0) only gives up the rest of the time slice; it does not wait for the request to
        ' finish.
        Thread.Sleep(0)

    End Sub

    ''' <summary>
    ''' Fetches Link and returns the body text, blocking the caller until the worker ends. Only a
    ''' 200 reply yields text; other statuses and any failure give "". This worker is not added to
    ''' WaitThread.
    ''' </summary>
    Private Function GetHttpXMLRES(ByVal Link As String, Optional ByVal RefLink As String = "") As String
        Dim outRes As String = ""
        Dim CurrentThread As Thread
        Dim errDescription As Object
        Dim errMessage As Object
        Dim ICmdLine As Object
        outRes = ""
        Try
            Dim r As New Thread(
                  Sub()
                      Try
                          CurrentThread = Thread.CurrentThread
                          Dim cookieContainer As New CookieContainer
                          Dim httpRequest As System.Net.HttpWebRequest
                          ' Uses the system proxy and the current user's default credentials;
                          ' redirects keep the default automatic following.
                          httpRequest = WebRequest.Create(Link)
                          httpRequest.UseDefaultCredentials = True
                          httpRequest.Proxy = WebRequest.GetSystemWebProxy()
                          httpRequest.Proxy.Credentials = CredentialCache.DefaultCredentials
                          If AllCook IsNot Nothing Then
                              If AllCook.Count > 0 Then
                                  For Each Cookie As OpenQA.Selenium.Cookie In AllCook
                                      ' Cookies are bound to the parsed RequestUri, so they are
                                      ' sent only where their domain and path match it.
                                      cookieContainer.Add(httpRequest.RequestUri, New System.Net.Cookie With {
                                          .Domain = Cookie.Domain,
                                          .Name = Cookie.Name,
                                          .Value = Cookie.Value,
                                          .Path = Cookie.Path})
                                  Next
                              End If
                          End If

                          httpRequest.CookieContainer = cookieContainer

                          Using httpResponse As System.Net.HttpWebResponse = CType(httpRequest.GetResponse(), System.Net.HttpWebResponse)

                              ' Only exactly 200 yields text; for example a 204 or 206 reply
                              ' leaves outRes as "".
                              If httpResponse.StatusCode = Net.HttpStatusCode.OK Then
                                  Using receiveStream As Stream = httpResponse.GetResponseStream()

                                      Using sr As New StreamReader(receiveStream)

                                          outRes = ""
                                          outRes = sr.ReadToEnd()

                                      End Using
                                  End Using
                              End If
                          End Using
                          ' Abort runs after the response is disposed and cancels any remaining
                          ' work on the request.
                          httpRequest.Abort()
                      Catch ex As Exception
                          errDescription = Err.Description
                          errMessage = ex.Message.ToString
                          WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                          outRes = ""
                      End Try
                  End Sub)
            r.Start()
            ' Loops while the worker is alive, calling DoEvents each pass so the form keeps
            ' handling messages, including user input, during the wait.
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop
            ' outRes is read only after the worker has ended, so it holds the worker's last write.
            Return outRes

        Catch ex As Exception
            errDescription = Err.Description
            errMessage = ex.Message.ToString
            WriteLog(Err, "" + IIf(ICmdLine <> "", "(", "") + MethodBase.GetCurrentMethod.Name + IIf(ICmdLine <> "", ")", ""), "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Executes val as JavaScript in the driver's current page and returns the result converted to
    ''' a string. SenkronCookie is given the same text first.
    ''' </summary>
    Function GetJavaVar(ByVal val As String) As String
        Dim outRes As String = ""
        Dim ScriptThread As Thread
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim x As Object
        Dim ICmdLine As Object
        Try
            ScriptThread = New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread
                    Try
                        Try
                            ' Errors from SenkronCookie are swallowed so the script still runs.
                            SenkronCookie(val)
                        Catch ex As Exception
                        End Try
                        ' ExecuteScript returns a .NET object for the script's return value; a
                        ' script without a return gives Nothing.
                        x = driver.ExecuteScript(val)
                        ' Convert.ToString turns Nothing into "", so a script that returns nothing
                        ' and one that fails both yield "".
                        outRes = Convert.ToString(x)
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                    End Try

                End Sub)

            ' The worker is registered in WaitThread before it starts and removed only after the
            ' wait loop sees it finish.
            WaitThread.Add(ScriptThread)
            ScriptThread.Start()
            Do Until Not ScriptThread.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(ScriptThread)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the current page's document.title through the same worker-and-wait pattern, or ""
    ''' when the script call fails.
    ''' </summary>
    Public Function GetTitle() As String
        Dim outRes As String = ""
        Dim ScriptThread As Thread
        Dim ErrMsg As String = ""
        Dim Title As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object
        Try
            ScriptThread = New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        ' The object from ExecuteScript is implicitly converted to String when
                        ' assigned to Title.
                        Title = driver.ExecuteScript("return document.title")
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                    End Try

                End Sub)

            WaitThread.Add(ScriptThread)
            ScriptThread.Start()
            Do Until Not ScriptThread.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(ScriptThread)

            If ErrMsg = "TimeOut" Then
                Return ""
            Else
                Return Title
            End If

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the driver's current URL, read on a worker thread; a driver error is logged and
    ''' gives "".
    ''' </summary>
    Function GetDocumentLocation(ByVal NetThread As Thread) As String
        Dim outRes As String = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object
        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        outRes = driver.Url
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reloads the current page through the driver and waits until the reload call returns. outRes
    ''' is never set, so the result is always "" and only the reload matters.
    ''' </summary>
    Function DriverRefresh() As String
        Dim outRes As String = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object
        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        driver.Navigate.Refresh()
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop
            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Dim errDescription As Object = Err.Description
            Dim errMessage As Object = ex.Message.ToString
            ' This outer handler covers failures outside the worker, such as starting the thread
            ' or the wait loop; worker errors are logged by the inner Catch.
            WriteLog(Err, "" + IIf(ICmdLine <> "", "(", "") + MethodBase.GetCurrentMethod.Name + IIf(ICmdLine <> "", ")", ""), "")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the rendered text of the page body through the worker-and-wait pattern.
    ''' </summary>
    Function GetBodyOuterText() As String
        Dim outRes As String = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object
        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        ' GetAttribute reads outerText from the body element. A page without a
                        ' body makes FindElement throw, which is logged and leaves "".
                        outRes = driver.FindElement(By.TagName("body")).GetAttribute("outerText")
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop
            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Dim errDescription As Object = Err.Description
            Dim errMessage As Object = ex.Message.ToString
            WriteLog(Err, "" + IIf(ICmdLine <> "", "(", "") + MethodBase.GetCurrentMethod.Name + IIf(ICmdLine <> "", ")", ""), "")
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the driver's page source as the browser currently serializes it. The outer Catch
    ''' returns "" without logging.
    ''' </summary>
    Private Function GetPageSource() As String
        Dim outRes As String = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object
        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        outRes = driver.PageSource
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Dim errDescription As Object = Err.Description
            Dim errMessage As Object = ex.Message.ToString
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Reports whether the first element with class ElmentClass is displayed. The Boolean kept in
    ''' the Object outRes becomes "True" or "False" on return, and "" when no element matches. The
    ''' other IsElementHasClass methods follow the same lookup and wait.
    ''' </summary>
    Function IsElementHasClassDisplayed(ByVal ElmentClass As String) As String
        Dim outRes As Object = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object

        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        ' FindElement returns the first match in document order and throws when
                        ' none exists, so a missing class lands in the Catch.
                        outRes = driver.FindElement(By.ClassName(ElmentClass)).Displayed
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        ' Resetting outRes keeps a failed lookup distinct from "False".
                        outRes = ""
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as IsElementHasClassDisplayed, returning the element's Enabled flag as "True" or
    ''' "False", or "" when the class matches nothing.
    ''' </summary>
    Function IsElementHasClassEnabled(ByVal ElmentClass As String) As String
        Dim outRes As Object = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object

        Try
            Dim r As New Thread(
                Sub()

                    CurrentThread = Thread.CurrentThread

                    Try
                        outRes = driver.FindElement(By.ClassName(ElmentClass)).Enabled
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        outRes = ""
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching element's position as text, or "" on failure.
    ''' </summary>
    Function IsElementHasClassLocation(ByVal ElmentClass As String) As String
        Dim outRes As Object = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object

        Try
            Dim r As New Thread(
                Sub()

                    CurrentThread = Thread.CurrentThread

                    Try
                        ' Location is a System.Drawing.Point, whose ToString gives text such as
                        ' "{X=10,Y=20}".
                        outRes = driver.FindElement(By.ClassName(ElmentClass)).Location.ToString()
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        outRes = ""
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the Selected flag of the first matching element, meaningful for options, checkboxes
    ''' and radio inputs, as "True" or "False", or "" on failure.
    ''' </summary>
    Function IsElementHasClassSelected(ByVal ElmentClass As String) As String
        Dim outRes As Object = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object

        Try
            Dim r As New Thread(
                Sub()

                    CurrentThread = Thread.CurrentThread

                    Try
                        outRes = driver.FindElement(By.ClassName(ElmentClass)).Selected
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        outRes = ""
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the first matching element's rendered size as text, or "" on failure.
    ''' </summary>
    Function IsElementHasClassSize(ByVal ElmentClass As String) As String
        Dim outRes As Object = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object

        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        ' Size is a System.Drawing.Size, whose ToString gives text such as
                        ' "{Width=120, Height=30}".
                        outRes = driver.FindElement(By.ClassName(ElmentClass)).Size.ToString()
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        outRes = ""
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the tag name of the first element carrying the class, or "" when none matches.
    ''' </summary>
    Function IsElementHasClassTagName(ByVal ElmentClass As String) As String
        Dim outRes As Object = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object

        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        outRes = driver.FindElement(By.ClassName(ElmentClass)).TagName
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        outRes = ""
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns the visible text of the first matching element, or "" on failure; text hidden from
    ''' display is not included by the driver.
    ''' </summary>
    Function IsElementHasClassText(ByVal ElmentClass As String) As String
        Dim outRes As Object = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object

        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        outRes = driver.FindElement(By.ClassName(ElmentClass)).Text
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        outRes = ""
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads the DOM property named ElmentAttribute from the first element with class ElmentClass
    ''' and returns it converted to String; a failed lookup gives "".
    ''' </summary>
    Function IsElementHasClassAttribute(ByVal ElmentClass As String, ByVal ElmentAttribute As String) As String
        Dim outRes As Object = ""
        Dim errmsg As String = ""
        Dim CurrentThread As Thread
        Dim ICmdLine As Object

        Try
            Dim r As New Thread(
                Sub()
                    CurrentThread = Thread.CurrentThread

                    Try
                        ' GetProperty reads the live DOM property rather than the markup
                        ' attribute, so a value such as an input's current value reflects what was
                        ' typed.
                        outRes = driver.FindElement(By.ClassName(ElmentClass)).GetProperty(ElmentAttribute)
                    Catch ex As Exception
                        MainModule.WriteLog(Err, ICmdLine & IIf(ICmdLine <> "", "(", "") & MethodBase.GetCurrentMethod.Name & IIf(ICmdLine <> "", ")", ""), "")
                        outRes = ""
                    End Try

                End Sub)
            WaitThread.Add(r)
            r.Start()
            Do Until Not r.IsAlive = True : Application.DoEvents() : Loop

            RemoveWaitThread(r)
            Return outRes

        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
