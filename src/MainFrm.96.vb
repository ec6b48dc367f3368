Imports OpenQA.Selenium

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Partial Friend NotInheritable Class n

        ''' <summary>
        ''' Each Get method takes its inputs from these fields and leaves its result in cv. cw holds
        ''' the locator, da the property name, cz the log label prefix and dc the form that owns the
        ''' driver.
        ''' </summary>
        Public cu As System.Threading.Thread

        Public cv As Object

        Public cw As Object

        Public cz As Object

        Public da As Object

        Public dc As MainFrm

        ''' <summary>
        ''' Every Get method follows one pattern: find one element by locator, read one member into
        ''' cv, and on any exception log it and set cv to "".
        ''' </summary>
        Friend Sub GetCssDisplayed()
            ' cu is set before the lookup, so it names the running thread even when the lookup
            ' throws.
            cu = System.Threading.Thread.CurrentThread
            Try
                ' FindElement throws when nothing matches and returns the first match when several
                ' do. Displayed is a Boolean, so cv holds a Boolean on success but a String on
                ' failure.
                cv = dc.driver.FindElement(By.CssSelector(CStr(cw))).Displayed
            Catch ex As Exception
                ' The log label is cz followed by the method name in brackets, or just the method
                ' name when cz is empty. For example, cz = "Step3" gives "Step3(GetCssDisplayed)".
                ' Renaming the method changes the logged label.
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                ' The empty string replaces the result on any failure, whether the element is
                ' missing or the driver call fails. The caller sees no exception.
                cv = ""
            End Try
        End Sub

        Friend Sub GetCssEnabled()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.CssSelector(CStr(cw))).Enabled
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetCssLocation()
            cu = System.Threading.Thread.CurrentThread
            Try
                ' On success cv holds a Point, so a caller can tell success from failure only by
                ' the type of cv.
                cv = dc.driver.FindElement(By.CssSelector(CStr(cw))).Location
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetCssSelected()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.CssSelector(CStr(cw))).Selected
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetCssSize()
            cu = System.Threading.Thread.CurrentThread
            Try
                ' On success cv holds a Size, not a String.
                cv = dc.driver.FindElement(By.CssSelector(CStr(cw))).Size
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetCssTagName()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.CssSelector(CStr(cw))).TagName
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetCssText()
            cu = System.Threading.Thread.CurrentThread
            Try
                ' An element with no visible text also yields "", so an empty cv here does not by
                ' itself mean the lookup failed.
                cv = dc.driver.FindElement(By.CssSelector(CStr(cw))).Text
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetCssProperty()
            cu = System.Threading.Thread.CurrentThread
            Try
                ' da names a DOM property of the element, not an HTML attribute. A property the
                ' element lacks can leave cv as Nothing rather than "".
                cv = dc.driver.FindElement(By.CssSelector(CStr(cw))).GetProperty(CStr(da))
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetIdDisplayed()
            cu = System.Threading.Thread.CurrentThread
            Try
                ' By.Id matches the element's id attribute exactly. Several elements sharing an id
                ' still yield only the first.
                cv = dc.driver.FindElement(By.Id(CStr(cw))).Displayed
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetIdEnabled()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Id(CStr(cw))).Enabled
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetIdLocation()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Id(CStr(cw))).Location
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetIdSelected()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Id(CStr(cw))).Selected
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetIdSize()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Id(CStr(cw))).Size
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetIdTagName()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Id(CStr(cw))).TagName
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetIdText()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Id(CStr(cw))).Text
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetIdProperty()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Id(CStr(cw))).GetProperty(CStr(da))
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetLinkTextDisplayed()
            cu = System.Threading.Thread.CurrentThread
            Try
                ' By.LinkText matches only an anchor whose whole visible text equals cw. A partial
                ' match is not found and ends in the catch branch.
                cv = dc.driver.FindElement(By.LinkText(CStr(cw))).Displayed
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetLinkTextEnabled()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.LinkText(CStr(cw))).Enabled
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetLinkTextLocation()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.LinkText(CStr(cw))).Location
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetLinkTextSelected()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.LinkText(CStr(cw))).Selected
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

        Friend Sub GetLinkTextSize()
            cu = System.Threading.Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.LinkText(CStr(cw))).Size
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", "")), "")
                cv = ""
            End Try
        End Sub

    End Class

End Class
