' Runs each Chrome driver call on a thread-pool task and keeps the form responsive while it waits,
' so a page load, script, title, address, refresh or page source can be fetched without freezing
' the UI. Every method follows the same pattern. It stops the timers, starts the task, and pumps
' messages until the task completes, a cancel flag is set, or CheckChrome fails. It then either
' calls Chrome_Cancel and returns "CANCEL", or logs any error through Err and WriteLog. The timers
' are restarted on each return path after StopTimers. String results pass through
' HTMLEntititesDecode, so callers must tell the "CANCEL" sentinel apart from real text.
Imports System.Threading
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.Web


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region " Chrome "
#Region " Invoke "

#Region " Response "
    ''' <summary>
    ''' Loads Url through driver.LoadHTML and returns the decoded text. It returns "" when there is
    ''' no driver, before any timer is touched.
    ''' </summary>
    Private Function Chrome_Response(Url As String) As String
        Dim Thrd As Thread = Nothing 'threading.thread
        Dim Answer As String = ""
        If driver Is Nothing Then Return ""
        Dim sFN As Object = System.Reflection.MethodBase.GetCurrentMethod().Name
        ' The value from StopTimers is held so the same timers can be restarted by
        ' StartTimers(tmr) on every return below, which keeps them from firing while DoEvents
        ' pumps messages.
        Dim tmr As Object = StopTimers()
        ' Clears the load-cancel flag at the start, so a flag left set by an earlier call cannot
        ' end this wait at once.
        bCancelLoad = False

        ' Answer is captured by the closure, written on the pool thread, and read on the UI thread
        ' only after the loop sees the task completed.
        Dim tsk As Task = Task.Run(Sub()
                                         Thread.BeginCriticalRegion()
                                         Answer = driver.LoadHTML(Url)
                                         Thread.EndCriticalRegion()
                                     End Sub)

            ' DoEvents lets UI events run, and they may set the cancel flags. Because Or does not
            ' short-circuit, CheckChrome(False, False) is called on every pass, even after the
            ' task has finished.
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or tsk.IsCompleted Or (Not CheckChrome(False, False))
            ' The test is re-evaluated instead of remembering which condition ended the loop, so
            ' cancel wins a tie. For example, if the task completed but bCancel is also True,
            ' "CANCEL" is returned and the loaded Answer is discarded.
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or Not CheckChrome(False, False) Then
                If Thrd IsNot Nothing AndAlso Thrd.ThreadState = System.Threading.ThreadState.Running Then Thrd.Abort()
                Chrome_Cancel()
                StartTimers(tmr)
                Return "CANCEL"
            End If

        ' A fault stays inside the task unless it is observed. Copying the inner exception into
        ' Err makes the Err.Number check below log it rather than lose it.
        If tsk.IsFaulted Then Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(tsk.Exception.InnerException)
        If Err.Number <> 0 Then
            sFN = ""
            ' With sFN cleared, both IIf branches give "", so the log label is just the method
            ' name, for example "Chrome_Response".
            WriteLog(Err, sFN & IIf(sFN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sFN <> "", ")", ""), "")
        End If
        StartTimers(tmr)
        ' The normal result is entity-decoded here, while the "CANCEL" path returns its sentinel
        ' undecoded.
        Return HTMLEntititesDecode(Answer)

    End Function

    ''' <summary>
    ''' Same as Chrome_Response, but it calls driver.LoadHTML1 and disposes the task through Using.
    ''' No task fault is copied into Err here, so if LoadHTML1 throws, Answer stays "" and is
    ''' returned decoded.
    ''' </summary>
    Private Function Chrome_Response1(Url As String) As String
        Dim Thrd As Thread = Nothing 'threading.thread
        Dim Answer As String = ""
        If driver Is Nothing Then Return ""
        Dim sFN As Object = System.Reflection.MethodBase.GetCurrentMethod().Name
        Dim tmr As Object = StopTimers()
        bCancelLoad = False

        Using tsk As Task = Task.Run(Sub()
                                         Thread.BeginCriticalRegion()
                                         Answer = driver.LoadHTML1(Url)
                                         Thread.EndCriticalRegion()
                                     End Sub)

            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or tsk.IsCompleted Or (Not CheckChrome(False, False))
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or Not CheckChrome(False, False) Then
                If Thrd IsNot Nothing AndAlso Thrd.ThreadState = System.Threading.ThreadState.Running Then Thrd.Abort()
                Chrome_Cancel()
                StartTimers(tmr)
                Return "CANCEL"
            End If
        End Using

        If Err.Number <> 0 Then
            sFN = ""
            WriteLog(Err, sFN & IIf(sFN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sFN <> "", ")", ""), "")
        End If
        StartTimers(tmr)
        Return HTMLEntititesDecode(Answer)

    End Function

#End Region
#Region " Command "
    ''' <summary>
    ''' Passes the Url argument to driver.ExecuteScript as script text and returns the driver's
    ''' result as Object. It returns Nothing with no driver and the string "CANCEL" when cut short,
    ''' so callers must check both value and type.
    ''' </summary>
    Private Function Chrome_Execute(Url As String) As Object
        Dim rsp As Object = Nothing
        Dim Thrd As Thread = Nothing 'threading.thread
        If driver Is Nothing Then Return Nothing
        Dim tmr As Object = StopTimers()
        Dim sFN As Object = System.Reflection.MethodBase.GetCurrentMethod().Name
        bCancelLoad = False

        Dim CurCtrl As Object = ActiveControl

        Dim tsk As Task = Task.Run(Sub()
                                         Thread.BeginCriticalRegion()
                                         rsp = driver.ExecuteScript(Url)
                                         Thread.EndCriticalRegion()
                                     End Sub)
            ' Returns focus to whichever control was active when the call began, after the task
            ' has started.
            If CurCtrl Is Nothing = False Then CurCtrl.Focus()
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or tsk.IsCompleted Or (Not CheckChrome(False, False))
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or Not CheckChrome(False, False) Then
                If Thrd IsNot Nothing AndAlso Thrd.ThreadState = System.Threading.ThreadState.Running Then Thrd.Abort()
                Chrome_Cancel()
                StartTimers(tmr)
                ' A script may have navigated, so the address box is reset from the driver on both
                ' exits while the browser is still open.
                If CheckChrome(False, False) Then TxtURL.Text = driver.Url()
                Return "CANCEL"
            End If
        If tsk.IsFaulted Then Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(tsk.Exception.InnerException)

        If Err.Number <> 0 Then
            sFN = ""
            WriteLog(Err, sFN & IIf(sFN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sFN <> "", ")", ""), "")
        End If
        StartTimers(tmr)
        ' On a normal finish the address box is also synced from the driver, after the timers
        ' restart.
        TxtURL.Text = driver.Url()
        Return rsp

    End Function

#End Region
#Region " Property "
    ''' <summary>
    ''' Reads driver.Title off the UI thread with the same wait and cancel handling. It returns the
    ''' decoded title or "CANCEL".
    ''' </summary>
    Private Function Chrome_Title() As String
        Dim Answer As String = ""
        Dim Thrd As Thread = Nothing 'threading.thread
        Dim tmr As Object = StopTimers()
        Dim sFN As Object = System.Reflection.MethodBase.GetCurrentMethod().Name
        bCancelLoad = False

        Dim CurCtrl As Object = ActiveControl

        Using tsk As Task = Task.Run(Sub()
                                         Thread.BeginCriticalRegion()
                                         Answer = driver.Title
                                         Thread.EndCriticalRegion()
                                     End Sub)
            If CurCtrl Is Nothing = False Then CurCtrl.Focus()
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or tsk.IsCompleted Or (Not CheckChrome(False, False))
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or Not CheckChrome(False, False) Then
                If Thrd IsNot Nothing AndAlso Thrd.ThreadState = System.Threading.ThreadState.Running Then Thrd.Abort()
                Chrome_Cancel()
                StartTimers(tmr)
                Return "CANCEL"
            End If
        End Using

        If Err.Number <> 0 Then
            sFN = ""
            WriteLog(Err, sFN & IIf(sFN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sFN <> "", ")", ""), "")

        End If
        StartTimers(tmr)
        Return HTMLEntititesDecode(Answer)
    End Function

    ''' <summary>
    ''' Reads driver.Url() off the UI thread with the same wait and cancel handling, returning the
    ''' decoded address or "CANCEL".
    ''' </summary>
    Private Function Chrome_Url() As String
        Dim Answer As String = ""
        Dim Thrd As Thread = Nothing 'threading.thread
        Dim tmr As Object = StopTimers()
        Dim sFN As Object = System.Reflection.MethodBase.GetCurrentMethod().Name
        bCancelLoad = False

        Dim CurCtrl As Object = ActiveControl

        Using tsk As Task = Task.Run(Sub()
                                         Thread.BeginCriticalRegion()
                                         Answer = driver.Url()
                                         Thread.EndCriticalRegion()
                                     End Sub)
            If CurCtrl Is Nothing = False Then CurCtrl.Focus()

            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or tsk.IsCompleted Or (Not CheckChrome(False, False))
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or Not CheckChrome(False, False) Then
                If Thrd IsNot Nothing AndAlso Thrd.ThreadState = System.Threading.ThreadState.Running Then Thrd.Abort()
                Chrome_Cancel()
                StartTimers(tmr)
                Return "CANCEL"
            End If
        End Using

        If Err.Number <> 0 Then
            sFN = ""
            WriteLog(Err, sFN & IIf(sFN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sFN <> "", ")", ""), "")
        End If
        StartTimers(tmr)
        Return HTMLEntititesDecode(Answer)

    End Function

    ''' <summary>
    ''' Works in two phases that share one timer pause: first driver.Navigate.Refresh(), then a
    ''' reload of the page text. Either phase can return "CANCEL", and each cancel exit restarts the
    ''' timers.
    ''' </summary>
    Private Function Chrome_Refresh() As String
        Dim Thrd As Thread = Nothing 'threading.thread
        Dim tmr As Object = StopTimers()
        Dim sFN As Object = System.Reflection.MethodBase.GetCurrentMethod().Name
        bCancelLoad = False
        Dim CurCtrl As Object = ActiveControl

        Dim tsk As Task = Task.Run(Sub()
                                         Thread.BeginCriticalRegion()
                                         driver.Navigate.Refresh()
                                         Thread.EndCriticalRegion()
                                     End Sub)
            If CurCtrl Is Nothing = False Then CurCtrl.Focus()

            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or tsk.IsCompleted Or (Not CheckChrome(False, False))
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or Not CheckChrome(False, False) Then
                If Thrd IsNot Nothing AndAlso Thrd.ThreadState = System.Threading.ThreadState.Running Then Thrd.Abort()
                Chrome_Cancel()
                StartTimers(tmr)
                If CheckChrome(False, False) Then TxtURL.Text = driver.Url()
                Return "CANCEL"
            End If
        ' An error from the refresh phase is logged but does not stop the method; it still goes on
        ' to the second phase.
        If tsk.IsFaulted Then Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(tsk.Exception.InnerException)
        If Err.Number <> 0 Then
            sFN = ""
            WriteLog(Err, sFN & IIf(sFN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sFN <> "", ")", ""), "")

        End If

        Dim Answer As String = ""

        CurCtrl = ActiveControl
        ' The same tsk variable is reused for the second task. Answer is filled here, because the
        ' first phase produced no text.
        tsk = Task.Run(Sub()
                                         Thread.BeginCriticalRegion()
                                         ' Loads the address in TxtURL, which the first phase has
                                         ' not updated from the driver. LoadHTML gives the text.
                                         Answer = driver.LoadHTML(TxtURL.Text)
                                         Thread.EndCriticalRegion()
                                     End Sub)
            If CurCtrl Is Nothing = False Then CurCtrl.Focus()
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or tsk.IsCompleted
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Then
                If Thrd IsNot Nothing AndAlso Thrd.ThreadState = System.Threading.ThreadState.Running Then Thrd.Abort()
                Chrome_Cancel()
                StartTimers(tmr)
                TxtURL.Text = driver.Url()
                Return "CANCEL"
            End If
        If tsk.IsFaulted Then Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(tsk.Exception.InnerException)

        If Err.Number <> 0 Then
            sFN = ""
            WriteLog(Err, sFN & IIf(sFN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sFN <> "", ")", ""), "")
        End If
        StartTimers(tmr)
        ' After both phases the address box takes the driver's current address, and the text from
        ' the second phase is returned decoded.
        TxtURL.Text = driver.Url()
        Return HTMLEntititesDecode(Answer)

    End Function


    ''' <summary>
    ''' Fetches driver.PageSource() off the UI thread with the same wait, cancel and logging steps.
    ''' It returns the decoded source or "CANCEL".
    ''' </summary>
    Private Function Chrome_Source() As String
        Dim Answer As String = ""
        Dim Thrd As Thread = Nothing 'threading.thread
        Dim tmr As Object = StopTimers()
        Dim sFN As Object = System.Reflection.MethodBase.GetCurrentMethod().Name
        bCancelLoad = False

        Dim CurCtrl As Object = ActiveControl

        Dim tsk As Task = Task.Run(Sub()
                                         Thread.BeginCriticalRegion()
                                         Answer = driver.PageSource()
                                         Thread.EndCriticalRegion()
                                     End Sub)

            If CurCtrl Is Nothing = False Then CurCtrl.Focus()

            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or tsk.IsCompleted Or (Not CheckChrome(False, False))
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or Not CheckChrome(False, False) Then
                If Thrd IsNot Nothing AndAlso Thrd.ThreadState = System.Threading.ThreadState.Running Then Thrd.Abort()
                Chrome_Cancel()
                StartTimers(tmr)
                Return "CANCEL"
            End If
        ' As in the other methods, copying the task fault into Err is what lets a PageSource
        ' failure reach WriteLog. Answer then stays "".
        If tsk.IsFaulted Then Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(tsk.Exception.InnerException)

        If Err.Number <> 0 Then
            sFN = ""
            WriteLog(Err, sFN & IIf(sFN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sFN <> "", ")", ""), "")
        End If

        StartTimers(tmr)
        Return HTMLEntititesDecode(Answer)

    End Function

#End Region
#End Region
#End Region
End Class
