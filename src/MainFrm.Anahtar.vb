Imports System.IO
Imports System.Threading.Thread
Imports System.Text.Encoding
Imports System.Runtime.InteropServices
Imports System.Security.AccessControl
Imports System.ComponentModel
Imports System.Net
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.Threading

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Puts the machine code Kodum on the clipboard, hides the licence method panel and opens the
    ''' purchase page, so the user can paste the code there.
    ''' </summary>
    Private Sub BtnOnline_Click(sender As Object, e As EventArgs) Handles BtnOnline.Click
        On Error Resume Next

        PanelLisansYöntem.Visible = False

        Clipboard.Clear()
        Clipboard.SetText(Kodum)

        Dim myProcess As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo

        myProcess.WorkingDirectory = AppPath
        ' Shell execute hands the address to the shell, which opens it in the default browser;
        ' without it, Process.Start would try to run the address as a program file.
        myProcess.UseShellExecute = True
        myProcess.FileName = "https://www.vendor.example/lisan-satin-alma"
        System.Diagnostics.Process.Start(myProcess)

    End Sub

    Private Sub TxtLisansAnahtar_KeyDown(sender As Object, e As KeyEventArgs) Handles TxtLisansAnahtar.KeyDown
        On Error Resume Next


    End Sub

    ''' <summary>
    ''' Each typed character is upper-cased first, so lower-case input can still match Rakamlar; any
    ''' character not found in Rakamlar is replaced with the null character so it is not typed.
    ''' </summary>
    Private Sub TxtLisansAnahtar_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxtLisansAnahtar.KeyPress
        On Error Resume Next

        e.KeyChar = UpperText(e.KeyChar.ToString, False)
        Dim t As Object = InStr(1, Rakamlar, e.KeyChar)
        If (t <= 0) Then
            e.KeyChar = vbNullChar
        End If

    End Sub

    ''' <summary>
    ''' There are three states. Any length other than 6 shows the hint; 6 characters that fail
    ''' CheckAnahtar show red; a match shows green. BtnAnahtar is enabled only in the last state, so
    ''' activation can only start with a matching key.
    ''' </summary>
    Private Sub TxtLisansAnahtar_TextChanged(sender As Object, e As EventArgs) Handles TxtLisansAnahtar.TextChanged
        On Error Resume Next

        Dim t As Object = TxtLisansAnahtar.Text
        If Not Len(t) = 6 Then
            Label28.ForeColor = Color.CornflowerBlue
            Label28.Text = "Lisans anahtarınız varsa lütfen giriniz."
            BtnAnahtar.Enabled = False
        ElseIf Not CheckAnahtar(t) Then
            Label28.ForeColor = Color.Red
            Label28.Text = "(ANAHTAR YANLIŞ)"
            BtnAnahtar.Enabled = False
        Else
            Label28.ForeColor = Color.MediumSeaGreen
            Label28.Text = "(ANAHTAR GEÇERLİ)"
            BtnAnahtar.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' The key is not stored anywhere. It is recomputed from Kodum by GetAnahtar and compared as
    ''' exact strings after trimming and upper-casing. If Kodum is empty or shorter than 6,
    ''' GetAnahtar returns "", and no input of 6 or more characters can equal that, so every key
    ''' fails.
    ''' </summary>
    Private Function CheckAnahtar(ByVal lKey As String) As Boolean

        On Error Resume Next

        CheckAnahtar = False

        lKey = lKey.Trim

        If lKey = "" Then Return CheckAnahtar

        If Len(lKey) < 6 Then Return CheckAnahtar

        lKey = UpperText(lKey, False)

        If GetAnahtar(Kodum) = lKey Then
            CheckAnahtar = True
        End If

        Return CheckAnahtar

    End Function

    ''' <summary>
    ''' Derives a numeric key string from a code. The character codes are summed, the decimal
    ''' logarithm of the sum is turned into five digits, and the result is the absolute difference
    ''' between the code's leading number and 130968 minus those digits. Results are raised to at
    ''' least 100000.
    ''' </summary>
    Private Function GetAnahtar(ByVal lKey As String) As String

        On Error Resume Next

        GetAnahtar = ""

        lKey = lKey.Trim

        If lKey = "" Then Return GetAnahtar

        If Len(lKey) < 6 Then Return GetAnahtar

        lKey = UpperText(lKey, False)

        Dim LTotal As Object
        LTotal = 0
        ' Asc gives each character's code in the current code page, so the sum depends only on the
        ' characters of the trimmed, upper-cased code.
        For tx = 1 To Len(lKey)
            LTotal = LTotal + Asc(Mid(lKey, tx, 1))
        Next

        Dim LMean As Object
        ' Only the last five characters of the logarithm's text are kept, and any '.' or ',' is
        ' dropped so either decimal separator works. For example, if the text were "2.5", Right
        ' gives "2.5" and this becomes "25".
        LMean = ReplaceStr(ReplaceStr(Strings.Right(Math.Log10(LTotal).ToString, 5), ".", "", 1, -1, CompareMethod.Text), ",", "", 1, -1, CompareMethod.Text)
        If Len(LMean) < 5 Then
            ' Short results are padded from the end of "130968", e.g. "25" takes the last 3
            ' characters "968" and becomes "25968".
            LMean = LMean & Strings.Right("130968", 5 - Len(LMean))
        End If

        Dim LDif As Object
        ' Val reads only the leading number of lKey and stops at the first character it cannot
        ' parse. A code that starts with a letter therefore counts as 0.
        LDif = Math.Abs(Val(lKey) - (Val("130968") - Val(LMean)))

        ' Lifting small results keeps the key at six or more digits. A result of seven or more
        ' digits can never be matched through the six-character entry box.
        If LDif < 100000 Then
            LDif = 100000 + LDif
        End If

        GetAnahtar = LDif.ToString.Trim

        Return GetAnahtar

    End Function

    Private Sub BtnAnahtarCancel_Click(sender As Object, e As EventArgs) Handles BtnAnahtarCancel.Click

        PanelLisansYöntem.Visible = False

    End Sub

    ''' <summary>
    ''' Activates the licence. When the web connection is open, it reads the server time and marks
    ''' the remote kod row licensed. It always writes the local SQLite kod row with the same time.
    ''' If that write succeeds, it writes a restart batch file, starts it hidden and ends the
    ''' program.
    ''' </summary>
    Private Sub BtnAnahtar_Click(sender As Object, e As EventArgs) Handles BtnAnahtar.Click
        On Error Resume Next

        buZaman = ""

        Err.Clear()

        Dim Result As RESULTAREO
        Result = New RESULTAREO

        If ConnectionWebOpen Then

            buZaman = ""
            Dim BuRecordVardi As Boolean = False


            Result = New RESULTAREO

            ' SQL Server styles 104 and 108 give dd.mm.yyyy and hh:mi:ss, so buZaman has the same
            ' shape as the local fallback below.
            Result = GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
            If Result.Status And Result.RowNumber > 0 Then
                ' Row 0 of the split result is skipped and blank lines are ignored, so the last
                ' non-blank row from index 1 on supplies buZaman.
                ReDim m_rdRows(-1)
                m_rdRows = Split(Result.Result, vbNewLine)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    Dim bl53 As Boolean = True
                    For i = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then Continue For
                        ' A cancel here leaves the sub before anything is written, so no licence
                        ' is recorded.
                        If bCancel Or bCancelLoad Then Exit Sub

                        buZaman = rdElreto(i, "buzaman")
                    Next
                End If
            End If

            ' The server time may be missing, so the local clock is used with each part
            ' zero-padded, e.g. day 5 and month 3 give "05.03." followed by the year and time.
            If buZaman = "" Then buZaman = Now.Day.ToString.PadLeft(2, "0") & "." & Now.Month.ToString.PadLeft(2, "0") & "." & Now.Year.ToString & " " & Now.Hour.ToString.PadLeft(2, "0") & ":" & Now.Minute.ToString.PadLeft(2, "0") & ":" & Now.Second.ToString.PadLeft(2, "0")

            Dim BuRecordVardicx As Boolean = False

            Result = New RESULTAREO

            ' Every value has its single quotes doubled so it stays inside its SQL string literal.
            Result = GetResultFromElreto("set", "update kod set lisans=1, lisanszaman='" & Replace(buZaman, "'", "''") & "', zaman='" & Replace(buZaman, "'", "''") & "', computername='" & Replace(MyComputerName, "'", "''") & "', username='" & Replace(MyUserName, "'", "''") & "', ip='" & Replace(MyIP, "'", "''") & "', kaynak='" & Replace(MyKaynak, "'", "''") & "' where kod='" & Replace(Kodum, "'", "''") & "'", "csv", False)
            If Result.Status And Result.RowNumber > 0 Then
                BuRecordVardicx = True
            End If


        End If


        ' This covers the offline path. There buZaman is still the empty string set at the start.
        If buZaman = "" Then buZaman = Now.Day.ToString.PadLeft(2, "0") & "." & Now.Month.ToString.PadLeft(2, "0") & "." & Now.Year.ToString & " " & Now.Hour.ToString.PadLeft(2, "0") & ":" & Now.Minute.ToString.PadLeft(2, "0") & ":" & Now.Second.ToString.PadLeft(2, "0")

        ' The remote steps above may have left an error in Err. Clearing it lets the check after
        ' the local update see only that update.
        Err.Clear()

        Using cmd As New SQLite.SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "update kod set lisans=1, lisanszaman=@lisanszaman, zaman=@zaman where kod=@kod"
            cmd.Parameters.AddWithValue("@lisanszaman", buZaman)
            cmd.Parameters.AddWithValue("@zaman", buZaman)
            cmd.Parameters.AddWithValue("@kod", Kodum)
            cmd.ExecuteNonQuery()
        End Using

        ' A failed local write stops before the restart, so the program does not come back up
        ' unlicensed.
        If Not Err.Number = 0 Then
            Dim vNameSpace As Object = ""
            WriteLog(Err, vNameSpace & IIf(Not vNameSpace = "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Not vNameSpace = "", ")", ""), "")
            MsgBox("Lisanslama işlemi sırasında hata oluştu." & vbNewLine & vbNewLine & Err.Description, vbOKOnly Or vbExclamation, "Elreto Uzlaştırmacı Uygulaması")
            Exit Sub
        End If

        ChDir(AppPath)
        My.Computer.FileSystem.CurrentDirectory = AppPath
        If My.Computer.FileSystem.FileExists(AppPath & "\afterlicense.bat") Then
            My.Computer.FileSystem.DeleteFile(AppPath & "\afterlicense.bat")
        End If
        ' The batch waits 5 seconds so this instance can exit before the new one starts, then
        ' launches the executable from AppPath, given through To83.
        Dim JobFile As New StreamWriter(AppPath & "\afterlicense.bat", False, System.Text.Encoding.Default)
        With JobFile
            .WriteLine("@echo off")
            .WriteLine("timeout /t 5")
            .WriteLine("start " & To83(AppPath) & "\Elreto.exe")
            .WriteLine("timeout /t 1")
            .WriteLine("exit")
            .Close()
        End With
        Dim myProcess As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo
        ' The message is modal, so the batch is started only after the user closes it.
        MsgBox("Lisanslama işlemi başarıyla tamamlandı. Şimdi uygulama yeniden başlatılacak.", vbOKOnly Or vbInformation, "Elreto Uzlaştırmacı Uygulaması")
        myProcess.WorkingDirectory = AppPath
        myProcess.UseShellExecute = False
        myProcess.FileName = AppPath & "\afterlicense.bat"
        myProcess.CreateNoWindow = True
        myProcess.WindowStyle = ProcessWindowStyle.Hidden
        System.Diagnostics.Process.Start(myProcess)
        ' End terminates the whole process right after the close request, so nothing after this
        ' line runs.
        Me.Close()
        End

    End Sub


    ''' <summary>
    ''' Re-lays out the main form on every resize. It hides all TipPanel entries and moves
    ''' PanelChromeYedek past the right edge. It sets the splitter limits from the panels' minimum
    ''' sizes and clamps both split positions. Panel2 is widened only when there is room.
    ''' </summary>
    Private Sub MainFrm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error Resume Next

        On Error Resume Next

        For Each X In TipPanel
            If Not X Is Nothing Then
                X.Visible = False
            End If
        Next

        PanelChromeYedek.Left = Me.Width + 1000

        '/// VSplit
        VSplit.MinSize = Panel2.MinimumSize.Width
        VSplit.MinExtra = Panel1.MinimumSize.Width

        '/// HSplit
        HSplit.MinSize = TabDetay.MinimumSize.Height
        HSplit.MinExtra = TarafListPanel.MinimumSize.Height

        VSplit.Refresh()
        HSplit.Refresh()

        If VSplit.Left < VSplit.MinExtra Then
            VSplit.SplitPosition = VSplit.MinExtra
        End If
        If VSplit.Left > VSplit.MinSize Then
            VSplit.SplitPosition = VSplit.MinSize
        End If

        If HSplit.Top < HSplit.MinExtra Then
            HSplit.SplitPosition = HSplit.MinExtra
        End If
        If HSplit.Top > HSplit.MinSize Then
            HSplit.SplitPosition = HSplit.MinSize
        End If

        ' cDif is a fixed 1157 plus two splitter widths, Panel1's side margins and 31. For
        ' example, a splitter width of 4 and margins of 3 and 3 give 1202, so a form 1500 wide
        ' sets Panel2 to 298 when 1500 exceeds 1202 plus Panel2's minimum width.
        Dim cDif As Object = 1157 + VSplit.Width + Panel1.Margin.Left + Panel1.Margin.Right + 31 + VSplit.Width
        If Me.Width > cDif + Panel2.MinimumSize.Width Then
            Panel2.Width = Me.Width - cDif
        End If

    End Sub

    ''' <summary>
    ''' Copies the cookies in AllCook into the Selenium driver. Each copy gets the domain of the
    ''' driver's first existing cookie or, failing that, the host of Url. Each AddCookie has its own
    ''' Try, so one rejected cookie does not stop the rest. Nothing happens when AllCook is Nothing
    ''' or empty.
    ''' </summary>
    Private Sub SenkronCookie(ByVal Url As String)

        If Not (AllCook Is Nothing OrElse AllCook.Count = 0) Then


            Dim LDomain As String = If(driver.Manage().Cookies.AllCookies.Count > 0, driver.Manage().Cookies.AllCookies(0).Domain.ToString, "")
            If LDomain.Trim = "" Then
                LDomain = New Uri(Url).Host
            End If
            If LDomain.Trim <> "" Then
                For Each X In AllCook
                    Dim LCook As OpenQA.Selenium.Cookie = New OpenQA.Selenium.Cookie(X.Name, X.Value, LDomain, X.Path, X.Expiry)
                    Try
                        driver.Manage().Cookies.AddCookie(LCook)
                    Catch ex As Exception
                        Dim LErr As String = ex.Message.ToString()
                    End Try
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads Url in Chrome on a pool task while the UI thread pumps DoEvents, so cancel flags and a
    ''' closed browser are noticed. On cancel it returns "CANCEL" after Chrome_Cancel. Otherwise it
    ''' returns the entity-decoded page source. Timers stopped on entry are restarted with
    ''' StartTimers(bExist) on every return path.
    ''' </summary>
    Private Function Chrome_Navigate(ByVal Url As String, Optional ByVal nWait As Boolean = True) As String

        Dim th As Thread = Nothing
        TxtURL.Text = Url
        Dim bExist As Object = StopTimers()
        Dim vNameSpace As Object = System.Reflection.MethodBase.GetCurrentMethod.Name
        bCancelLoad = False

        Dim c As Object = Me.ActiveControl

        Dim t As Task = Task.Run(
        Sub()
            ' The worker thread is captured so a cancel can stop it while GoToUrl is still
            ' running.
            th = Thread.CurrentThread
            driver.Navigate().GoToUrl(Url)
        End Sub)
            ' Focus goes back to the control that was active before the call.
            If Not c Is Nothing Then
                c.Focus()
            End If
            Do
                ' Ten DoEvents passes run between tests of the exit conditions. The inner and
                ' outer tests check the same conditions, so either can end the wait.
                For i = 1 To 10
                    Application.DoEvents()
                    If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or t.IsCompleted Or Not CheckChrome(False, False) Or Not nWait Then Exit For
                Next
            Loop Until bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or t.IsCompleted Or Not CheckChrome(False, False) Or Not nWait

            ' The cancel test leaves out task completion and nWait, so a finished or non-waiting
            ' load continues to the source read.
            If bCancel Or bCancelLoad Or (OnConnect And CancelConnect) Or Not CheckChrome(False, False) Then
                If th IsNot Nothing AndAlso th.ThreadState = System.Threading.ThreadState.Running Then
                    th.Abort()
                End If
                Chrome_Cancel()
                StartTimers(bExist)
                TxtURL.Text = driver.Url
                Return "CANCEL"
            End If

        If Not Err.Number = 0 Then
            vNameSpace = ""
            WriteLog(Err, vNameSpace & IIf(Not vNameSpace = "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Not vNameSpace = "", ")", ""), "")
        End If
        Dim rHTML As String = ""

        c = Me.ActiveControl

        th = Nothing
        Dim ts As Task = Task.Run(
        Sub()
            th = Thread.CurrentThread
            rHTML = driver.PageSource
        End Sub
        )
            If Not c Is Nothing Then
                c.Focus()
            End If
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or ts.IsCompleted Or Not CheckChrome(False, False) Or Not nWait

            If bCancel Or bCancelLoad Or Not CheckChrome(False, False) Then
                If th IsNot Nothing AndAlso th.ThreadState = System.Threading.ThreadState.Running Then
                    th.Abort()
                End If
                Chrome_Cancel()
                StartTimers(bExist)
                TxtURL.Text = driver.Url
                Return "CANCEL"
            End If

        If Not Err.Number = 0 Then
            vNameSpace = ""
            WriteLog(Err, vNameSpace & IIf(Not vNameSpace = "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Not vNameSpace = "", ")", ""), "")
        End If

        ' After the first read the code waits until DateDiff reports one second, then reads
        ' PageSource again. The returned HTML is this later read; the first one is discarded.
        Dim buZaman = Now
        Do
            Application.DoEvents()
        Loop Until Math.Abs(DateDiff(DateInterval.Second, buZaman, Now)) >= 1

        rHTML = ""
        rHTML = driver.PageSource

        StartTimers(bExist)

        TxtURL.Text = driver.Url

        Return HTMLEntititesDecode(rHTML)


    End Function

    ''' <summary>
    ''' Draws a grip of two dark-gray lines, 1 pixel either side of the centre. Each line runs 20
    ''' pixels above and below half the height, e.g. a height of 400 gives lines from 180 to 220.
    ''' The Graphics comes from the handle and e is unused, which lets the Resize and
    ''' LocationChanged handlers call it with Nothing.
    ''' </summary>
    Private Sub VSplit_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles VSplit.Paint

        Using Graph As Graphics = Graphics.FromHwndInternal(VSplit.Handle)
            Graph.Clear(VSplit.BackColor)

            Dim Derece4_1 = Graph.VisibleClipBounds.Height / 4 * 1
            Dim Derece4_2 = Graph.VisibleClipBounds.Height / 4 * 2
            Dim Derece4_3 = Graph.VisibleClipBounds.Height / 4 * 3

            Using LPen As New Pen(Color.DarkGray)
                Graph.DrawLine(LPen, Graph.VisibleClipBounds.Width / 2 - 1, Derece4_2 - 20, Graph.VisibleClipBounds.Width / 2 - 1, Derece4_2 + 20)
                Graph.DrawLine(LPen, Graph.VisibleClipBounds.Width / 2 + 1, Derece4_2 - 20, Graph.VisibleClipBounds.Width / 2 + 1, Derece4_2 + 20)
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Same grip as VSplit_Paint, turned horizontal: the two lines sit 1 pixel above and below half
    ''' the height and run 20 pixels either side of half the width.
    ''' </summary>
    Private Sub HSplit_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles HSplit.Paint

        Using Graph As Graphics = Graphics.FromHwndInternal(HSplit.Handle)
            Graph.Clear(HSplit.BackColor)

            Dim Derece4_1 = Graph.VisibleClipBounds.Width / 4 * 1
            Dim Derece4_2 = Graph.VisibleClipBounds.Width / 4 * 2
            Dim Derece4_3 = Graph.VisibleClipBounds.Width / 4 * 3

            Using LPen As New Pen(Color.DarkGray)
                Graph.DrawLine(LPen, Derece4_2 - 20, Graph.VisibleClipBounds.Height / 2 - 1, Derece4_2 + 20, Graph.VisibleClipBounds.Height / 2 - 1)
                Graph.DrawLine(LPen, Derece4_2 - 20, Graph.VisibleClipBounds.Height / 2 + 1, Derece4_2 + 20, Graph.VisibleClipBounds.Height / 2 + 1)
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Same horizontal grip as HSplit_Paint, drawn on HSplit1.
    ''' </summary>
    Private Sub HSplit1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles HSplit1.Paint

        Using Graph As Graphics = Graphics.FromHwndInternal(HSplit1.Handle)
            Graph.Clear(HSplit1.BackColor)

            Dim Derece4_1 = Graph.VisibleClipBounds.Width / 4 * 1
            Dim Derece4_2 = Graph.VisibleClipBounds.Width / 4 * 2
            Dim Derece4_3 = Graph.VisibleClipBounds.Width / 4 * 3

            Using LPen As New Pen(Color.DarkGray)
                Graph.DrawLine(LPen, Derece4_2 - 20, Graph.VisibleClipBounds.Height / 2 - 1, Derece4_2 + 20, Graph.VisibleClipBounds.Height / 2 - 1)
                Graph.DrawLine(LPen, Derece4_2 - 20, Graph.VisibleClipBounds.Height / 2 + 1, Derece4_2 + 20, Graph.VisibleClipBounds.Height / 2 + 1)
            End Using
        End Using

    End Sub

    ''' <summary>
    ''' The grip position depends on the splitter's current size, so it is redrawn whenever the
    ''' splitter moves or is resized.
    ''' </summary>
    Private Sub VSplit_LocationChanged(sender As Object, e As EventArgs) Handles VSplit.LocationChanged

        VSplit_Paint(Nothing, Nothing)

    End Sub

    Private Sub VSplit_Resize(sender As Object, e As EventArgs) Handles VSplit.Resize

        VSplit_Paint(Nothing, Nothing)

    End Sub

    Private Sub HSplit_LocationChanged(sender As Object, e As EventArgs) Handles HSplit.LocationChanged

        HSplit_Paint(Nothing, Nothing)

    End Sub

    Private Sub HSplit_Resize(sender As Object, e As EventArgs) Handles HSplit.Resize

        HSplit_Paint(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Copies the code without its hyphens, e.g. "AB-CD" becomes "ABCD".
    ''' </summary>
    Private Sub Mn_KodCopy_Click(sender As Object, e As EventArgs) Handles Mn_KodCopy.Click

        LblKod.SelectAll()
        Clipboard.Clear()
        Clipboard.SetText(ReplaceStr(LblKod.Text, "-", "", 1, -1, CompareMethod.Text))

    End Sub

End Class
