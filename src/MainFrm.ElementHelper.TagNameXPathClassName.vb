' Reads one member of a browser element, or acts on one, through OwnerForm.driver. The getters
' find the element by tag name (GetLocation to GetProperty) or by XPath (the names ending in 1),
' and they leave what they read in Result. The actions find it by class name (Clear1 to Submit1)
' or by CSS selector (Clear2 to SendKeys2). Every method takes its inputs from the shared fields
' Locator, PropertyName, KeysToSend and LogPrefix, so a caller must set them before each call. One
' instance can run only one step at a time, because a second step would overwrite the first step's
' inputs and its Result.
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Partial Friend NotInheritable Class ElementHelper
        ''' <summary>
        ''' Only SendKeys1 and SendKeys2 read this field. It must hold the text to type before
        ''' either of them is called.
        ''' </summary>
        Public KeysToSend As Object

#Region "获取元素的属性"
        Friend Sub GetLocation()
            ' Recorded before the lookup, so the thread running this step is visible through RunningThread
            ' even while FindElement is still waiting on the browser.
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.TagName(Locator)).Location
            Catch ex As Exception
                ' Builds the log label from LogPrefix and this method's own name. With LogPrefix = "Step3" this
                ' gives "Step3(GetLocation)"; with an empty LogPrefix it gives just "GetLocation". Err
                ' carries the details of the exception just caught.
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                ' Resetting Result keeps a value from an earlier step from being mistaken for this
                ' step's result.
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' Selected reads the checked or chosen state of checkboxes, radio buttons and options. For
        ''' most other elements it reads False, and that False is not a failure.
        ''' </summary>
        Friend Sub GetSelected()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.TagName(Locator)).Selected
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' On success Result holds a Size with the element's rendered width and height, not a
        ''' String.
        ''' </summary>
        Friend Sub GetSize()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.TagName(Locator)).Size
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' By.TagName already matches on the tag, so on success Result simply repeats the tag that
        ''' was searched for. This getter is useful mainly as a check that such a tag exists on the
        ''' page.
        ''' </summary>
        Friend Sub GetTagName()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' FindElement returns the first element with this tag in document order, so on a
                ' page with several inputs only the first input is ever read.
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.TagName(Locator)).TagName
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetText()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' An element with no visible text also yields "", so after GetText a "" in Result does
                ' not by itself mean the lookup failed; the log is the only sign.
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.TagName(Locator)).Text
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' PropertyName is passed on unchanged as the name of a DOM property of the first element
        ''' with the tag in Locator. A property the element does not have can leave Result empty
        ''' rather than raising an error.
        ''' </summary>
        Friend Sub GetProperty()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.TagName(Locator)).GetProperty(PropertyName)
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetDisplayed1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' Malformed XPath throws just as a missing element does, so both cases end in the
                ' same logged error with Result = "".
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.XPath(Locator)).Displayed
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetEnabled1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.XPath(Locator)).Enabled
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' On success Result holds a Point with the element's page coordinates. A caller that
        ''' expects a String must test the type of Result first.
        ''' </summary>
        Friend Sub GetLocation1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.XPath(Locator)).Location
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetSelected1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.XPath(Locator)).Selected
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetSize1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.XPath(Locator)).Size
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetTagName1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.XPath(Locator)).TagName
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        Friend Sub GetText1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.XPath(Locator)).Text
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
        ''' <summary>
        ''' Only the first node that the XPath matches is read. If the XPath selects several nodes,
        ''' narrow it so that the intended node comes first.
        ''' </summary>
        Friend Sub GetProperty1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(OpenQA.Selenium.By.XPath(Locator)).GetProperty(PropertyName)
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
                Result = ""
            End Try
        End Sub
#End Region

#Region "操作元素"
        ''' <summary>
        ''' These methods never write Result, so it keeps whatever the last getter left there.
        ''' </summary>
        Friend Sub Clear1()
            ' The thread is recorded before the lookup here too, so that a caller waiting on this
            ' step can see it while the browser works.
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' Locator here is a single class name matched against the element's class
                ' attribute. The first element that carries that class is cleared.
                OwnerForm.driver.FindElement(OpenQA.Selenium.By.ClassName(Locator)).Clear()
            Catch ex As Exception
                ' A failed action shows up only in the log. The caller gets no return value and no
                ' change to Result to detect it.
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
            End Try
        End Sub
        ''' <summary>
        ''' Click fails when no element matches, or when the element is hidden or covered. Both
        ''' failures land in this catch, and the click is simply not made.
        ''' </summary>
        Friend Sub Click1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                OwnerForm.driver.FindElement(OpenQA.Selenium.By.ClassName(Locator)).Click()
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
            End Try
        End Sub
        Friend Sub SendKeys1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' KeysToSend is typed into the element as given; nothing here clears the field first, so
                ' call Clear1 beforehand to replace the text rather than append to it.
                OwnerForm.driver.FindElement(OpenQA.Selenium.By.ClassName(Locator)).SendKeys(KeysToSend)
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
            End Try
        End Sub
        ''' <summary>
        ''' Submit on an element inside a form submits that form, so the page may start to navigate.
        ''' Lookups made right after this call can run against the old page.
        ''' </summary>
        Friend Sub Submit1()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                OwnerForm.driver.FindElement(OpenQA.Selenium.By.ClassName(Locator)).Submit()
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
            End Try
        End Sub
        ''' <summary>
        ''' Clear2, Click2 and SendKeys2 repeat Clear1, Click1 and SendKeys1 with Locator read as a
        ''' CSS selector, for example "#name" or "form input[type=text]".
        ''' </summary>
        Friend Sub Clear2()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                OwnerForm.driver.FindElement(OpenQA.Selenium.By.CssSelector(Locator)).Clear()
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
            End Try
        End Sub
        Friend Sub Click2()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                OwnerForm.driver.FindElement(OpenQA.Selenium.By.CssSelector(Locator)).Click()
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
            End Try
        End Sub
        ''' <summary>
        ''' SendKeys2 has no Submit counterpart here. After typing, a CSS-located form is sent with
        ''' Click2 on its button or with Submit1 by class name.
        ''' </summary>
        Friend Sub SendKeys2()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' As in SendKeys1, the keys are added to whatever text the field already holds.
                ' Call Clear2 first to replace the text.
                OwnerForm.driver.FindElement(OpenQA.Selenium.By.CssSelector(Locator)).SendKeys(KeysToSend)
            Catch ex As Exception
                WriteLog(Err, LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", ""), "")
            End Try
        End Sub
#End Region
    End Class
End Class
