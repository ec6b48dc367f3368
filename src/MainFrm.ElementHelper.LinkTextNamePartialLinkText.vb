Imports OpenQA.Selenium
Imports System.Threading
Partial Public Class MainFrm
    Inherits Form

    Partial Friend NotInheritable Class ElementHelper
        ''' <summary>
        ''' Locator and PropertyName are Object fields passed to String parameters without CStr. The
        ''' conversion happens at run time inside the Try, so a value that cannot become a String
        ''' ends in the Catch, is logged, and leaves Result as "".
        ''' </summary>
        Friend Sub GetLinkTextTagName()
            ' The running thread is stored before the driver is touched, so RunningThread is already set
            ' while the lookup is still waiting on the browser.
            RunningThread = Thread.CurrentThread
            Try
                ' FindElement takes the first element whose link text matches Locator exactly. It
                ' throws when none matches, which lands in the Catch below.
                Result = OwnerForm.driver.FindElement(By.LinkText(Locator)).TagName
            Catch ex As Exception
                ' The log label is the method's own name, wrapped by LogPrefix when LogPrefix is not empty.
                ' With LogPrefix = "Login" the label here is "Login(GetLinkTextTagName)"; with LogPrefix
                ' empty it is just "GetLinkTextTagName". A LogPrefix left as Nothing compares equal to "" and gives the bare name.
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                ' On success Result is a non-empty tag name, so "" here is enough to tell failure
                ' from success for this lookup.
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' Result keeps the value from the previous Get call until this assignment runs. Set
        ''' Locator before each call, because it is read only inside the Try.
        ''' </summary>
        Friend Sub GetLinkTextText()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.LinkText(Locator)).Text
            Catch ex As Exception
                ' The Catch sets the VB Err object from the caught exception, so Err carries its
                ' number and description to WriteLog; ex itself is never passed on.
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' Because By.LinkText needs an exact match, a Locator with text the link lacks fails the
        ''' lookup before PropertyName is read.
        ''' </summary>
        Friend Sub GetLinkTextProperty()
            RunningThread = Thread.CurrentThread
            Try
                ' PropertyName names the DOM property to read from the matched element.
                Result = OwnerForm.driver.FindElement(By.LinkText(Locator)).GetProperty(PropertyName)
            Catch ex As Exception
                ' A PropertyName that cannot be read may throw or return Nothing. Only a thrown
                ' exception is logged and turned into "".
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' By.Name matches the name attribute, which several elements can share. In a radio group
        ''' of three inputs with name="size", only the first input in document order is read,
        ''' whichever one is checked.
        ''' </summary>
        Friend Sub GetNameDisplayed()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Name(Locator)).Displayed
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                ' Failure sets "" rather than False. Callers of the Boolean lookups must test for
                ' "" before using Result as a Boolean.
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' Enabled is read from the same first named element. A disabled form field gives False,
        ''' which differs from the "" of a failed lookup.
        ''' </summary>
        Friend Sub GetNameEnabled()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Name(Locator)).Enabled
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' Location is a Point giving the element's top-left corner relative to the page, for
        ''' example X = 120, Y = 340, not relative to the visible window.
        ''' </summary>
        Friend Sub GetNameLocation()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Name(Locator)).Location
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' With the radio group above, this reports whether the first "size" button is selected. To
        ''' read a later button, use a lookup that can tell the buttons apart, such as the CSS or Id
        ''' methods.
        ''' </summary>
        Friend Sub GetNameSelected()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Name(Locator)).Selected
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' Size is the rendered width and height in pixels. An element that takes no space gives a
        ''' zero Size rather than "", so zero still means the lookup worked.
        ''' </summary>
        Friend Sub GetNameSize()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Name(Locator)).Size
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' For a field found by its name the tag is typically "input", "select" or "textarea".
        ''' Check it before treating Result as a text field.
        ''' </summary>
        Friend Sub GetNameTagName()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Name(Locator)).TagName
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetNameText()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Name(Locator)).Text
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' With PropertyName = "value", the current content of a field is returned. After typing
        ''' this can differ from the field's value attribute in the page source.
        ''' </summary>
        Friend Sub GetNameProperty()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Name(Locator)).GetProperty(PropertyName)
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetPartialLinkTextDisplayed()
            RunningThread = Thread.CurrentThread
            Try
                ' PartialLinkText matches when Locator appears anywhere in a link's visible text, so
                ' the first link containing it is used.
                Result = OwnerForm.driver.FindElement(By.PartialLinkText(Locator)).Displayed
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' This lookup uses the same first-containing-link rule as GetPartialLinkTextDisplayed, so
        ''' these methods can read different links only if the page changes between calls.
        ''' </summary>
        Friend Sub GetPartialLinkTextEnabled()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.PartialLinkText(Locator)).Enabled
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' With Locator = "Sign", links "Sign in" and "Sign out" both match. The Location of
        ''' whichever comes first in document order is returned.
        ''' </summary>
        Friend Sub GetPartialLinkTextLocation()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.PartialLinkText(Locator)).Location
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetPartialLinkTextSelected()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.PartialLinkText(Locator)).Selected
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' A short Locator that appears inside many links still gives one Size, from the first
        ''' match, not from the link the user may have meant.
        ''' </summary>
        Friend Sub GetPartialLinkTextSize()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.PartialLinkText(Locator)).Size
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetPartialLinkTextTagName()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.PartialLinkText(Locator)).TagName
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' Text returns the whole visible text of the matched link, not just Locator. With Locator
        ''' = "Sign" this could give "Sign out".
        ''' </summary>
        Friend Sub GetPartialLinkTextText()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.PartialLinkText(Locator)).Text
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' PropertyName is converted at run time here, as in the other property lookups.
        ''' </summary>
        Friend Sub GetPartialLinkTextProperty()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.PartialLinkText(Locator)).GetProperty(PropertyName)
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' This lookup is by tag name even though the method name has no locator word. With Locator
        ''' = "table", the first table on the page is checked, and failures are logged as
        ''' "GetDisplayed".
        ''' </summary>
        Friend Sub GetDisplayed()
            RunningThread = Thread.CurrentThread
            Try
                ' By.TagName takes the first element with tag Locator in document order.
                Result = OwnerForm.driver.FindElement(By.TagName(Locator)).Displayed
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' With Locator = "button", this reads the first button on the page. It gives False only
        ''' when that button is disabled, whichever other buttons exist.
        ''' </summary>
        Friend Sub GetEnabled()
            RunningThread = Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.TagName(Locator)).Enabled
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                ' As in every method here, the Catch leaves Result as "" and lets no exception
                ' reach the caller.
                Result = ""
            End Try
        End Sub
    End Class
End Class
