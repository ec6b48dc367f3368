Imports OpenQA.Selenium
Imports System.Threading
Partial Public Class MainFrm
    Inherits Form

    Partial Friend NotInheritable Class n
        Friend Sub eh()
            ' The running thread is stored before the driver is touched, so cu is already set
            ' while the lookup is still waiting on the browser.
            cu = Thread.CurrentThread
            Try
                ' FindElement takes the first element whose link text matches cw exactly. It
                ' throws when none matches, which lands in the Catch below.
                cv = dc.driver.FindElement(By.LinkText(cw)).TagName
            Catch ex As Exception
                ' The log label is the method's own name, wrapped by cz when cz is not empty. With
                ' cz = "Login" the label here is "Login(eh)"; with cz empty it is just "eh". A cz
                ' left as Nothing compares equal to "" and gives the bare name.
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ei()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.LinkText(cw)).Text
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ej()
            cu = Thread.CurrentThread
            Try
                ' da names the DOM property to read from the matched element.
                cv = dc.driver.FindElement(By.LinkText(cw)).GetProperty(da)
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ek()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Name(cw)).Displayed
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                ' Failure sets "" rather than False. Callers of the Boolean lookups must test for
                ' "" before using cv as a Boolean.
                cv = ""
            End Try
        End Sub
        Friend Sub el()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Name(cw)).Enabled
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub em()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Name(cw)).Location
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub en()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Name(cw)).Selected
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub eo()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Name(cw)).Size
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ep()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Name(cw)).TagName
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub eq()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Name(cw)).Text
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub er()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.Name(cw)).GetProperty(da)
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub es()
            cu = Thread.CurrentThread
            Try
                ' PartialLinkText matches when cw appears anywhere in a link's visible text, so
                ' the first link containing it is used.
                cv = dc.driver.FindElement(By.PartialLinkText(cw)).Displayed
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub et()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.PartialLinkText(cw)).Enabled
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub eu()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.PartialLinkText(cw)).Location
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ev()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.PartialLinkText(cw)).Selected
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ew()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.PartialLinkText(cw)).Size
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ex()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.PartialLinkText(cw)).TagName
            Catch e As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ey()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.PartialLinkText(cw)).Text
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub ez()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.PartialLinkText(cw)).GetProperty(da)
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub fa()
            cu = Thread.CurrentThread
            Try
                ' By.TagName takes the first element with tag cw in document order.
                cv = dc.driver.FindElement(By.TagName(cw)).Displayed
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
        Friend Sub fb()
            cu = Thread.CurrentThread
            Try
                cv = dc.driver.FindElement(By.TagName(cw)).Enabled
            Catch ex As Exception
                WriteLog(Err, cz & IIf(cz <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(cz <> "", ")", ""), "")
                cv = ""
            End Try
        End Sub
    End Class
End Class
