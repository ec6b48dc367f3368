' Runs text commands against the shared Selenium Chrome driver for the main form, reading an
' element property or performing an element action. Each command is turned into a lambda that runs
' on a worker task, while the UI thread pumps messages and polls the shared flags bCancel,
' bCancelLoad and OnConnect with CancelConnect, plus a Chrome check. When any of these ends the
' wait early, Chrome_Cancel sends Escape to the page and the window, and the caller gets "CANCEL".
' Timers are stopped for the whole command and restored on every return path. An action can also
' poll for the JSESSIONID cookie and return as soon as it appears.
Imports System.Data.SQLite
Imports System.Web
Imports System.Web.HttpUtility
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports SELENIUM = OpenQA.Selenium

Partial Public Class MainFrm
	Inherits Form

	'SELENIUM ALANLARI

	Public Const SHGFI_ICON As Integer = &H100

	''' <summary>
	''' Runs one browser command given as a "~"-separated string of six fields: locator kind,
	''' locator key, property, type, method and value. For example, "Id ~ user ~ Text ~ GET ~ ~"
	''' reads the Text of the element whose id is "user". With fewer than six fields, the Split
	''' indexing throws before any timers are stopped. The function returns the value read, "" when
	''' an action is done, "CANCEL" when a wait is abandoned, "JSESSIONID" when the cookie appears, or
	''' Nothing.
	''' </summary>
	Private Function Chrome_Element(ByVal cCommand As String, Optional ByVal cCheckCookies As Boolean = False) As Object

		Dim r As Object = Nothing
		Dim t As Threading.Thread = Nothing

		' Fields are split on every "~" and trimmed, so spaces around separators are harmless.
		' Fields past the sixth are ignored, which means a key or value that itself contains "~"
		' is cut at that character. For example, "XPath ~ //a ~ ~ ACTION ~ SendKeys ~ x~y" types
		' only "x".
		Dim cClass As String = Split(cCommand, "~")(0).Trim
		Dim cKey As String = Split(cCommand, "~")(1).Trim
		Dim cProperty As String = Split(cCommand, "~")(2).Trim
		Dim [cType] As String = Split(cCommand, "~")(3).Trim
		Dim cMethod As String = Split(cCommand, "~")(4).Trim
		Dim cValue As String = Split(cCommand, "~")(5).Trim

		' Timers stay stopped while the browser is driven. Every exit restarts them with this
		' saved state.
		Dim cStartTimers = StopTimers()


		' The method name captured here is replaced with "" before it is used in any log call
		' below.
		Dim cFuncName As String = System.Reflection.MethodBase.GetCurrentMethod().Name
		Dim a As Action = Nothing

		Try
			' A failure while syncing cookies for this command is swallowed, so the browser
			' command still runs.
			SenkronCookie(cCommand)
		Catch ex As Exception

		End Try
		' Clearing bCancelLoad first stops a cancel left over from an earlier command from ending
		' this wait on its first pass.
		bCancelLoad = False

		' Only "GET" and "ACTION" reach the browser; any other type skips straight to the final
		' return.
		Select Case [cType]
			Case "GET"

				Select Case cClass
					Case "ClassName"
						' Seven property names are read through typed Selenium members. Any other
						' name is fetched with GetAttribute. For example, "Id ~ user ~ value ~ GET
						' ~ ~" returns the value attribute of the element with id "user".
						Select Case cProperty
							Case "Displayed"
								' Each lambda captures the local r, so a value set on the worker
								' thread is read below once the loop sees that the task has
								' completed.
								a = Sub() r = driver.FindElement(SELENIUM.By.ClassName(cKey)).Displayed
							Case "Enabled"
								a = Sub() r = driver.FindElement(SELENIUM.By.ClassName(cKey)).Enabled
							Case "Location"
								' Location and Size come back boxed as the Selenium point and size
								' types, not as strings.
								a = Sub() r = driver.FindElement(SELENIUM.By.ClassName(cKey)).Location
							Case "Selected"
								a = Sub() r = driver.FindElement(SELENIUM.By.ClassName(cKey)).Selected
							Case "Size"
								a = Sub() r = driver.FindElement(SELENIUM.By.ClassName(cKey)).Size
							Case "TagName"
								a = Sub() r = driver.FindElement(SELENIUM.By.ClassName(cKey)).TagName
							Case "Text"
								a = Sub() r = driver.FindElement(SELENIUM.By.ClassName(cKey)).Text
							Case Else
								a = Sub() r = driver.FindElement(SELENIUM.By.ClassName(cKey)).GetAttribute(cProperty)
						End Select

					Case "CssSelector"
						Select Case cProperty
							Case "Displayed"
								a = Sub() r = driver.FindElement(SELENIUM.By.CssSelector(cKey)).Displayed
							Case "Enabled"
								a = Sub() r = driver.FindElement(SELENIUM.By.CssSelector(cKey)).Enabled
							Case "Location"
								a = Sub() r = driver.FindElement(SELENIUM.By.CssSelector(cKey)).Location
							Case "Selected"
								a = Sub() r = driver.FindElement(SELENIUM.By.CssSelector(cKey)).Selected
							Case "Size"
								a = Sub() r = driver.FindElement(SELENIUM.By.CssSelector(cKey)).Size
							Case "TagName"
								a = Sub() r = driver.FindElement(SELENIUM.By.CssSelector(cKey)).TagName
							Case "Text"
								a = Sub() r = driver.FindElement(SELENIUM.By.CssSelector(cKey)).Text
							Case Else
								a = Sub() r = driver.FindElement(SELENIUM.By.CssSelector(cKey)).GetAttribute(cProperty)
						End Select

					Case "Id"
						Select Case cProperty
							Case "Displayed"
								a = Sub() r = driver.FindElement(SELENIUM.By.Id(cKey)).Displayed
							Case "Enabled"
								a = Sub() r = driver.FindElement(SELENIUM.By.Id(cKey)).Enabled
							Case "Location"
								a = Sub() r = driver.FindElement(SELENIUM.By.Id(cKey)).Location
							Case "Selected"
								a = Sub() r = driver.FindElement(SELENIUM.By.Id(cKey)).Selected
							Case "Size"
								a = Sub() r = driver.FindElement(SELENIUM.By.Id(cKey)).Size
							Case "TagName"
								a = Sub() r = driver.FindElement(SELENIUM.By.Id(cKey)).TagName
							Case "Text"
								a = Sub() r = driver.FindElement(SELENIUM.By.Id(cKey)).Text
							Case Else
								a = Sub() r = driver.FindElement(SELENIUM.By.Id(cKey)).GetAttribute(cProperty)
						End Select

					Case "LinkText"
						Select Case cProperty
							Case "Displayed"
								a = Sub() r = driver.FindElement(SELENIUM.By.LinkText(cKey)).Displayed
							Case "Enabled"
								a = Sub() r = driver.FindElement(SELENIUM.By.LinkText(cKey)).Enabled
							Case "Location"
								a = Sub() r = driver.FindElement(SELENIUM.By.LinkText(cKey)).Location
							Case "Selected"
								a = Sub() r = driver.FindElement(SELENIUM.By.LinkText(cKey)).Selected
							Case "Size"
								a = Sub() r = driver.FindElement(SELENIUM.By.LinkText(cKey)).Size
							Case "TagName"
								a = Sub() r = driver.FindElement(SELENIUM.By.LinkText(cKey)).TagName
							Case "Text"
								a = Sub() r = driver.FindElement(SELENIUM.By.LinkText(cKey)).Text
							Case Else
								a = Sub() r = driver.FindElement(SELENIUM.By.LinkText(cKey)).GetAttribute(cProperty)
						End Select

					Case "Name"
						Select Case cProperty
							Case "Displayed"
								a = Sub() r = driver.FindElement(SELENIUM.By.Name(cKey)).Displayed
							Case "Enabled"
								a = Sub() r = driver.FindElement(SELENIUM.By.Name(cKey)).Enabled
							Case "Location"
								a = Sub() r = driver.FindElement(SELENIUM.By.Name(cKey)).Location
							Case "Selected"
								a = Sub() r = driver.FindElement(SELENIUM.By.Name(cKey)).Selected
							Case "Size"
								a = Sub() r = driver.FindElement(SELENIUM.By.Name(cKey)).Size
							Case "TagName"
								a = Sub() r = driver.FindElement(SELENIUM.By.Name(cKey)).TagName
							Case "Text"
								a = Sub() r = driver.FindElement(SELENIUM.By.Name(cKey)).Text
							Case Else
								a = Sub() r = driver.FindElement(SELENIUM.By.Name(cKey)).GetAttribute(cProperty)
						End Select

					Case "PartialLinkText"
						Select Case cProperty
							Case "Displayed"
								a = Sub() r = driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Displayed
							Case "Enabled"
								a = Sub() r = driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Enabled
							Case "Location"
								a = Sub() r = driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Location
							Case "Selected"
								a = Sub() r = driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Selected
							Case "Size"
								a = Sub() r = driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Size
							Case "TagName"
								a = Sub() r = driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).TagName
							Case "Text"
								a = Sub() r = driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Text
							Case Else
								a = Sub() r = driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).GetAttribute(cProperty)
						End Select

					Case "TagName"
						Select Case cProperty
							Case "Displayed"
								a = Sub() r = driver.FindElement(SELENIUM.By.TagName(cKey)).Displayed
							Case "Enabled"
								a = Sub() r = driver.FindElement(SELENIUM.By.TagName(cKey)).Enabled
							Case "Location"
								a = Sub() r = driver.FindElement(SELENIUM.By.TagName(cKey)).Location
							Case "Selected"
								a = Sub() r = driver.FindElement(SELENIUM.By.TagName(cKey)).Selected
							Case "Size"
								a = Sub() r = driver.FindElement(SELENIUM.By.TagName(cKey)).Size
							Case "TagName"
								a = Sub() r = driver.FindElement(SELENIUM.By.TagName(cKey)).TagName
							Case "Text"
								a = Sub() r = driver.FindElement(SELENIUM.By.TagName(cKey)).Text
							Case Else
								a = Sub() r = driver.FindElement(SELENIUM.By.TagName(cKey)).GetAttribute(cProperty)
						End Select

					Case "XPath"
						Select Case cProperty
							Case "Displayed"
								a = Sub() r = driver.FindElement(SELENIUM.By.XPath(cKey)).Displayed
							Case "Enabled"
								a = Sub() r = driver.FindElement(SELENIUM.By.XPath(cKey)).Enabled
							Case "Location"
								a = Sub() r = driver.FindElement(SELENIUM.By.XPath(cKey)).Location
							Case "Selected"
								a = Sub() r = driver.FindElement(SELENIUM.By.XPath(cKey)).Selected
							Case "Size"
								a = Sub() r = driver.FindElement(SELENIUM.By.XPath(cKey)).Size
							Case "TagName"
								a = Sub() r = driver.FindElement(SELENIUM.By.XPath(cKey)).TagName
							Case "Text"
								a = Sub() r = driver.FindElement(SELENIUM.By.XPath(cKey)).Text
							Case Else
								a = Sub() r = driver.FindElement(SELENIUM.By.XPath(cKey)).GetAttribute(cProperty)
						End Select
				End Select

				' The lookup runs on a worker task while DoEvents keeps the form responsive. The
				' wait ends on completion, on a user cancel, on a connect cancel while connecting,
				' or when the Chrome check fails.
				' The task is not disposed: a wait that ends on a cancel, or on the cookie, leaves it
				' still running, and disposing a running task throws.
				Dim taskOpen As Threading.Tasks.Task = Threading.Tasks.Task.Run(a)
				' Or does not short-circuit, so CheckChrome is called on every pass, even when the
				' task has already finished.
				Do
					Application.DoEvents()
				Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or (taskOpen.IsCompleted = True) Or CheckChrome(False, False) = False
				' The exit test is repeated without IsCompleted, so a cancel raised in the same
				' pass as completion still takes priority and returns "CANCEL".
				If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or CheckChrome(False, False) = False Then
					If t IsNot Nothing AndAlso t.ThreadState = System.Threading.ThreadState.Running Then
						t.Abort()
					End If
					' Chrome_Cancel runs before the timers restart, so the Escape keys reach the
					' browser while the timers are still stopped.
					Chrome_Cancel()
					StartTimers(cStartTimers)
					Return "CANCEL"
				End If

				' When the Visual Basic Err object holds a nonzero number, it is logged. Because
				' cFuncName was just blanked, both IIf calls yield "", and the name is "" & "" &
				' "Chrome_Element" & "", which gives "Chrome_Element". The lookup result is still
				' returned afterwards.
				If Err.Number <> 0 Then
					cFuncName = ""
					WriteLog(Err, cFuncName &
							 IIf(cFuncName <> "", "(", "") &
							 System.Reflection.MethodBase.GetCurrentMethod().Name &
							 IIf(cFuncName <> "", ")", ""), "")
				End If

				' An exception inside the task is not rethrown here. A lookup that fails leaves r
				' as Nothing. The timers come back as they were, as on the other exits.
				StartTimers(cStartTimers)
				Return r

			Case "ACTION"

				Select Case cClass
					Case "ClassName"
						' Actions are Clear, Click, SendKeys and Submit. Only SendKeys uses the
						' value field, and the property field is ignored in this branch.
						Select Case cMethod
							Case "Clear"
								a = Sub() driver.FindElement(SELENIUM.By.ClassName(cKey)).Clear()
							Case "Click"
								a = Sub() driver.FindElement(SELENIUM.By.ClassName(cKey)).Click()
							Case "SendKeys"
								a = Sub() driver.FindElement(SELENIUM.By.ClassName(cKey)).SendKeys(cValue)
							Case "Submit"
								a = Sub() driver.FindElement(SELENIUM.By.ClassName(cKey)).Submit()
						End Select
					Case "CssSelector"
						Select Case cMethod
							Case "Clear"
								a = Sub() driver.FindElement(SELENIUM.By.CssSelector(cKey)).Clear()
							Case "Click"
								a = Sub() driver.FindElement(SELENIUM.By.CssSelector(cKey)).Click()
							Case "SendKeys"
								a = Sub() driver.FindElement(SELENIUM.By.CssSelector(cKey)).SendKeys(cValue)
							Case "Submit"
								a = Sub() driver.FindElement(SELENIUM.By.CssSelector(cKey)).Submit()
						End Select
					Case "Id"
						Select Case cMethod
							Case "Clear"
								a = Sub() driver.FindElement(SELENIUM.By.Id(cKey)).Clear()
							Case "Click"
								a = Sub() driver.FindElement(SELENIUM.By.Id(cKey)).Click()
							Case "SendKeys"
								a = Sub() driver.FindElement(SELENIUM.By.Id(cKey)).SendKeys(cValue)
							Case "Submit"
								a = Sub() driver.FindElement(SELENIUM.By.Id(cKey)).Submit()
						End Select
					Case "LinkText"
						Select Case cMethod
							Case "Clear"
								a = Sub() driver.FindElement(SELENIUM.By.LinkText(cKey)).Clear()
							Case "Click"
								a = Sub() driver.FindElement(SELENIUM.By.LinkText(cKey)).Click()
							Case "SendKeys"
								a = Sub() driver.FindElement(SELENIUM.By.LinkText(cKey)).SendKeys(cValue)
							Case "Submit"
								a = Sub() driver.FindElement(SELENIUM.By.LinkText(cKey)).Submit()
						End Select
					Case "Name"
						Select Case cMethod
							Case "Clear"
								a = Sub() driver.FindElement(SELENIUM.By.Name(cKey)).Clear()
							Case "Click"
								a = Sub() driver.FindElement(SELENIUM.By.Name(cKey)).Click()
							Case "SendKeys"
								a = Sub() driver.FindElement(SELENIUM.By.Name(cKey)).SendKeys(cValue)
							Case "Submit"
								a = Sub() driver.FindElement(SELENIUM.By.Name(cKey)).Submit()
						End Select
					Case "PartialLinkText"
						Select Case cMethod
							Case "Clear"
								a = Sub() driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Clear()
							Case "Click"
								a = Sub() driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Click()
							Case "SendKeys"
								a = Sub() driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).SendKeys(cValue)
							Case "Submit"
								a = Sub() driver.FindElement(SELENIUM.By.PartialLinkText(cKey)).Submit()
						End Select
					Case "TagName"
						Select Case cMethod
							Case "Clear"
								a = Sub() driver.FindElement(SELENIUM.By.TagName(cKey)).Clear()
							Case "Click"
								a = Sub() driver.FindElement(SELENIUM.By.TagName(cKey)).Click()
							Case "SendKeys"
								a = Sub() driver.FindElement(SELENIUM.By.TagName(cKey)).SendKeys(cValue)
							Case "Submit"
								a = Sub() driver.FindElement(SELENIUM.By.TagName(cKey)).Submit()
						End Select
					Case "XPath"
						Select Case cMethod
							Case "Clear"
								a = Sub() driver.FindElement(SELENIUM.By.XPath(cKey)).Clear()
							Case "Click"
								a = Sub() driver.FindElement(SELENIUM.By.XPath(cKey)).Click()
							Case "SendKeys"
								a = Sub() driver.FindElement(SELENIUM.By.XPath(cKey)).SendKeys(cValue)
							Case "Submit"
								a = Sub() driver.FindElement(SELENIUM.By.XPath(cKey)).Submit()
						End Select
				End Select

				Dim taskOpen As Threading.Tasks.Task = Threading.Tasks.Task.Run(a)
				Do
					Application.DoEvents()
					' When cookie checking is on, JSESSIONID is cleared and read again on each
					' pass. If the loop ends without finding the cookie, it is left as "".
					If cCheckCookies = True Then
						JSESSIONID = ""
						' The null-conditional read and If(..., "") turn a missing cookie into "",
						' so Trim never runs on Nothing. The cookie is read on the UI thread while
						' the action may still be using the driver on the worker task.
						JSESSIONID = If(driver.Manage().Cookies.GetCookieNamed("JSESSIONID")?.Value, "").Trim
						If JSESSIONID <> "" Then
							StartTimers(cStartTimers)
							Return "JSESSIONID"
						End If
					End If
				Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or (taskOpen.IsCompleted = True) Or CheckChrome(False, False) = False
				' Same cancel test as in the GET branch. Cancel wins over a finished action.
				If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or CheckChrome(False, False) = False Then
					If t IsNot Nothing AndAlso t.ThreadState = System.Threading.ThreadState.Running Then
						t.Abort()
					End If
					Chrome_Cancel()
					StartTimers(cStartTimers)
					Return "CANCEL"
				End If

				If Err.Number <> 0 Then
					cFuncName = ""
					WriteLog(Err, cFuncName &
							 IIf(cFuncName <> "", "(", "") &
							 System.Reflection.MethodBase.GetCurrentMethod().Name &
							 IIf(cFuncName <> "", ")", ""), "")
				End If

				' A second short task gives the wait loop another round of message pumping, cancel
				' checks and the Chrome check after the action has completed. A cancel or a lost
				' browser in that window still returns "CANCEL" instead of "".
				a = Sub() Application.DoEvents

				taskOpen = Threading.Tasks.Task.Run(a)
				Do
					Application.DoEvents()
				Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or (taskOpen.IsCompleted = True) Or CheckChrome(False, False) = False
				If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or CheckChrome(False, False) = False Then
					If t IsNot Nothing AndAlso t.ThreadState = System.Threading.ThreadState.Running Then
						t.Abort()
					End If
					Chrome_Cancel()
					StartTimers(cStartTimers)
					Return "CANCEL"
				End If

				If Err.Number <> 0 Then
					cFuncName = ""
					WriteLog(Err, cFuncName &
							 IIf(cFuncName <> "", "(", "") &
							 System.Reflection.MethodBase.GetCurrentMethod().Name &
							 IIf(cFuncName <> "", ")", ""), "")
				End If

				' A completed action restarts the timers and returns "", which callers take as done.
				StartTimers(cStartTimers)
				Return ""

			Case Else

				' For an unknown type, the timers are restored and the method falls through to
				' return Nothing. The cookie sync and the bCancelLoad reset above have still
				' happened.
				StartTimers(cStartTimers)

		End Select

		' Reached only from the unknown-type branch. Both known branches return earlier.
		Return Nothing
	End Function

	''' <summary>
	''' Backs the browser and the form out of an abandoned command by pressing Escape in the page
	''' and in the window, then returns focus to the control that had it before.
	''' </summary>
	Private Sub Chrome_Cancel()

		' Each failing step is skipped and the rest still run. For example, a missing body element
		' does not stop the window message or the focus restore.
		On Error Resume Next
		Dim fFocus As Object = Nothing

		' Nothing is sent when MeHWND(0) is zero or when the Chrome check fails.
		If MeHWND(0) = 0 Then Return
		If CheckChrome(False, False) = False Then Return
		' The active control is saved before the window is brought forward, so focus can be handed
		' back to it at the end.
		fFocus = Me.ActiveControl

		If MeHWND(0) <> 0 Then
			SetForegroundWindow(MeHWND(0))
			SetFocus(MeHWND(0))

			' Escape goes first to the body of whatever frame is current, then to the body of the
			' top-level document after switching out of frames. This covers a command that left
			' the driver inside a frame.
			driver.FindElement(SELENIUM.By.CssSelector("body")).SendKeys(SELENIUM.Keys.Escape)
			driver.SwitchTo.DefaultContent()
			driver.FindElement(SELENIUM.By.TagName("body")).SendKeys(SELENIUM.Keys.Escape)
			Threading.Thread.Sleep(10)
			' After a 10 ms pause, an Escape key-down is also posted to the window handle as a
			' window message, separately from the keys sent through the driver.
			PostMessage(MeHWND(0), WM_KEYDOWN, System.Windows.Forms.Keys.Escape, 0)
			If fFocus IsNot Nothing Then
				' fFocus is typed as Object, so Focus and Handle are resolved late-bound at run
				' time. Any error there is skipped by On Error Resume Next.
				fFocus.Focus()
				SetFocus(fFocus.Handle.ToInt32)
				fFocus = Nothing
			End If
			Return
		End If

	End Sub


End Class
