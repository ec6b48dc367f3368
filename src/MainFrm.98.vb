Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Partial Friend NotInheritable Class n
        Public db As Object

#Region "获取元素的属性"
        ''' <summary>
        ''' Methods with no suffix find the element by tag name. FindElement acts on the first match
        ''' only; when nothing matches, the exception lands in the Catch.
        ''' </summary>
        Friend Sub GetLocation()
            ' Recorded before the lookup, so the thread running this step is visible through cu
            ' even while FindElement is still waiting on the browser.
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.TagName(cw)).Location
            Catch ex As Exception
                ' Builds the log label from cz and this method's own name. With cz = "Step3" this
                ' gives "Step3(GetLocation)"; with an empty cz it gives just "GetLocation". Err
                ' carries the details of the exception just caught.
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                ' Resetting cv keeps a value from an earlier step from being mistaken for this
                ' step's result.
                cv = ""
            End Try
        End Sub
        Friend Sub GetSelected()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.TagName(cw)).Selected
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetSize()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.TagName(cw)).Size
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetTagName()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.TagName(cw)).TagName
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetText()
            cu = System.Threading.Thread.CurrentThread
            Try
                ' An element with no visible text also yields "", so after GetText a "" in cv does
                ' not by itself mean the lookup failed; the log is the only sign.
                cv = dc.driver.FindElement(OpenQA.Selenium.By.TagName(cw)).Text
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetProperty()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.TagName(cw)).GetProperty(da)
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        ''' <summary>
        ''' Here the suffix 1 means the lookup is by XPath. In the region below, 1 means class name
        ''' and 2 means CSS selector, so check the locator call and not the suffix when choosing a
        ''' method.
        ''' </summary>
        Friend Sub GetDisplayed1()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.XPath(cw)).Displayed
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetEnabled1()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.XPath(cw)).Enabled
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetLocation1()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.XPath(cw)).Location
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetSelected1()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.XPath(cw)).Selected
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetSize1()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.XPath(cw)).Size
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetTagName1()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.XPath(cw)).TagName
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetText1()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.XPath(cw)).Text
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub GetProperty1()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(OpenQA.Selenium.By.XPath(cw)).GetProperty(da)
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
#End Region

#Region "操作元素"
        ''' <summary>
        ''' These methods never write cv, so it keeps whatever the last getter left there.
        ''' </summary>
        Friend Sub Clear1()
            cu = System.Threading.Thread.CurrentThread
            Try
                dc.driver.FindElement(OpenQA.Selenium.By.ClassName(cw)).Clear()
            Catch ex As Exception
                ' The failure is only logged and not rethrown, so the caller cannot tell whether
                ' the element was actually cleared or clicked.
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
            End Try
        End Sub
        Friend Sub Click1()
            cu = System.Threading.Thread.CurrentThread
            Try
                dc.driver.FindElement(OpenQA.Selenium.By.ClassName(cw)).Click()
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
            End Try
        End Sub
        Friend Sub SendKeys1()
            cu = System.Threading.Thread.CurrentThread
            Try
                ' db is typed into the element as given; nothing here clears the field first, so
                ' call Clear1 beforehand to replace the text rather than append to it.
                dc.driver.FindElement(OpenQA.Selenium.By.ClassName(cw)).SendKeys(db)
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
            End Try
        End Sub
        Friend Sub Submit1()
            cu = System.Threading.Thread.CurrentThread
            Try
                dc.driver.FindElement(OpenQA.Selenium.By.ClassName(cw)).Submit()
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
            End Try
        End Sub
        Friend Sub Clear2()
            cu = System.Threading.Thread.CurrentThread
            Try
                dc.driver.FindElement(OpenQA.Selenium.By.CssSelector(cw)).Clear()
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
            End Try
        End Sub
        Friend Sub Click2()
            cu = System.Threading.Thread.CurrentThread
            Try
                dc.driver.FindElement(OpenQA.Selenium.By.CssSelector(cw)).Click()
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
            End Try
        End Sub
        Friend Sub SendKeys2()
            cu = System.Threading.Thread.CurrentThread
            Try
                dc.driver.FindElement(OpenQA.Selenium.By.CssSelector(cw)).SendKeys(db)
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
            End Try
        End Sub
#End Region
    End Class
End Class
