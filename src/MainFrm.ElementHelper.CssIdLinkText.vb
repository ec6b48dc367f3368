Imports OpenQA.Selenium

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Partial Friend NotInheritable Class ElementHelper

        ''' <summary>
        ''' Each Get method takes its inputs from these fields and leaves its result in Result. OwnerForm
        ''' is the form that owns the driver.
        ''' </summary>
        Public RunningThread As System.Threading.Thread

        Public Result As Object

        Public Locator As Object

        Public LogPrefix As Object

        Public PropertyName As Object

        Public OwnerForm As MainFrm

        ''' <summary>
        ''' Every Get method follows one pattern: find one element by locator, read one member into
        ''' Result, and on any exception log it and set Result to "".
        ''' </summary>
        Friend Sub GetCssDisplayed()
            ' RunningThread is set before the lookup, so it names the running thread even when the lookup
            ' throws.
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' FindElement throws when nothing matches and returns the first match when several
                ' do. Displayed is a Boolean, so Result holds a Boolean on success but a String on
                ' failure.
                Result = OwnerForm.driver.FindElement(By.CssSelector(CStr(Locator))).Displayed
            Catch ex As Exception
                ' The log label is LogPrefix followed by the method name in brackets, or just the method
                ' name when LogPrefix is empty. For example, LogPrefix = "Step3" gives "Step3(GetCssDisplayed)".
                ' Renaming the method changes the logged label.
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                ' The empty string replaces the result on any failure, whether the element is
                ' missing or the driver call fails. The caller sees no exception.
                Result = ""
            End Try
        End Sub

        Friend Sub GetCssEnabled()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.CssSelector(CStr(Locator))).Enabled
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetCssLocation()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' On success Result holds a Point, so a caller can tell success from failure only by
                ' the type of Result.
                Result = OwnerForm.driver.FindElement(By.CssSelector(CStr(Locator))).Location
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetCssSelected()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.CssSelector(CStr(Locator))).Selected
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetCssSize()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' On success Result holds a Size, not a String.
                Result = OwnerForm.driver.FindElement(By.CssSelector(CStr(Locator))).Size
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetCssTagName()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.CssSelector(CStr(Locator))).TagName
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetCssText()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' An element with no visible text also yields "", so an empty Result here does not by
                ' itself mean the lookup failed.
                Result = OwnerForm.driver.FindElement(By.CssSelector(CStr(Locator))).Text
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetCssProperty()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' PropertyName names a DOM property of the element, not an HTML attribute. A property the
                ' element lacks can leave Result as Nothing rather than "".
                Result = OwnerForm.driver.FindElement(By.CssSelector(CStr(Locator))).GetProperty(CStr(PropertyName))
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetIdDisplayed()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' By.Id matches the element's id attribute exactly. Several elements sharing an id
                ' still yield only the first.
                Result = OwnerForm.driver.FindElement(By.Id(CStr(Locator))).Displayed
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetIdEnabled()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Id(CStr(Locator))).Enabled
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetIdLocation()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Id(CStr(Locator))).Location
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetIdSelected()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Id(CStr(Locator))).Selected
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetIdSize()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Id(CStr(Locator))).Size
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetIdTagName()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Id(CStr(Locator))).TagName
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetIdText()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Id(CStr(Locator))).Text
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetIdProperty()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.Id(CStr(Locator))).GetProperty(CStr(PropertyName))
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetLinkTextDisplayed()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                ' By.LinkText matches only an anchor whose whole visible text equals Locator. A partial
                ' match is not found and ends in the catch branch.
                Result = OwnerForm.driver.FindElement(By.LinkText(CStr(Locator))).Displayed
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetLinkTextEnabled()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.LinkText(CStr(Locator))).Enabled
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetLinkTextLocation()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.LinkText(CStr(Locator))).Location
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetLinkTextSelected()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.LinkText(CStr(Locator))).Selected
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

        Friend Sub GetLinkTextSize()
            RunningThread = System.Threading.Thread.CurrentThread
            Try
                Result = OwnerForm.driver.FindElement(By.LinkText(CStr(Locator))).Size
            Catch ex As Exception
                MainModule.WriteLog(Err(), CStr(LogPrefix & IIf(LogPrefix <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(LogPrefix <> "", ")", "")), "")
                Result = ""
            End Try
        End Sub

    End Class

End Class
