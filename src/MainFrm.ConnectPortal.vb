Imports Elreto.MainModule
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.PhantomJS
Imports Microsoft.Win32
Imports System.Net.Mail
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a single-quoted SQL literal. For
    ''' example, O'Neil becomes O''Neil. Each TC, name, sicil and machine value built into the query
    ''' strings below goes through it.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As String) As String
        Return Replace(value, "'", "''")
    End Function

    ''' <summary>
    ''' The routine's path depends on PasswordTimeOut and on btnConnect's caption. It logs in
    ''' through the browser, reads the profile, stores it in the local TC table and, when conweb is
    ''' set, in the remote kod record. Most paths end at the bitis label, and each early exit after
    ''' StopTimers restarts the timers.
    ''' </summary>
    Private Sub ConnectPortal()
        ' With Resume Next, a failing statement is skipped and only Err is set. The TC table
        ' writes below clear Err before each ExecuteNonQuery and read Err.Number afterwards to
        ' decide whether the next fallback statement runs.
        On Error Resume Next
        Dim sonuc, bakkod, kontrol, tcError, ResponseTxt1, eyer, msgx
        Dim conweb As Boolean
        Dim RES3 As New RESULTAREO

        ' The remote kod check runs only when Lisans is not True and txtTC holds none of the four
        ' listed values. It asks whether this TC is already recorded under a kod other than Kodum.
        If Not Lisans = True And Not txtTC.Text = "11111111110" And Not txtTC.Text = "22222222220" And Not txtTC.Text = "33333333330" And Not txtTC.Text = "44444444440" Then
            bakkod = ""
            kontrol = False
            RES3 = New RESULTAREO
            ' isnull(...,'') makes the query return a row even when nothing matches. bakkod then
            ' ends as "" and the check passes.
            RES3 = GetResultFromElreto("get", "select isnull((select kod from kod where tc='" & SqlText(txtTC.Text) & "' and kod<>'" & SqlText(Kodum) & "'),'') as kod", "csv", False)
            If RES3.Status = True And RES3.RowNumber > 0 Then
                ReDim m_rdRows(-1)
                ' The CSV result is split on CRLF. The loop starts at index 1, so element 0 is
                ' skipped as the header line. Each pass hands the row index and the column name
                ' "kod" to rdElreto.
                m_rdRows = Split(RES3.Result, vbCrLf)
                ' An upper bound above 0 needs at least one line after the header. For example,
                ' "kod" & vbCrLf & "X" splits into two elements, which gives an upper bound of 1.
                If m_rdRows.GetUpperBound(0) > 0 Then
                    kontrol = True
                    For msk = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(msk).Trim = "" Then
                            Continue For
                        End If
                        If bCancel Or bCancelLoad = True Then
                            Exit Sub
                        End If
                        ' When there are several non-empty rows, each pass overwrites bakkod, so
                        ' the last row decides.
                        bakkod = rdElreto(msk, "kod")
                    Next
                End If
            End If

            ' A non-empty bakkod blocks the connection. This exit comes before StopTimers, so
            ' there are no timers to restart.
            If Not bakkod = "" Then
                MsgBox("Daha önceden farklı bir uygulama kodu ile lisanslı sürüm kullanmış olduğunuz tespit edildiğinden, bu uygulama kodu ile portal bağlantısı yapamazsınız. Kullanıma devam edebilmek için lütfen lisans alınız ya da uygulama açılışında size sorulan e-Devlet teyit işlemine Evet cevabını verin.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                Exit Sub
            End If
        End If

        ' enabll holds what StopTimers returned. Each later exit passes it back to StartTimers.
        Dim enabll = StopTimers()
        Dim sessionAlive As Boolean = False

        ' IsI is form state and is refreshed again at bitis. Chrome is opened only when the host
        ' answers.
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")

        If IsI = True Then
            If Not CheckChrome(False, False) = True Then
                Call OpenChrome(False)
            End If
        End If

        ' If the browser is still not available after the open attempt, the routine stops here and
        ' restarts the timers.
        If Not CheckChrome(True, True) = True Then
            StartTimers(enabll)
            Exit Sub
        End If

        DList.Items.Clear()

        ' The cancel-all button handler is called directly with Nothing for sender and args,
        ' before any login step.
        Call BtnTümİptal_Click(Nothing, Nothing)

        ' Re-login after a timeout. A live session jumps straight to devam. Otherwise the current
        ' page must show at least one of four landmark texts, or the routine quits. The branch
        ' then falls through to dvmet, where IHtml still holds that page, so control reaches
        ' devam.
        If PasswordTimeOut = True Then
            sessionAlive = CheckSession()
            If sessionAlive = True Then GoTo devam
            IHtml = Chrome_Source()
            If IHtml.ToString = "CANCEL" Then GoTo bitis
            ' CompareMethod.Text makes each search case-insensitive. The condition is true only
            ' when all four texts are absent, so a page with any one of them passes.
            If InStr(1, IHtml, "Ana Sayfa", CompareMethod.Text) <= 0 And InStr(1, IHtml, "Gelen İşler", CompareMethod.Text) <= 0 And InStr(1, IHtml, "Aktif Görevlendirmelerim", CompareMethod.Text) <= 0 And InStr(1, IHtml, "Dosya Reddiyatları", CompareMethod.Text) <= 0 Then
                StartTimers(enabll)
                Exit Sub
            End If

            PasswordTimeOut = False
            CancelConnect = False
            bCancelLoad = False
            ' The "İptal" caption turns the button into a cancel button for the rest of the
            ' attempt. The Else branch below dispatches on this same caption.
            btnConnect.Text = "İptal"
            isConnected = False

            If IsI = False Then
                StartTimers(enabll)
                Exit Sub
            End If

            ' To go on, CheckTC must return "" and the trimmed TC must be 11 characters long. The
            ' password may be blank only in manual mode.
            tcError = CheckTC(txtTC.Text)

            If Not tcError = "" Or Not Len(txtTC.Text.Trim) = 11 Or (txtPass.Text.Trim = "" And Not chkManual.CheckState = CheckState.Checked) Then
                StartTimers(enabll)
                Exit Sub
            End If

            ' With OnConnect True, each Chrome_* wait also ends when CancelConnect is set.
            ' AccessibleDescription records the start time of the attempt.
            OnConnect = True
            StatusLabel2.Image = PicLoading.Image
            StatusLabel2.AccessibleDescription = Now()
            TimerCounter.Enabled = True
            StatusLabel2.Text = "Portal sistemine giriş yapılıyor..."
        Else
            ' The caption acts as a state. "Bağlan" starts a connection, "Çıkış" ends the portal
            ' session, and "İptal" stops an attempt in progress.
            If btnConnect.Text = "Bağlan" Then
                CancelConnect = False
                bCancelLoad = False
                CancelConnectManual = False
                btnConnect.Text = "İptal"
                sessionAlive = CheckSession()
                ' A live session skips the login form. Otherwise hzli runs the owner and input
                ' checks first.
                If sessionAlive = True Then GoTo devam Else GoTo hzli
            ElseIf btnConnect.Text = "Çıkış" Then
                ' Logout loads the session-kill address and clears JSESSIONID. It also sets
                ' CancelConnectManual, which the manual-login loop treats as a stop.
                IHtml = Chrome_Navigate("https://uzlastirmaci.uyap.gov.tr/main/uzlastirmaci/kill_session.uyap", False)
                CancelConnect = False
                bCancelLoad = False
                CancelConnectManual = True
                OnConnect = False
                isConnected = False
                btnConnect.Text = "Bağlan"
                JSESSIONID = ""
                StartTimers(enabll)
                Exit Sub
            ElseIf btnConnect.Text = "İptal" Then
                isConnected = False
                OnConnect = False
                CancelConnect = True
                CancelConnectManual = True
                ' The cancel is sent to the browser at once. At bitis, with bCancelLoad False and
                ' CancelConnect True, the cancelled message is shown and the session-kill address
                ' is loaded if the host answers.
                Chrome_Cancel()
                btnConnect.Text = "Bağlan"
                GoTo bitis
            End If
hzli:
            ' When a license and an owner TC (Sahip) are both set, only that trimmed TC may
            ' connect.
            If Lisans = True And Not Sahip = "" Then
                If Not txtTC.Text.Trim = Sahip Then
                    isConnected = False
                    OnConnect = False
                    CancelConnect = True
                    btnConnect.Text = "Bağlan"
                    MsgBox("Mevcut lisans haklarına sahip kimlik bilgisinden (" & Sahip & ") başka bir kimlik bilgisi ile bağlantı sağlayamazsınız.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    StartTimers(enabll)
                    Exit Sub
                End If
            End If

            ProcessList.Items.Clear()
            CancelConnect = False
            bCancelLoad = False

            If IsI = False Then
                StartTimers(enabll)
                Exit Sub
            End If

            tcError = CheckTC(txtTC.Text)

            If Not tcError = "" Or Not Len(txtTC.Text.Trim) = 11 Or (txtPass.Text.Trim = "" And Not chkManual.CheckState = CheckState.Checked) Then
                StartTimers(enabll)
                Exit Sub
            End If

            ' ConnectionWebOpen is read once into conweb. conweb later decides whether the remote
            ' kod record is updated.
            conweb = ConnectionWebOpen

            OnConnect = True
            ' TimerProcess is paused during login. It is enabled again at the end only when the
            ' connection succeeded.
            TimerProcess.Enabled = False
            StatusLabel2.Image = PicLoading.Image
            StatusLabel2.AccessibleDescription = Now()
            TimerCounter.Enabled = True
            StatusLabel2.Text = "Portal sistemine giriş yapılıyor..."

            ResponseTxt = ""

            ' sessionAlive is checked again before the login page is loaded. Every nested Else
            ' jumps to devam when a session exists.
            If Not sessionAlive = True Then
                isConnected = False
                sessionAlive = CheckSession()

                If Not sessionAlive = True Then
                    IHtml = Chrome_Navigate("https://uzlastirmaci.uyap.gov.tr/startByEDevlet", True)
                    If IHtml.ToString = "CANCEL" Then
                        GoTo bitis
                    End If
                    ' Only if none of the four login-page markers is present does the attempt end
                    ' at bitis.
                    If InStr(1, IHtml, "T.C. Kimlik No") <= 0 And InStr(1, IHtml, "e-Devlet Şifresi") <= 0 And InStr(1, IHtml, "doğruladığınız cep telefonunuzdan yenileme işlemi yapabilirsiniz") <= 0 And InStr(1, IHtml, "https://uzlastirmaci.uyap.gov.tr/login.uyap") <= 0 Then
                        GoTo bitis
                    End If
                    If Not sessionAlive = True Then
                        ' Manual mode types the TC, clears the password field, brings this window
                        ' forward and focuses the field in the page, so the user types the
                        ' password in the browser tab.
                        If chkManual.CheckState = CheckState.Checked Then
                            TabMain.SelectTab("PanelChrome")
                            TabMain.Refresh()
                            PanelChrome.Refresh()
                            ' The command strings share one pattern: Id, the element id, an empty
                            ' field, ACTION, the action name and its argument. A "CANCEL" result
                            ' at any step sends control to bitis.
                            IHtml = Chrome_Element("Id~tridField~~ACTION~Clear~", False)
                            If IHtml.ToString = "CANCEL" Then
                                GoTo bitis
                            End If
                            IHtml = Chrome_Element("Id~tridField~~ACTION~SendKeys~" & txtTC.Text, False)
                            If IHtml.ToString = "CANCEL" Then
                                GoTo bitis
                            End If
                            IHtml = Chrome_Element("Id~egpField~~ACTION~Clear~", False)
                            If IHtml.ToString = "CANCEL" Then
                                GoTo bitis
                            End If

                            SetForegroundWindow(CInt(MeHWND(0)))
                            ' This script call goes straight to the driver, not through
                            ' Chrome_Execute. It therefore runs on the UI thread without the
                            ' cancel wait.
                            driver.ExecuteScript("document.getElementById(""egpField"").focus()")
                            ' Each pass calls Chrome_Source, which has its own cancellable wait.
                            ' The loop ends only when all four landmarks appear together, which is
                            ' stricter than the any-of test used elsewhere and here
                            ' case-sensitive, or when a cancel flag or "CANCEL" appears.
                            Do
                                Application.DoEvents()
                                IHtml = Chrome_Source()
                            Loop Until bCancel = True Or CancelConnect = True Or CancelConnectManual = True Or IHtml.ToString = "CANCEL" Or (InStr(1, IHtml, "Ana Sayfa") > 0 And InStr(1, IHtml, "Gelen İşler") > 0 And InStr(1, IHtml, "Aktif Görevlendirmelerim") > 0 And InStr(1, IHtml, "Dosya Reddiyatları") > 0)
                            ' A cancel goes to bitis. Otherwise the page is logged in and dvmet
                            ' finds the landmarks in IHtml.
                            If bCancel = True Or CancelConnect = True Or CancelConnectManual = True Or IHtml.ToString = "CANCEL" Then
                                GoTo bitis
                            Else
                                GoTo dvmet
                            End If
                        End If
                        ' Automatic mode clears and fills the TC, clears and fills the password,
                        ' then sends Enter to submit the form.
                        IHtml = Chrome_Element("Id~tridField~~ACTION~Clear~", False)
                        If IHtml.ToString = "CANCEL" Then
                            GoTo bitis
                        End If
                        IHtml = Chrome_Element("Id~tridField~~ACTION~SendKeys~" & txtTC.Text, False)
                        If IHtml.ToString = "CANCEL" Then
                            GoTo bitis
                        End If
                        IHtml = Chrome_Element("Id~egpField~~ACTION~Clear~", False)
                        If IHtml.ToString = "CANCEL" Then
                            GoTo bitis
                        End If
                        IHtml = Chrome_Element("Id~egpField~~ACTION~SendKeys~" & txtPass.Text, False)
                        If IHtml.ToString = "CANCEL" Then
                            GoTo bitis
                        End If
                        IHtml = Chrome_Element("Id~egpField~~ACTION~SendKeys~" & OpenQA.Selenium.Keys.Enter, False)
                        If IHtml.ToString = "CANCEL" Then
                            GoTo bitis
                        End If
                        IHtml = Chrome_Source()
                        If IHtml.ToString = "CANCEL" Then
                            GoTo bitis
                        End If
                        ' The page is accepted if it shows any landmark, "Devam Et", "Hayır" or
                        ' the autofill-close script text. Only when all of these are absent does
                        ' the attempt end.
                        If InStr(1, IHtml, "Ana Sayfa") <= 0 And InStr(1, IHtml, "Gelen İşler") <= 0 And InStr(1, IHtml, "Aktif Görevlendirmelerim") <= 0 And InStr(1, IHtml, "Dosya Reddiyatları") <= 0 And InStr(1, IHtml, "Devam Et") <= 0 And InStr(1, IHtml, "Hayır") <= 0 And InStr(1, IHtml, "wvb_autofill.returnValue=false;wvb_autofill.close()") <= 0 Then
                            GoTo bitis
                        End If
                        ' When the page holds the autofill dialog's close script, that script is
                        ' run and the form is filled and submitted again with the same steps.
                        If InStr(1, IHtml, "wvb_autofill.returnValue=false;wvb_autofill.close()", CompareMethod.Text) > 0 Then
                            eyer = True
                            If eyer = True Then
                                IHtml = Chrome_Execute("wvb_autofill.returnValue=false;wvb_autofill.close();")
                                If IHtml.ToString = "CANCEL" Then
                                    GoTo bitis
                                End If
                                IHtml = Chrome_Element("Id~tridField~~ACTION~Clear~", False)
                                If IHtml.ToString = "CANCEL" Then
                                    GoTo bitis
                                End If
                                IHtml = Chrome_Element("Id~tridField~~ACTION~SendKeys~" & txtTC.Text, False)
                                If IHtml.ToString = "CANCEL" Then
                                    GoTo bitis
                                End If
                                IHtml = Chrome_Element("Id~egpField~~ACTION~Clear~", False)
                                If IHtml.ToString = "CANCEL" Then
                                    GoTo bitis
                                End If
                                IHtml = Chrome_Element("Id~egpField~~ACTION~SendKeys~" & txtPass.Text, False)
                                If IHtml.ToString = "CANCEL" Then
                                    GoTo bitis
                                End If
                                IHtml = Chrome_Element("Id~egpField~~ACTION~SendKeys~" & OpenQA.Selenium.Keys.Enter, False)
                                If IHtml.ToString = "CANCEL" Then
                                    GoTo bitis
                                End If
                            End If
                        End If
                        ' A password-change prompt is recognised only when all three markers are
                        ' present. The browser tab is shown, the state returns to "Bağlan" and the
                        ' routine exits so the user can answer in the browser.
                        If InStr(1, IHtml, "value=""Devam Et""", CompareMethod.Text) > 0 And InStr(1, IHtml, "value=""dahaSonraDegistir""", CompareMethod.Text) > 0 And InStr(1, IHtml, "Şifrenizi değiştirmek ister misiniz?", CompareMethod.Text) > 0 Then
                            TabMain.SelectTab("PanelChrome")
                            OnConnect = False
                            CancelConnect = False
                            bCancelLoad = False
                            btnConnect.Text = "Bağlan"
                            StatusLabel2.Image = Nothing
                            StatusLabel2.AccessibleDescription = ""
                            TimerCounter.Enabled = False
                            StatusLabel2.Text = ""
                            StartTimers(enabll)
                            Exit Sub
                        End If
                    Else
                        GoTo devam
                    End If
                Else
                    GoTo devam
                End If
            Else
                GoTo devam
            End If
        End If

' dvmet is reached from the manual loop or by falling out of the main If. Without a live session,
' the page in IHtml must show at least one landmark to continue.
dvmet:
        If Not sessionAlive = True Then
            ' The Then part is empty. With all four landmarks absent, nothing runs and control
            ' drops to bitis.
            If InStr(1, IHtml, "Ana Sayfa", CompareMethod.Text) <= 0 And InStr(1, IHtml, "Gelen İşler", CompareMethod.Text) <= 0 And InStr(1, IHtml, "Aktif Görevlendirmelerim", CompareMethod.Text) <= 0 And InStr(1, IHtml, "Dosya Reddiyatları", CompareMethod.Text) <= 0 Then
            Else
' devam is also the direct entry for a live session. A fresh page source is read, and the
' wrong-credential or security-code text leaves isConnected False so that bitis shows the password
' message.
devam:
                IHtml = Chrome_Source()
                If InStr(1, IHtml, "Kimlik no veya şifre hatalıdır", CompareMethod.Text) > 0 Or InStr(1, IHtml, "Güvenlik Kodu", CompareMethod.Text) > 0 Then
                Else
                    isConnected = True

                    ' AllCook keeps every cookie. If no JSESSIONID cookie exists, reading its
                    ' Value fails and Resume Next skips the assignment, leaving the "" set just
                    ' before.
                    If driver.Manage IsNot Nothing Then
                        If driver.Manage.Cookies IsNot Nothing Then
                            AllCook = driver.Manage.Cookies.AllCookies()
                        End If
                    End If

                    JSESSIONID = ""
                    JSESSIONID = driver.Manage.Cookies.GetCookieNamed("JSESSIONID").Value.ToString.Trim

                    StatusLabel4.ForeColor = Color.DarkGreen
                    ' The label is as wide as the measured text plus 2 pixels, but at least 65. A
                    ' measured 58 gives 65; a measured 70 gives 72.
                    StatusLabel4.Width = IIf(TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2)
                    StatusLabel4.Text = "Portal Aktif"

                    Dim uid As String = ""
                    Dim uisim As String = ""

                    ResponseTxt1 = ""
                    ' A "CANCEL" from the profile request clears isConnected before going to
                    ' bitis.
                    ResponseTxt1 = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/getUzlastirmaciDurumveKomisyonBilgileri.ajx")
                    If ResponseTxt1.ToString = "CANCEL" Then isConnected = False : GoTo bitis

                    ' Values are cut from the JSON text by string search: each one starts right
                    ' after its key and ends before the next comma. For {"uzlastirmaciId":123, the
                    ' key sits at 2 and is 17 characters long, and the comma is at 22, so Mid
                    ' takes 22-2-17=3 characters, "123".
                    Dim tr As Object = 0
                    tr = InStr(1, ResponseTxt1, """uzlastirmaciId"":", CompareMethod.Text)
                    If tr > 0 Then
                        Dim sit As Object = 0
                        sit = InStr(tr + """uzlastirmaciId"":".Length, ResponseTxt1, ",", CompareMethod.Text)
                        If sit > 0 Then
                            uid = Mid(ResponseTxt1, tr + """uzlastirmaciId"":".Length, sit - tr - """uzlastirmaciId"":".Length)
                        End If
                    End If
                    tr = 0
                    ' The key starts with a quote, so "adi": cannot match inside "soyadi":. The
                    ' surname is looked up only after a first name was found.
                    tr = InStr(1, ResponseTxt1, """adi"":", CompareMethod.Text)
                    If tr > 0 Then
                        Dim sit As Object = 0
                        sit = InStr(tr + """adi"":".Length, ResponseTxt1, ",", CompareMethod.Text)
                        If sit > 0 Then
                            uisim = Mid(ResponseTxt1, tr + """adi"":".Length, sit - tr - """adi"":".Length)
                            tr = 0
                            tr = InStr(1, ResponseTxt1, """soyadi"":", CompareMethod.Text)
                            If tr > 0 Then
                                Dim sit2 As Object = 0
                                sit2 = InStr(tr + """soyadi"":".Length, ResponseTxt1, ",", CompareMethod.Text)
                                If sit2 > 0 Then
                                    uisim = uisim & " " & Mid(ResponseTxt1, tr + """soyadi"":".Length, sit2 - tr - """soyadi"":".Length)
                                End If
                            End If
                        End If
                    End If
                    ' Quotes around string values are removed, so "X" becomes X. An empty result
                    ' leaves Sicil or Isim as it was.
                    uid = Replace(uid, """", "")
                    uisim = Replace(uisim, """", "")
                    If Not uid = "" Then Sicil = uid
                    If Not uisim = "" Then Isim = uisim

                    ' The label shows the name with the sicil in parentheses. Isim "A B" and Sicil
                    ' "42" give "A B (42)", Sicil alone gives " (42)", and both empty give "".
                    lblIsim.Text = IIf(Not Isim = "" Or Not Sicil = "", Isim & IIf(Not Sicil = "", " (" & Sicil & ")", ""), "")
                    txtKim.Text = Isim

                    PanelT_ClientSizeChanged(Nothing, Nothing)

                    Command = New SQLiteCommand
                    Command.Connection = Connection
                    Command.CommandType = CommandType.Text
                    ' Every TC row first gets son=False, so the row written below is the one with
                    ' son=True.
                    Command.CommandText = "update TC set son=False"
                    Command.ExecuteNonQuery()

                    Dim FotoBytes() As Byte = GetProfilePhoto()

                    If Not ProfilePhoto.Image Is Nothing Then
                        ' With a photo, the writes are tried in a chain: insert with foto, then
                        ' update with foto, then insert without it, then update without it. Each
                        ' step runs only after the previous one set Err. The password is stored
                        ' only when chkHatırla is checked, as the Encrypt output with each '
                        ' replaced by <#>.
                        Command.CommandText = "insert into TC (tcme,isim,sicil,eparola,hatırla,son,foto) values ('" & SqlText(txtTC.Text) & "','" & SqlText(Isim) & "','" & SqlText(Sicil) & "','" & IIf(chkHatırla.CheckState = CheckState.Checked, ReplaceStr(Encrypt(txtPass.Text, "YOUR_ENCRYPTION_KEY"), "'", "<#>", 1, -1, CompareMethod.Text), "") & "'," & IIf(chkHatırla.CheckState = CheckState.Checked, "True", "False") & ",True,@foto)"
                        Command.Parameters.AddWithValue("@foto", FotoBytes)
                        Err.Clear()
                        Command.ExecuteNonQuery()
                        If Err.Number <> 0 Then
                            msgx = ""
                            WriteLog(Err, msgx & IIf(msgx <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(msgx <> "", ")", ""), "")
                            Command.CommandText = "update TC set isim='" & SqlText(Isim) & "', sicil='" & SqlText(Sicil) & "', eparola='" & IIf(chkHatırla.CheckState = CheckState.Checked, ReplaceStr(Encrypt(txtPass.Text, "YOUR_ENCRYPTION_KEY"), "'", "<#>", 1, -1, CompareMethod.Text), "") & "', hatırla=" & IIf(chkHatırla.CheckState = CheckState.Checked, "True", "False") & ", son=True, foto=@foto where tcme='" & SqlText(txtTC.Text) & "'"
                            Command.Parameters.AddWithValue("@foto", FotoBytes)
                            Err.Clear()
                            Command.ExecuteNonQuery()
                            If Err.Number <> 0 Then
                                msgx = ""
                                WriteLog(Err, msgx & IIf(msgx <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(msgx <> "", ")", ""), "")
                                Command.CommandText = "insert into TC (tcme,isim,sicil,eparola,hatırla,son) values ('" & SqlText(txtTC.Text) & "','" & SqlText(Isim) & "','" & SqlText(Sicil) & "','" & IIf(chkHatırla.CheckState = CheckState.Checked, ReplaceStr(Encrypt(txtPass.Text, "YOUR_ENCRYPTION_KEY"), "'", "<#>", 1, -1, CompareMethod.Text), "") & "'," & IIf(chkHatırla.CheckState = CheckState.Checked, "True", "False") & ",True)"
                                Err.Clear()
                                Command.ExecuteNonQuery()
                                If Err.Number <> 0 Then
                                    msgx = ""
                                    WriteLog(Err, msgx & IIf(msgx <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(msgx <> "", ")", ""), "")
                                    Command.CommandText = "update TC set isim='" & SqlText(Isim) & "', sicil='" & SqlText(Sicil) & "', eparola='" & IIf(chkHatırla.CheckState = CheckState.Checked, ReplaceStr(Encrypt(txtPass.Text, "YOUR_ENCRYPTION_KEY"), "'", "<#>", 1, -1, CompareMethod.Text), "") & "', hatırla=" & IIf(chkHatırla.CheckState = CheckState.Checked, "True", "False") & ", son=True where tcme='" & SqlText(txtTC.Text) & "'"
                                    Err.Clear()
                                    Command.ExecuteNonQuery()
                                    If Err.Number <> 0 Then
                                        msgx = ""
                                        WriteLog(Err, msgx & IIf(msgx <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(msgx <> "", ")", ""), "")
                                    End If
                                End If
                            End If
                        End If
                    Else
                        ' Without a photo, the chain is only an insert and then an update, neither
                        ' with a foto column.
                        Command.CommandText = "insert into TC (tcme,isim,sicil,eparola,hatırla,son) values ('" & SqlText(txtTC.Text) & "','" & SqlText(Isim) & "','" & SqlText(Sicil) & "','" & IIf(chkHatırla.CheckState = CheckState.Checked, ReplaceStr(Encrypt(txtPass.Text, "YOUR_ENCRYPTION_KEY"), "'", "<#>", 1, -1, CompareMethod.Text), "") & "'," & IIf(chkHatırla.CheckState = CheckState.Checked, "True", "False") & ",True)"
                        Err.Clear()
                        Command.ExecuteNonQuery()
                        If Err.Number <> 0 Then
                            msgx = ""
                            WriteLog(Err, msgx & IIf(msgx <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(msgx <> "", ")", ""), "")
                            Command.CommandText = "update TC set isim='" & SqlText(Isim) & "', sicil='" & SqlText(Sicil) & "', eparola='" & IIf(chkHatırla.CheckState = CheckState.Checked, ReplaceStr(Encrypt(txtPass.Text, "YOUR_ENCRYPTION_KEY"), "'", "<#>", 1, -1, CompareMethod.Text), "") & "', hatırla=" & IIf(chkHatırla.CheckState = CheckState.Checked, "True", "False") & ", son=True where tcme='" & SqlText(txtTC.Text) & "'"
                            Err.Clear()
                            Command.ExecuteNonQuery()
                            If Err.Number <> 0 Then
                                msgx = ""
                                WriteLog(Err, msgx & IIf(msgx <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(msgx <> "", ")", ""), "")
                            End If
                        End If
                    End If

                    ' The TC combo is rebuilt from every stored row. NoLoad is saved, set True
                    ' during the rebuild and restored after, and the typed TC text is put back.
                    Command.CommandText = "select * from TC order by tcme"
                    rd = Command.ExecuteReader
                    If rd.HasRows = True Then
                        Dim tnoload = NoLoad
                        NoLoad = True
                        Dim tttext = txtTC.Text
                        txtTC.Items.Clear()
                        While rd.Read
                            Application.DoEvents()
                            ' bCancel closes the reader and leaves the routine. CancelConnect
                            ' closes it and goes through bitis.
                            If bCancel = True Then
                                rd.Close()
                                Command.Dispose()
                                StartTimers(enabll)
                                Exit Sub
                            End If
                            If CancelConnect = True Then rd.Close() : Command.Dispose() : GoTo bitis
                            txtTC.Items.Add(rd.Item("tcme"))
                        End While
                        txtTC.Text = tttext
                        txtTC.AccessibleDescription = txtTC.Text
                        NoLoad = tnoload
                    End If
                    rd.Close()
                    Command.Dispose()

                    ' The remote record is updated only when conweb was True. SQL Server styles
                    ' 104 and 108 give the server time as dd.mm.yyyy hh:mi:ss.
                    If conweb = True Then
                        buZaman = ""
                        sonuc = False
                        Dim RES4 As New RESULTAREO
                        RES4 = GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
                        If RES4.Status = True And RES4.RowNumber > 0 Then
                            ReDim m_rdRows(-1)
                            m_rdRows = Split(RES4.Result, vbCrLf)
                            If m_rdRows.GetUpperBound(0) > 0 Then
                                sonuc = True
                                For msk = 1 To m_rdRows.GetUpperBound(0)
                                    If m_rdRows(msk).Trim = "" Then
                                        Continue For
                                    End If
                                    If bCancel = True Or bCancelLoad = True Then
                                        GoTo bitis
                                    End If
                                    buZaman = rdElreto(msk, "buzaman")
                                Next
                            End If
                        End If

                        ' If the server time could not be read, the local clock is formatted the
                        ' same way with zero padding.
                        If buZaman = "" Then buZaman = Now.Day.ToString.PadLeft(2, "0") & "." & Now.Month.ToString.PadLeft(2, "0") & "." & Now.Year.ToString & " " & Now.Hour.ToString.PadLeft(2, "0") & ":" & Now.Minute.ToString.PadLeft(2, "0") & ":" & Now.Second.ToString.PadLeft(2, "0")

                        sonuc = False
                        RES4 = New RESULTAREO
                        ' Empty local values keep the stored column, as in isim=isim. connectedtc
                        ' gains this TC only if it is not already listed: the list is wrapped in
                        ' commas and searched for ",TC,". "A,B" with C gives "A,B,C", "A,B" with B
                        ' stays the same, and an empty list gives "C".
                        RES4 = GetResultFromElreto("set", "update kod set zaman='" & buZaman & "', isim=" & IIf(Not Isim = "", "'" & SqlText(Isim) & "'", "isim") & ", sicil=" & IIf(Not Sicil = "", "'" & SqlText(Sicil) & "'", "sicil") & ", telefon=" & IIf(Not Telefonum = "", "'" & SqlText(Telefonum) & "'", "telefon") & ", adres=" & IIf(Not Adresim = "", "'" & UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, CompareMethod.Text), True) & "'", "adres") & ", computername='" & SqlText(MyComputerName) & "', username='" & SqlText(MyUserName) & "', ip='" & SqlText(MyIP) & "', connectedtc=connectedtc + case when ','+connectedtc+',' like '%," & SqlText(txtTC.Text) & ",%' then '' else case when connectedtc<>'' then ',' else '' end + '" & SqlText(txtTC.Text) & "' end, kaynak='" & SqlText(MyKaynak) & "' where kod='" & SqlText(Kodum) & "'", "csv", False)
                        If RES4.Status = True And RES4.RowNumber > 0 Then
                            sonuc = True
                        End If
                        ' A failed update is written to the log with whatever Err last held.
                        If sonuc = False Then
                            msgx = ""
                            WriteLog(Err, msgx & IIf(msgx <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(msgx <> "", ")", ""), "")
                        End If

                        ' When Kodum is set, other kod rows with lisans=0 whose connectedtc equals
                        ' exactly this TC are deleted.
                        If Not Kodum.Trim = "" Then
                            sonuc = False
                            RES4 = New RESULTAREO
                            RES4 = GetResultFromElreto("set", "delete from kod where kod<>'" & SqlText(Kodum) & "' and connectedtc='" & SqlText(txtTC.Text) & "' and lisans=0", "csv", False)
                            If RES4.Status = True And RES4.RowNumber > 0 Then
                                sonuc = True
                            End If
                            If sonuc = False Then
                                msgx = ""
                                WriteLog(Err, msgx & IIf(msgx <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(msgx <> "", ")", ""), "")
                            End If
                        End If
                    End If

                    ' Three update jobs are queued for this TC and the year control is set to the
                    ' current year through its change handler. The "Çıkış" caption marks the
                    ' connected state, so the next click logs out.
                    ProcessAdd("Durum ve Komisyon Bilgisi Güncelleniyor-" & txtTC.Text)
                    ProcessAdd("Özet Bilgileri Güncelleniyor-" & txtTC.Text)
                    UpDown1.Value = Now.Year()
                    UpDown1_ValueChanged(Nothing, Nothing)
                    ProcessAdd("Dosya Listesi Güncelleniyor-" & txtTC.Text)

                    btnConnect.Text = "Çıkış"
                End If
            End If
        End If

' bitis is the common exit, and it clears the status bar first.
bitis:
        StatusLabel2.Image = Nothing
        StatusLabel2.AccessibleDescription = ""
        TimerCounter.Enabled = False
        StatusLabel2.Text = ""

        ' Credential-error text in IHtml takes priority over every other outcome. The browser tab
        ' is shown and the password field is focused and selected for retyping.
        If InStr(1, IHtml, "Kimlik no veya şifre hatalıdır", CompareMethod.Text) > 0 Or InStr(1, IHtml, "Güvenlik Kodu", CompareMethod.Text) > 0 Then
            btnConnect.Text = "Bağlan"
            CancelConnect = False
            bCancelLoad = False
            OnConnect = False
            TabMain.SelectTab("PanelChrome")
            TabMain.Refresh()
            PanelChrome.Refresh()
            MsgBox("e-Devlet şifreniz hatalı gibi görünüyor. Lütfen dikkat edin ve güncel e-Devlet şifrenizi giriniz.", MsgBoxStyle.Critical, "Elreto Uzlaştırmacı Uygulaması")
            StartTimers(enabll)
            txtPass.Focus()
            txtPass.SelectAll()
            Exit Sub
        ElseIf bCancel = True Then
            StartTimers(enabll)
            Exit Sub
        End If

        ' When bCancelLoad is False and the caption is not "Çıkış", a failed attempt gets a
        ' message chosen by the cancel flags and by a fresh internet check. The session-kill
        ' address is loaded only when the host answers.
        If bCancelLoad = False And Not btnConnect.Text = "Çıkış" Then
            If isConnected = False Then
                btnConnect.Text = "Bağlan"
                IsI = IsInternet("uzlastirmaci.uyap.gov.tr")
                If CancelConnect = True Or CancelConnectManual = True Then
                    MsgBox("Portal bağlantı süreci iptal edildi.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    If IsI = True Then
                        IHtml = Chrome_Navigate("https://uzlastirmaci.uyap.gov.tr/main/uzlastirmaci/kill_session.uyap", False)
                    End If
                Else
                    If IsI = True Then
                        MsgBox("Portal bağlantısı sağlanamadı. İnternet bağlantınız mevcut ancak, bağlantı hızınız yada portal sunucularının cevap vermemesi buna neden olabilir.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                        IHtml = Chrome_Navigate("https://uzlastirmaci.uyap.gov.tr/main/uzlastirmaci/kill_session.uyap", False)
                    Else
                        MsgBox("Portal bağlantısı sağlanamadı. İnternet bağlantınız yok.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    End If
                End If
            End If
        End If

        ' These flags are reset so that a later Chrome_* wait is not ended at once by a leftover
        ' cancel.
        CancelConnect = False
        bCancelLoad = False
        OnConnect = False

        ' After a successful connection, TimerProcess is enabled and messages are pumped until
        ' ProcessList.Items.Count reaches 0. Only then does CheckGelen run.
        If isConnected = True Then
            TimerProcess.Enabled = True
            Do
                Application.DoEvents()
            Loop While ProcessList.Items.Count > 0
            CheckGelen()
        End If

        ' The timers stopped at the start are restarted on this final path.
        StartTimers(enabll)
    End Sub


End Class
