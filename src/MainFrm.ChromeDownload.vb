' Drives a Selenium Chrome session so a portal viewer fetches documents into DownloadPath, then
' moves the finished files to their target paths. Chrome_Download_GetEvrakID and Chrome_Download
' each stop the timers, run the browser work on a worker task, and spin DoEvents on the UI thread
' until the task ends or a cancel condition appears. Cancellation is read from the shared flags
' bCancel, bCancelLoad, OnConnect with CancelConnect, and from CheckChrome. Chrome_Download queues
' one pipe-separated record per document in DList, and SaveDownloadedFiles later consumes those
' records. GetRealNodeForImage sets tree icons by matching tooltip lines.
Imports System.IO
Imports System.Threading
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.DevTools
Imports OpenQA.Selenium.Interactions
Imports OpenQA.Selenium.Support.UI
Imports Spire.Pdf
Imports Spire.Pdf.Widget

Partial Public Class MainFrm
    Inherits Form



    ''' <summary>
    ''' Returns "" without a driver and "CANCEL" on cancel. Otherwise it returns the evrakId query
    ''' value of Url, for example "123" for "...?evrakId=123&amp;x=1", or Nothing if the key is
    ''' absent. The iframe wait only delays the result and does not feed it.
    ''' </summary>
    Private Function Chrome_Download_GetEvrakID(Url As String) As String
        Dim tThread As Thread = Nothing
        Dim sEvrakUUid As String = ""
        If driver Is Nothing Then
            Return ""
        End If
        Dim mName As Object = System.Reflection.MethodBase.GetCurrentMethod().Name

        ' StopTimers returns the state that StartTimers needs, so every StartTimers call below
        ' passes this object back.
        Dim TimerState As Object = StopTimers()
        bCancelLoad = False
        Chrome_Download_GetEvrakID = ""
        bCancelLoad = False

        ' The worker thread is captured so the UI loop can abort it if a cancel arrives while
        ' Selenium is blocked.
        Using t As Task = Task.Run(Sub()
                                       tThread = Thread.CurrentThread

                                       sEvrakUUid = ""
                                       Dim ifrSrc As String
                                       ifrSrc = ""


                                       bCancelLoad = False
                                       TxtURL.Text = driver.Url


                                       ' Polls for at most 250 ms. If the iframe never appears,
                                       ' Until throws a timeout, which the surrounding Catch
                                       ' swallows.
                                       Dim UrlTypeWait As WebDriverWait = New WebDriverWait(driver, TimeSpan.FromMilliseconds(250))
                                       Dim ele As IWebElement


                                       Try

                                           ' FindElement throws when nothing matches. The lambda
                                           ' then returns Nothing, and Until keeps polling until
                                           ' the timeout.
                                           ele = UrlTypeWait.Until(Function()
                                                                       Dim elem As IWebElement = Nothing
                                                                       Try
                                                                           If (driver.FindElement(By.XPath("//*[@id='frameId']/div[2]/iframe")) IsNot Nothing) Then
                                                                               elem = driver.FindElement(By.XPath("//*[@id='frameId']/div[2]/iframe"))
                                                                           End If
                                                                       Catch
                                                                       End Try
                                                                       Return elem
                                                                   End Function)

                                           ' Exit Sub only ends the worker; the UI loop below
                                           ' notices the same flag and runs the cancel path.
                                           If MainModule.bCancel Or MainModule.bCancelLoad Or OnConnect And CancelConnect Or Not CheckChrome(False) Then Exit Sub

                                       Catch ex As Exception : End Try


                                       If bCancel Or bCancelLoad Or OnConnect And CancelConnect Or Not CheckChrome(False) Then Exit Sub


                                   End Sub)

            ' And binds tighter than Or, so OnConnect And CancelConnect is a single term. The loop
            ' ends on any cancel, on task completion, or when Chrome is gone.
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or OnConnect And CancelConnect Or t.IsCompleted Or Not CheckChrome(False, False)
            If bCancel Or bCancelLoad Or OnConnect And CancelConnect Or Not CheckChrome(False, False) Then
                ' The thread is aborted only while the task still runs. Wait then rethrows the
                ' abort or fault, which is swallowed.
                If tThread IsNot Nothing AndAlso Not t.IsCompleted Then tThread.Abort()
                Try : t.Wait() : Catch : End Try
                Chrome_Cancel()
                StartTimers(TimerState)
                Chrome_Download_GetEvrakID = "CANCEL"
                Exit Function
            End If
        End Using

        If Err.Number <> 0 Then
            mName = ""
            ' mName was just set to "", so both IIf parts yield "" and the log label is the bare
            ' method name.
            WriteLog(Err, mName & IIf(mName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(mName <> "", ")", ""), "")
        End If
        ' The portal saves a document as evrak_<evrakId>, the id that Url asks for.
        sEvrakUUid = System.Web.HttpUtility.ParseQueryString(New Uri(Url).Query)("evrakId")
        Chrome_Download_GetEvrakID = sEvrakUUid
        StartTimers(TimerState)
        Exit Function
    End Function
    ''' <summary>
    ''' Closes a warning the portal may open by itself over a document: a browser alert, or the
    ''' close button of a visible dialog.
    ''' </summary>
    Private Sub CheckUyariPopUp()
        Try
            driver.SwitchTo().Alert().Accept()
        Catch
        End Try
        Try
            For Each btn As IWebElement In driver.FindElements(By.CssSelector(".modal.in .close, .modal.show .close, .ui-dialog-titlebar-close"))
                If btn.Displayed Then btn.Click()
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Returns "EXIT" if DList already holds this evrakId, "CANCEL" on cancel, and otherwise cPath
    ''' &amp; "\evrak_" &amp; cEvrakId. Before returning that path it appends a record for
    ''' SaveDownloadedFiles.
    ''' </summary>
    Private Function Chrome_Download(cURL As String, cEvrakId As String, cPath As String, cShow As Boolean) As String
        Dim TimerState As Object = StopTimers()
        Dim mName As Object = System.Reflection.MethodBase.GetCurrentMethod().Name

        Dim sDosyaId As Object = ""
        ' Takes everything after the first "&dosyaId=". For example, "x?a=1&dosyaId=77&b=2" yields
        ' "77&b=2". A URL without that marker throws here.
        sDosyaId = Split(cURL, "&dosyaId=", -1, CompareMethod.Binary)(1).Trim
        bCancelLoad = False

        Chrome_Download = ""

        Dim bListControl As Object = False
        ' Field 1 of each record is "evrak_<id>", so a match means this document is already
        ' queued.
        For i1 As Integer = 0 To DList.Items.Count - 1
            If Split(DList.Items(i1).ToString, "|", -1, CompareMethod.Binary)(1).Trim = "evrak_" & cEvrakId Then
                bListControl = True
                Exit For
            End If
        Next

        If bListControl = True Then
            StartTimers(TimerState)
            TxtURL.Text = driver.Url
            Chrome_Download = "EXIT"
            Exit Function
        End If

        Dim tThread As Thread = Nothing
        Using t As Task = Task.Run(Sub()
                                       tThread = Thread.CurrentThread

                                       Dim ifrSrc As String
                                       ifrSrc = ""


                                       Dim UrlTypeWait = New WebDriverWait(driver, TimeSpan.FromMilliseconds(250))
                                       Dim ele As IWebElement

                                       ' The navigation is skipped entirely if a cancel is already
                                       ' pending.
                                       If Not bCancel AndAlso Not bCancelLoad AndAlso Not (OnConnect And CancelConnect) AndAlso CheckChrome(False) Then
                                           CheckUyariPopUp() 'Evraktan Yanıt ver denilerek otomatik açılabilen popup
                                           Threading.Thread.Sleep(150)
                                           bCancelLoad = False
                                           TxtURL.Text = driver.Url
                                           ' This Until is not wrapped in Try. A 250 ms timeout
                                           ' therefore ends the task faulted, the loop below
                                           ' treats it as completed, and the record is still
                                           ' queued.
                                           ele = UrlTypeWait.Until(Function()
                                                                       Dim elem As IWebElement = Nothing
                                                                       Try
                                                                           If (driver.FindElement(By.XPath("//*[@id='frameId']/div[2]/iframe")) IsNot Nothing) Then
                                                                               elem = driver.FindElement(By.XPath("//*[@id='frameId']/div[2]/iframe"))
                                                                           End If
                                                                       Catch
                                                                       End Try
                                                                       Return elem
                                                                   End Function)
                                           ' The document is asked for inside the viewer's iframe, so
                                           ' the portal page stays and Chrome saves the file in
                                           ' DownloadPath; then lookups go back to the page.
                                           driver.SwitchTo().Frame(ele)
                                           ' The script runs in the iframe's context, so only that
                                           ' frame navigates to cURL.
                                           driver.ExecuteScript("window.location.href = arguments[0];", cURL)
                                           driver.SwitchTo().DefaultContent()

                                       End If


                                       If bCancel OrElse bCancelLoad OrElse (OnConnect AndAlso CancelConnect) OrElse Not CheckChrome(False) Then Exit Sub
                                   End Sub)

            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or OnConnect And CancelConnect Or t.IsCompleted Or Not CheckChrome(False, False)

            If bCancel Or bCancelLoad Or OnConnect And CancelConnect Or Not CheckChrome(False, False) Then
                If tThread IsNot Nothing AndAlso Not t.IsCompleted Then tThread.Abort()
                Try : t.Wait() : Catch : End Try
                Chrome_Cancel()
                StartTimers(TimerState)
                TxtURL.Text = driver.Url
                Chrome_Download = "CANCEL"
                Exit Function
            End If
        End Using
        If Err.Number <> 0 Then
            mName = ""
            WriteLog(Err, mName & IIf(mName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(mName <> "", ")", ""), "")
        End If
        ' The record format is dosyaId|evrak_<id>|target path without extension|show flag, where
        ' the Boolean becomes "True" or "False".
        DList.Items.Add(sDosyaId & "|evrak_" & cEvrakId & "|" & cPath & "|" & cShow)

        ' The cancel-all button stays enabled while either list has pending work.
        btnTümİptal.Enabled = (ProcessList.Items.Count > 0) Or (DList.Items.Count > 0)

        Chrome_Download = cPath & "\evrak_" & cEvrakId

        Exit Function
    End Function

    ''' <summary>
    ''' Blocks until DList is empty. For each record it looks in DownloadPath for a file named by
    ''' field 1 with any extension and waits until the file is complete and not in use. It then
    ''' copies the file to field 2 plus its extension and removes the record. It returns
    ''' "dosyaId=evrakId=ext" entries joined by "~", or "". For example, record
    ''' "77|evrak_123|C:\D\a|True" with evrak_123.pdf gives C:\D\a.pdf, opens it, and returns
    ''' "77=123=pdf".
    ''' </summary>
    Private Function SaveDownloadedFiles() As String
        ' Any failing statement is skipped, so a missing file or folder does not stop the loop.
        On Error Resume Next

        Dim ALine, FilEx, ALine2, tmpFolder
        If DList.Items.Count > 0 Then
            SaveDownloadedFiles = ""
            Do
                If DList.Items.Count > 0 Then
GoNext:
                    For i As Integer = 0 To DList.Items.Count - 1
                        If DList.Items.Count = 0 Then GoTo chkFnsh
                        ALine = ""
                        ALine = DList.Items(i).ToString
                        Application.DoEvents()
                        For Each S As String In Directory.GetFiles(MainModule.DownloadPath, Split(ALine, "|", -1, CompareMethod.Binary)(1).Trim & ".*", SearchOption.TopDirectoryOnly)
                            If DList.Items.Count = 0 Then GoTo chkFnsh
                            ' Drops spaces and the dot, so ".PDF " becomes "PDF".
                            FilEx = Replace(Replace(Path.GetExtension(S).Trim, " ", ""), ".", "")
                            ' Turkish letters are folded to ASCII and then lowercased, so the
                            ' target extension is plain lowercase.
                            FilEx = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(FilEx, "Ç", "c"), "Ğ", "g"), "ı", "i"), "I", "i"), "İ", "i"), "Ö", "o"), "Ş", "s"), "Ü", "u")
                            FilEx = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(FilEx, "ç", "c"), "ğ", "g"), "ı", "i"), "I", "i"), "i", "i"), "ö", "o"), "ş", "s"), "ü", "u")
                            FilEx = FilEx.ToString.ToLower

                            ' Files still carrying Chrome's crdownload suffix are partial
                            ' downloads. The empty branch skips them until a later pass.
                            If InStr(1, FilEx, "crdownload", CompareMethod.Text) > 0 Then
                            Else
                                Application.DoEvents()

                                If Not MainModule.FileInUse(S) Then

                                    ALine2 = Split(Split(ALine, "|", -1, CompareMethod.Binary)(2).Trim, "\", -1, CompareMethod.Binary)
                                    tmpFolder = ""
                                    ' Creates every parent folder of the target. For example,
                                    ' "C:\D\a" walks "C:" and then "C:\D". An existing folder is
                                    ' left as it is.
                                    For FL As Integer = LBound(ALine2) To (UBound(ALine2) - 1)
                                        Application.DoEvents()
                                        tmpFolder = tmpFolder & IIf(tmpFolder <> "", "\", "") & ALine2(FL)
                                        My.Computer.FileSystem.CreateDirectory(tmpFolder)
                                    Next
                                    ' The old target is removed first so the copy can replace it.
                                    My.Computer.FileSystem.DeleteFile(Split(ALine, "|", -1, CompareMethod.Binary)(2).Trim & "." & FilEx)
                                    ' Clears the error raised when there was no old target to
                                    ' delete, so Err does not carry it forward.
                                    Err.Clear()
                                    My.Computer.FileSystem.CopyFile(S, Split(ALine, "|", -1, CompareMethod.Binary)(2).Trim & "." & FilEx)

                                    ' The download is deleted and reported only if the copy is
                                    ' actually present.
                                    If My.Computer.FileSystem.FileExists(Split(ALine, "|", -1, CompareMethod.Binary)(2).Trim & "." & FilEx) Then
                                        My.Computer.FileSystem.DeleteFile(S)
                                        If Split(ALine, "|", -1, CompareMethod.Binary)(3).Trim = "True" Then
                                            System.Diagnostics.Process.Start(Split(ALine, "|", -1, CompareMethod.Binary)(2).Trim & "." & FilEx)
                                        End If

                                        SaveDownloadedFiles = SaveDownloadedFiles & IIf(SaveDownloadedFiles <> "", "~", "") & Split(ALine, "|", -1, CompareMethod.Binary)(0).Trim & "=" & Replace(Split(ALine, "|", -1, CompareMethod.Binary)(1).Trim, "evrak_", "").Trim & "=" & FilEx
                                    End If
                                    ' The record is removed even when the copy failed. Removal
                                    ' shifts later indexes, so the scan restarts from the top.
                                    DList.Items.RemoveAt(i)
                                    GoTo GoNext
                                End If
                            End If
                        Next
                    Next
                End If
            Loop Until DList.Items.Count <= 0

' Reached either by GoTo when the list empties mid-scan or after the Do loop finishes.
chkFnsh:
            If SaveDownloadedFiles <> "" Then Exit Function
        End If
        SaveDownloadedFiles = ""
    End Function

    ''' <summary>
    ''' Walks sNode and all its descendants. It sets both image keys to sfType on each node whose
    ''' tooltip has a line equal to "Evrak ID:&lt;sEid&gt;". A match does not stop the descent into
    ''' child nodes.
    ''' </summary>
    Private Sub GetRealNodeForImage(ByVal sNode As TreeNode, sEid As String, sfType As String)

        On Error Resume Next
        Dim ToolTxt() As String
        ' Only CRLF separates lines here, so lines joined by a bare LF compare as one.
        ToolTxt = Split(sNode.ToolTipText, vbCrLf)

        For Each S As String In ToolTxt
            ' This is a case-insensitive match on each whole trimmed tooltip line.
            If StrComp(S.Trim, "Evrak ID:" & sEid, CompareMethod.Text) = 0 Then
                sNode.ImageKey = sfType
                sNode.SelectedImageKey = sfType
                Exit For
            End If
        Next

        ' ND is untyped, so it is an Object that is passed to the TreeNode parameter at run time.
        For Each ND In sNode.Nodes

            GetRealNodeForImage(ND, sEid, sfType)

        Next

    End Sub
End Class
