' Handles the accept and reject buttons beside each incoming file in PanelGelen, the hover
' highlighting that ties each button to its label, focus-driven closing of popup panels, and the
' refresh of control states and status bar text. gLbl, gRed and gKab are treated as parallel
' arrays: a button's index in gRed or gKab selects the label at the same index in gLbl. That
' label's AccessibleDescription carries the file data that is sent to the portal through
' Chrome_Response. Timers are stopped with StopTimers, and the value it returns is passed back to
' StartTimers on every exit path.
Imports System.Runtime.InteropServices
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Clears any hover highlight by giving every label the panel's background colour again.
    ''' </summary>
    Private Sub Lbl_MouseLeave(sender As Object, e As EventArgs)
        On Error Resume Next
        For n As Integer = gLbl.GetLowerBound(0) To gLbl.GetUpperBound(0)
            gLbl(n).BackColor = PanelGelen.BackColor
        Next n
    End Sub
    ''' <summary>
    ''' Rejects one incoming file. The label's AccessibleDescription holds three ^-separated fields,
    ''' file id, unit id and file number, with their double quotes removed; for example
    ''' "A1"^"B2"^"C3" gives izm A1, izmBirim B2 and izmNo C3.
    ''' </summary>
    Private Sub Red_Click(sender As Object, e As EventArgs)
        On Error Resume Next
        Dim tmp2, trig As Object, izm, izmBirim, izmNo As Object
        ' The timers stay stopped during the request, so they cannot run while it is in progress;
        ' trig restores them afterwards.
        trig = StopTimers()
        Dim gelenIndex As Integer = Array.IndexOf(gRed, sender)
        If gelenIndex >= 0 Then
            ' Without a usable Chrome session nothing is sent, and the timers are restarted before
            ' returning.
            If Not CheckChrome(False, False) Then
                StartTimers(trig)
                Exit Sub
            End If
            izm = Replace(Split(gLbl(gelenIndex).AccessibleDescription.ToString.Trim, "^")(0).Trim, """", "")
            izmBirim = Replace(Split(gLbl(gelenIndex).AccessibleDescription.ToString.Trim, "^")(1).Trim, """", "")
            izmNo = Replace(Split(gLbl(gelenIndex).AccessibleDescription.ToString.Trim, "^")(2).Trim, """", "")
            ' The status "H" marks a reject, where Kabul_Click sends "E". birimId and the status
            ' are wrapped in literal double quotes in the query, but dosyaId is not.
            Dim sReq = "https://uzlastirmaci.uyap.gov.tr/uzl_dosya_kabul_red_islemi.ajx?dosyaId=" & ToUrl(izm) & "&birimId=""" & ToUrl(izmBirim) & """&dosyaKabulRedDurumu=""H""&isDosyaKabulIslemi=true"
            tmp2 = ""
            tmp2 = Chrome_Response(sReq)
            ' A "CANCEL" reply returns at once and leaves the panel open; no message box is shown.
            If tmp2.ToString = "CANCEL" Then StartTimers(trig) : Exit Sub
            ' The panel is hidden before the result is checked, so it closes after both success
            ' and failure.
            PanelGelen.Visible = False
            ' Success is decided by a case-insensitive substring search for "basarilimi":true in
            ' the raw reply; the JSON is not parsed.
            If InStr(1, tmp2, """basarilimi"":true", CompareMethod.Text) > 0 Then
                ' CheckGelen and GelenlerPanel are called only after a successful reply, before
                ' the user sees the message.
                CheckGelen()
                GelenlerPanel()
                MsgBox(izmNo & " numaralı uzlaştırma dosyası başarıyla REDDEDİLDİ.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            Else
                MsgBox(izmNo & " numaralı uzlaştırma dosyası için RET işleminde hata oluştu.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            End If
        End If
        StartTimers(trig)
    End Sub
    ''' <summary>
    ''' Highlights the label at the hovered reject button's index and resets every other label. A
    ''' sender that is not in gRed gives -1, which matches no index, so all labels are reset.
    ''' </summary>
    Private Sub Red_MouseEnter(sender As Object, e As EventArgs)
        On Error Resume Next
        For n As Integer = gLbl.GetLowerBound(0) To gLbl.GetUpperBound(0)
            If n = Array.IndexOf(gRed, sender) Then
                gLbl(n).BackColor = Color.LightBlue
            Else
                gLbl(n).BackColor = PanelGelen.BackColor
            End If
        Next
    End Sub
    Private Sub Red_MouseLeave(sender As Object, e As EventArgs)
        On Error Resume Next
        For n As Integer = gLbl.GetLowerBound(0) To gLbl.GetUpperBound(0)
            gLbl(n).BackColor = PanelGelen.BackColor
        Next
    End Sub
    ''' <summary>
    ''' Accepts one incoming file. It works like Red_Click, but looks the sender up in gKab and
    ''' sends status "E".
    ''' </summary>
    Private Sub Kabul_Click(sender As Object, e As EventArgs)
        On Error Resume Next
        Dim tmp2, trig As Object, izm, izmBirim, izmNo As Object
        trig = StopTimers()
        Dim gelenIndex As Integer = Array.IndexOf(gKab, sender)
        If gelenIndex >= 0 Then
            If Not CheckChrome(False, False) Then
                StartTimers(trig)
                Exit Sub
            End If
            izm = Replace(Split(gLbl(gelenIndex).AccessibleDescription.ToString.Trim, "^")(0).Trim, """", "")
            izmBirim = Replace(Split(gLbl(gelenIndex).AccessibleDescription.ToString.Trim, "^")(1).Trim, """", "")
            izmNo = Replace(Split(gLbl(gelenIndex).AccessibleDescription.ToString.Trim, "^")(2).Trim, """", "")
            Dim sReq = "https://uzlastirmaci.uyap.gov.tr/uzl_dosya_kabul_red_islemi.ajx?dosyaId=" & ToUrl(izm) & "&birimId=""" & ToUrl(izmBirim) & """&dosyaKabulRedDurumu=""E""&isDosyaKabulIslemi=true"
            tmp2 = ""
            tmp2 = Chrome_Response(sReq)
            If tmp2.ToString = "CANCEL" Then StartTimers(trig) : Exit Sub
            PanelGelen.Visible = False
            If InStr(1, tmp2, """basarilimi"":true", CompareMethod.Text) > 0 Then
                CheckGelen()
                GelenlerPanel()
                MsgBox(izmNo & " numaralı uzlaştırma dosyası başarıyla KABUL edildi ve listenize eklendi.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                ' Only an accepted file passes this task text, built from txtTC, to ProcessAdd.
                ProcessAdd("Dosya Listesi Güncelleniyor-" & txtTC.Text)
            Else
                MsgBox(izmNo & " numaralı uzlaştırma dosyası için KABUL işleminde hata oluştu.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            End If
        End If
        StartTimers(trig)
    End Sub
    Private Sub Kabul_MouseEnter(sender As Object, e As EventArgs)
        On Error Resume Next
        For n As Integer = gLbl.GetLowerBound(0) To gLbl.GetUpperBound(0)
            If n = Array.IndexOf(gKab, sender) Then
                gLbl(n).BackColor = Color.LightBlue
            Else
                gLbl(n).BackColor = PanelGelen.BackColor
            End If
        Next
    End Sub
    Private Sub Kabul_MouseLeave(sender As Object, e As EventArgs)
        On Error Resume Next
        For n As Integer = gLbl.GetLowerBound(0) To gLbl.GetUpperBound(0)
            gLbl(n).BackColor = PanelGelen.BackColor
        Next
    End Sub
    ''' <summary>
    ''' Walks the control tree depth-first and attaches Control_Enter to every descendant of
    ''' parentCtr, but not to parentCtr itself. Each call adds one more subscription, so calling it
    ''' twice on the same tree makes Control_Enter run twice per Enter.
    ''' </summary>
    Private Sub AddEnterHandlers(ByVal parentCtr)
        On Error Resume Next
        Dim ctr As Control
        For Each ctr In parentCtr.Controls
            AddHandler ctr.Enter, AddressOf Control_Enter
            AddEnterHandlers(ctr)
        Next
    End Sub
    ''' <summary>
    ''' Closes each popup when focus moves somewhere other than the popup or its own button, and
    ''' puts ProfilePhoto back into PanelT if it had been moved onto the form.
    ''' </summary>
    Private Sub Control_Enter(sender As Object, e As EventArgs)
        On Error Resume Next
        Dim s As Object = sender
        ' Mono raises Enter on PanelT, a plain Panel, also when the focus moves between controls
        ' inside it: the control that gets the focus is then the one to judge by.
        If s Is PanelT Then s = ActiveControl
        ' Panel3 stays open for its button, for itself and for its direct children; a control
        ' nested deeper inside it still closes it.
        If Not (s Is BtnBilgilerim) And Not (s Is Panel3) And Not (s.parent Is Panel3) Then
            Panel3.Visible = False
        End If

        If Not (s Is BtnOzet) And Not (s Is OzetList) Then
            OzetList.Visible = False
        End If

        If Not (s Is BtnGelen) And Not (s Is PanelGelen) Then
            PanelGelen.Visible = False
        End If

        ' The photo is moved back only while its parent is the form itself.
        If Not s Is ProfilePhoto Then
            If ProfilePhoto.Parent Is Me Then
                PanelT.Controls.Add(ProfilePhoto)
                ProfilePhoto.SendToBack()
                ProfilePhoto.Top = lblIsim.Top
                ' The height runs from the top of lblIsim to the bottom of txtPuan. With
                ' lblIsim.Top 10, txtPuan.Top 60 and txtPuan.Height 26, it is 76, and the width
                ' 76*78/86 is about 68.9, stored as 69.
                ProfilePhoto.Height = txtPuan.Top + txtPuan.Height - ProfilePhoto.Top
                ProfilePhoto.Width = ProfilePhoto.Height * 78 / 86 'bu işlem en ve boyu ayarlarken yapılır asla değiştirilmez. fotoğraf bozulur.
                ' The photo is placed 6 pixels left of whichever of lblIsim and BtnGelen lies
                ' further left.
                ProfilePhoto.Left = IIf(lblIsim.Left - 6 > BtnGelen.Left - 6, BtnGelen.Left - ProfilePhoto.Width - 6, lblIsim.Left - ProfilePhoto.Width - 6)

            End If
        End If

    End Sub
    ''' <summary>
    ''' Recomputes which buttons are enabled and the status bar texts from the internet check, the
    ''' portal connection, the browser's current URL, the selected file, the queues and the login
    ''' fields.
    ''' </summary>
    Private Sub CheckEnableds()
        On Error Resume Next
        Dim izm As Object, trig As Object, irSonuc As Object
        trig = StopTimers()
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")
        If IsI And isConnected And driver IsNot Nothing Then
            ' The portal switch is enabled when the browser shows a blank URL or another host, and
            ' disabled when it is already on the mediator portal host or when there is no
            ' connection or no driver.
            If driver.Url.Trim <> "" Then
                Dim strTemp As String = New Uri(driver.Url).Host.Trim
                If InStr(1, strTemp, "uzlastirmaci.uyap", vbTextCompare) <= 0 Then
                    BtnPortalSwitch.Enabled = True
                Else
                    BtnPortalSwitch.Enabled = False
                End If
            Else
                BtnPortalSwitch.Enabled = True
            End If
        Else
            BtnPortalSwitch.Enabled = False
        End If
        izm = ""
        ' SelectedRow is treated as 1-based. If the row lookup fails, the error is skipped and izm
        ' stays "", so all update buttons become disabled.
        izm = UCase(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("dosyaDurumu").Value.ToString)
        If izm.ToString.Trim = "AÇIK" Then
            btnTümGüncelle.Enabled = Not OnConnect And IsI And isConnected
        Else
            btnTümGüncelle.Enabled = False
        End If
        btnTalepGüncelle.Enabled = btnTümGüncelle.Enabled
        btnEvrakGüncelle.Enabled = btnTümGüncelle.Enabled
        ' Cancel-all is available while either ProcessList or DList has items.
        btnTümİptal.Enabled = IIf(ProcessList.Items.Count > 0 Or DList.Items.Count > 0, True, False)
        irSonuc = CheckTC(txtTC.Text)
        If Not CheckChrome(False, False) Then
            btnGüncelle.Enabled = False
            BtnPortal.Enabled = False
            TxtURL.Enabled = False
        Else
            btnGüncelle.Enabled = Not OnConnect And IsI And isConnected
            BtnPortal.Enabled = True
            TxtURL.Enabled = True
        End If
        BtnGenelRefresh.Enabled = btnGüncelle.Enabled
        ' CheckTC returning "" counts as a valid ID here. Remember also needs a password, while
        ' manual mode does not.
        chkHatırla.Enabled = (irSonuc = "" And txtTC.Text.Trim <> "" And Len(txtTC.Text.Trim) = 11 And txtPass.Text.Trim <> "")
        chkManual.Enabled = (irSonuc = "" And txtTC.Text.Trim <> "" And Len(txtTC.Text.Trim) = 11)
        If Me.DosyaList.ListObject.Rows.Count <= 0 Then
            StatusLabel1.Text = "Dosya yok..."
        Else
            StatusLabel1.Text = DataSetDosya.Tables(0).Rows.Count.ToString & " Dosya. (Açık: " & AçıkDosya.ToString & ", [Olumlu: " & dSonuç1.ToString.Trim & ", Olumsuz: " & dSonuç2.ToString.Trim & ", Kısmi: " & dSonuç3.ToString.Trim & ", Teklif Olumsuz: " & dSonuç4.ToString.Trim & ", Belirsiz: " & dSonuç0.ToString.Trim & "])"
        End If
        If IsI Then
            StatusLabel3.ForeColor = Color.DarkGreen
            ' The label width is the measured text width plus 2, at least 110; a text 90 wide
            ' gives 110, and one 130 wide gives 132.
            StatusLabel3.Width = IIf((TextRenderer.MeasureText("İnternete bağlısınız", StatusLabel4.Font).Width + 2) < 110, 110, TextRenderer.MeasureText("İnternete bağlısınız", StatusLabel4.Font).Width + 2)
            StatusLabel3.Text = "İnternete bağlısınız"
        Else
            StatusLabel3.ForeColor = Color.DarkRed
            StatusLabel3.Width = IIf((TextRenderer.MeasureText("İnternete bağlı değilsiniz", StatusLabel4.Font).Width + 2) < 110, 110, TextRenderer.MeasureText("İnternete bağlı değilsiniz", StatusLabel4.Font).Width + 2)
            StatusLabel3.Text = "İnternete bağlı değilsiniz"
        End If
        If isConnected Then
            ' While the button reads "İptal" its text is kept; otherwise it shows exit when
            ' connected and connect when not.
            btnConnect.Text = IIf(btnConnect.Text <> "İptal", "Çıkış", btnConnect.Text)
            StatusLabel4.ForeColor = Color.DarkGreen
            StatusLabel4.Width = IIf((TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2) < 65, 65, TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2)
            StatusLabel4.Text = "Portal Aktif"
        Else
            btnConnect.Text = IIf(btnConnect.Text <> "İptal", "Bağlan", btnConnect.Text)
            StatusLabel4.ForeColor = Color.DarkRed
            StatusLabel4.Width = IIf((TextRenderer.MeasureText("Portal Pasif", StatusLabel4.Font).Width + 2) < 65, 65, TextRenderer.MeasureText("Portal Pasif", StatusLabel4.Font).Width + 2)
            StatusLabel4.Text = "Portal Pasif"
            ' The session id is cleared whenever the portal is not connected.
            JSESSIONID = ""
        End If
        ' Connect needs internet, a valid 11-character ID, and either a password or manual mode
        ' checked.
        btnConnect.Enabled = IsI And txtTC.Text.Trim <> "" And irSonuc = "" And Len(txtTC.Text.Trim) = 11 And (txtPass.Text.Trim <> "" Or chkManual.CheckState = CheckState.Checked)
        StartTimers(trig)
    End Sub
End Class
