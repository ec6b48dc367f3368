Imports System.IO
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends a licence-key request by checking the identity number and asking the user to confirm.
    ''' It then reads the current time from the server and inserts a row into getlisanskey holding
    ''' Kodum, that time, Isim, Sicil and the identity number. Under On Error Resume Next a failing
    ''' step is skipped rather than stopping the handler, so the final message depends only on
    ''' whether the insert reported rows.
    ''' </summary>
    Private Sub BtnRequestAnahtar_Click(sender As System.Object, e As System.EventArgs) Handles BtnRequestAnahtar.Click
        On Error Resume Next
        Dim aa
        Dim TCKontrol
        TCKontrol = CheckTC(txtTC.Text)
        ' The request stops silently when Kodum is empty, Lisans is already True or the identity
        ' box is blank. It also stops when CheckTC returns any non-empty text, which is treated as
        ' a validation message.
        If Kodum = "" Or Lisans = True Or txtTC.Text.Trim() = "" Or TCKontrol <> "" Then Exit Sub
        ' Only a Yes answer continues. Any other answer, including closing the box, ends the
        ' handler before anything is sent.
        If MsgBox(txtTC.Text.Trim & " T.C. Kimlik Numarasının, bu lisansın sahibi olacak uzlaştırmacıya ait olduğundan emin misiniz?",
         MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then Exit Sub

        Dim R As RESULTAREO = New RESULTAREO
        buZaman = ""
        aa = False
        R = New RESULTAREO
        ' The server formats its own clock with CONVERT style 104 (dd.mm.yyyy) and style 108
        ' (hh:mi:ss), so the stored time does not depend on the local clock when this read
        ' succeeds.
        R = GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
        If R.Status = True And R.RowNumber > 0 Then
            ReDim m_rdRows(-1)
            m_rdRows = Split(R.Result, vbCrLf)
            If m_rdRows.GetUpperBound(0) > 0 Then
                aa = True
                For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                    If m_rdRows(i).Trim() = "" Then Continue For
                    ' A cancel flag aborts the whole request, not just the loop, so no insert is
                    ' made and no message is shown.
                    If bCancel = True Or bCancelLoad = True Then
                        Exit Sub
                    End If
                    ' Blank lines are skipped, and buZaman keeps the value from the last non-blank
                    ' row.
                    buZaman = rdElreto(i, "buzaman")
                Next
            End If
        End If

        ' If the server time could not be read, the local clock is formatted to the same
        ' dd.MM.yyyy HH:mm:ss shape. For example, day 5, month 3 and hour 9 become "05", "03" and
        ' "09".
        If buZaman = "" Then
            buZaman = Now.Day.ToString.PadLeft(2, "0") & "." & Now.Month.ToString.PadLeft(2, "0") & "." & Now.Year.ToString & " " &
             Now.Hour.ToString.PadLeft(2, "0") & ":" & Now.Minute.ToString.PadLeft(2, "0") & ":" & Now.Second.ToString.PadLeft(2, "0")
        End If

        ' aa is reset here so that a successful time read cannot count as a successful insert.
        aa = False
        R = New RESULTAREO
        ' Single quotes are doubled in Kodum, Isim, Sicil and the identity text before they go
        ' into the SQL literals. buZaman is inserted as it is, because it comes from the server or
        ' from the local clock.
        R = GetResultFromElreto("set", "insert into getlisanskey (kod,zaman,isim,sicil,tc) values ('" & Replace(Kodum, "'", "''") & "','" & buZaman & "','" & Replace(Isim, "'", "''") & "','" & Replace(Sicil, "'", "''") & "','" & Replace(txtTC.Text, "'", "''") & "')", "csv", False)
        If R.Status = True And R.RowNumber > 0 Then
            aa = True
        End If
        If aa = False Then
            Dim subName As Object = ""
            ' subName is empty, so both IIf calls yield "" and the log name is just this method's
            ' name, without parentheses.
            WriteLog(Err, subName & IIf(subName <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(subName <> "", ")", ""), "")
            ' Err.Description holds the last error swallowed by On Error Resume Next, which may
            ' come from any earlier step, or it may be empty.
            MsgBox("Lisans anahtarı isteği gönderilirken hata oluştu." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
        Else
            MsgBox("Lisans anahtarı isteğiniz gönderildi. Gerekli kontroller yapıldıktan sonra lisansınız etkinleştirilecek.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
        End If
    End Sub
    ''' <summary>
    ''' Approving a request is allowed only when txtTC holds one of three fixed identity numbers and
    ''' the web connection is open. The selected entry's text after the first "=" is trimmed and
    ''' passed through UsersFrm.Tag, so "x = abc" gives "abc".
    ''' </summary>
    Private Sub Mn_RequestOnay_Click(sender As Object, e As System.EventArgs) Handles Mn_RequestOnay.Click
        On Error Resume Next
        If txtTC.Text <> "10000000078" And txtTC.Text <> "10000000146" And txtTC.Text <> "10000000214" Then Exit Sub
        If ConnectionWebOpen = False Then Exit Sub
        UsersFrm.FirstOpen = False
        UsersFrm.Tag = RequestList.SelectedItem.ToString.Split("=")(1).Trim
        UsersFrm.Show()
        ' The request list is hidden as soon as the users form has been shown.
        RequestList.Visible = False
    End Sub
    ''' <summary>
    ''' Rejecting a request needs the same identity and connection checks as approving one. It
    ''' deletes every getlisanskey row whose kod equals the text after "=" in the selected entry,
    ''' and that text has its quotes doubled. The entry leaves the list only when the server reports
    ''' affected rows.
    ''' </summary>
    Private Sub Mn_RequestRed_Click(sender As Object, e As System.EventArgs) Handles Mn_RequestRed.Click
        On Error Resume Next
        If txtTC.Text <> "10000000078" And txtTC.Text <> "10000000146" And txtTC.Text <> "10000000214" Then Exit Sub
        If ConnectionWebOpen = False Then Exit Sub

        Dim aa
        Dim R As RESULTAREO
        aa = False
        R = New RESULTAREO
        R = GetResultFromElreto("set", "delete from getlisanskey where kod='" & Replace(RequestList.SelectedItem.ToString.Split("=")(1).Trim, "'", "''") & "'", "csv", False)
        If R.Status = True And R.RowNumber > 0 Then
            aa = True
            RequestList.Items.Remove(RequestList.SelectedItem)
        End If
        ' The list is hidden once it is empty, whether or not this delete succeeded.
        If RequestList.Items.Count <= 0 Then RequestList.Visible = False
    End Sub
    Private Sub DosyaList_RowDoubleClick(lRow As Long) Handles DosyaList.RowDoubleClick
        ' A double-clicked row runs the open-file menu handler, which receives Nothing for both
        ' sender and e.
        Mn_DosyaOpen_Click(Nothing, Nothing)
    End Sub
    Private Sub MainFrm_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        On Error Resume Next
        ' Every resize hides all the tip panels. Null slots in TipPanel are skipped.
        For Each p As Panel In TipPanel
            If p IsNot Nothing Then p.Visible = False
        Next
    End Sub
    Private Sub Mn_LisansMetni_Click(sender As Object, e As System.EventArgs) Handles Mn_LisansMetni.Click
        On Error Resume Next
        ' The licence text is read as RTF from the "Lisans" resource. Blank text leaves the form
        ' unchanged.
        Dim Metin As String = ResourceSet.GetObject("Lisans")
        If Metin.Trim = "" Then Exit Sub

        ' Any earlier box is removed and disposed first, so repeated clicks never stack licence
        ' boxes.
        If LisansMetni IsNot Nothing Then Me.Controls.Remove(LisansMetni) : LisansMetni.Dispose()
        LisansMetni = New RichTextBox With {.Visible = False, .BorderStyle = BorderStyle.FixedSingle}
        LisansMetni.BackColor = SystemColors.Info
        LisansMetni.ReadOnly = True
        Me.Controls.Add(LisansMetni)

        LisansMetni.Width = 650
        LisansMetni.Height = Me.ClientSize.Height - 40
        ' The box is centred on the form. With a client width of 1000, the left edge is 1000/2 -
        ' 650/2 = 175. Because the height is the client height minus 40, the top works out to 20,
        ' leaving 20 pixels above and below.
        LisansMetni.Left = Me.ClientSize.Width / 2 - LisansMetni.Width / 2
        LisansMetni.Top = Me.ClientSize.Height / 2 - LisansMetni.Height / 2
        LisansMetni.Rtf = Metin
        ' The box stays hidden until it is sized and filled, and is then shown on top of the other
        ' controls.
        LisansMetni.Visible = True
        LisansMetni.BringToFront()
    End Sub
    Private Sub Mn_KVKK_Click(sender As Object, e As System.EventArgs) Handles Mn_KVKK.Click
        On Error Resume Next
        ' An empty Tag separates this menu opening from the start-up opening, which uses
        ' "MyChanges".
        KVKKFrm.Tag = ""
        KVKKFrm.ShowDialog()
    End Sub
    Private Sub BtnLesson_ButtonClick(sender As Object, e As System.EventArgs) Handles BtnLesson.ButtonClick
        ShowLessonViews()
    End Sub
    Private Sub Mn_GetAnahtar_Click(sender As System.Object, e As System.EventArgs) Handles Mn_GetAnahtar.Click
        On Error Resume Next
        ' A cancelled InputBox returns an empty string. The key returned by GetAnahtar is shown
        ' only when it is not blank.
        Dim Anahtar As String = GetAnahtar(InputBox("Lütfen uygulama kodunu giriniz...", "Elreto Uzlaştırmacı Uygulaması"))
        If Anahtar.Trim <> "" Then MsgBox(Anahtar, MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
    End Sub
    Private Sub Mn_ReddiyatCopy_Click(sender As System.Object, e As EventArgs) Handles Mn_ReddiyatCopy.Click
        On Error Resume Next
        Dim dataObj As DataObject = ReddiyatList.GetClipboardContent()
        ' Passing True asks the clipboard to keep the copied cells after the program exits.
        Clipboard.SetDataObject(dataObj, True)
    End Sub
    Private Sub Mn_ReddiyatAll_Click(sender As System.Object, e As EventArgs) Handles Mn_ReddiyatAll.Click
        On Error Resume Next
        ReddiyatList.SelectAll()
    End Sub
    Private Sub MainFrm_Shown(sender As System.Object, e As EventArgs) Handles MyBase.Shown
        On Error Resume Next
        ' Mono raises Shown before the first Activated, which .NET raises first: the start-up runs here then.
        MainFrm_Activated(sender, e)
        ' The start-up call may have closed the form, and in that case nothing more runs.
        If IsDisposed Then Exit Sub
        ' The KVKK dialog opens with the "MyChanges" tag on every start unless a file named nonew
        ' exists in the application folder.
        If File.Exists(AppPath & "\nonew") = False Then
            KVKKFrm.Tag = "MyChanges" 'Kişisel Verileri Koruma Kanunu istediği için - Metin değişirse kullanıcıya tekrar sorulması lazım
            KVKKFrm.ShowDialog()
        End If
    End Sub
    Private Sub BtnTarihSaatCANCEL_Click(sender As System.Object, e As System.EventArgs) Handles BtnTarihSaatCANCEL.Click
        ' "CANCEL" is stored as the panel's result, in place of a date and time.
        SegbisTarihSaatReturn = "CANCEL"
        PanelTarihSaat.Visible = False
    End Sub
    Private Sub BtnTarihSaatOK_Click(sender As System.Object, e As System.EventArgs) Handles BtnTarihSaatOK.Click
        On Error Resume Next
        ' The date needs at least 10 characters and the time at least 5, the lengths of dd.mm.yyyy
        ' and hh:mm. Shorter input fails without any parsing.
        If Len(TxtSegbisTarih.Text) < 10 Or Len(TxtSegbisSaat.Text) < 5 Then
            MsgBox("Hatalı tarih saat bilgisi.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TxtSegbisTarih.Focus()
        Else
            ' Err is cleared so that the test below sees only this conversion. Convert.ToDateTime
            ' throws on text it cannot parse in the current culture, and Resume Next turns that
            ' into a non-zero Err.Number.
            With Err : .Clear() : End With
            Dim aq As DateTime = Convert.ToDateTime(TxtSegbisTarih.Text & " " & TxtSegbisSaat.Text)
            If Err.Number <> 0 Then
                MsgBox("Hatalı tarih saat bilgisi.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TxtSegbisTarih.Focus()
            Else
                ' The result is the text as typed, not the parsed DateTime.
                SegbisTarihSaatReturn = TxtSegbisTarih.Text & " " & TxtSegbisSaat.Text
                PanelTarihSaat.Visible = False
            End If
        End If
    End Sub
    Private Sub TxtSegbisTarih_GotFocus(sender As System.Object, e As System.EventArgs) Handles TxtSegbisTarih.GotFocus
        ' Selecting all on focus lets the next keystroke replace the whole date.
        TxtSegbisTarih.SelectionStart = 0
        TxtSegbisTarih.SelectAll()
    End Sub
    Private Sub TxtSegbisSaat_GotFocus(sender As System.Object, e As System.EventArgs) Handles TxtSegbisSaat.GotFocus
        TxtSegbisSaat.SelectionStart = 0
        TxtSegbisSaat.SelectAll()
    End Sub
    ''' <summary>
    ''' The required fields are checked in a fixed order. The first one that fails shows a message,
    ''' switches to the Genel tab, focuses that field and ends the handler. The result combo must
    ''' then be at index 2, a document method is chosen, and InitRapor receives code 11.
    ''' </summary>
    Private Sub Mn_TamEdimli_Click(sender As System.Object, e As System.EventArgs) Handles Mn_TamEdimli.Click
        On Error Resume Next
        If CheckLisansAlarm() = False Then Exit Sub
        If txtSoruşturmaBirim.Text.Trim = "" And txtMahkeme.Text.Trim = "" Then MsgBox("Dosyanın ait olduğu birimi kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSoruşturmaBirim.Focus() : txtSoruşturmaBirim.SelectAll() : Exit Sub
        If txtSoruşturmaNo.Text.Trim = "" And txtMahkemeNo.Text.Trim = "" Then MsgBox("Dosyanın soruşturma ya da esas numarasını kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSoruşturmaNo.Focus() : txtSoruşturmaNo.SelectAll() : Exit Sub
        ' Underscores and dots are removed before the blank test, so an unfilled mask such as
        ' "__.__.____" counts as empty.
        If ReplaceStr(ReplaceStr(txtRaporTarihi.Text, "_", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text).Trim = "" Then MsgBox("Rapor tarihini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtRaporTarihi.Focus() : txtRaporTarihi.SelectAll() : Exit Sub
        If ReplaceStr(ReplaceStr(txtGörevTarihi.Text, "_", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text).Trim = "" Then MsgBox("Görevlendirme tarihini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtGörevTarihi.Focus() : txtGörevTarihi.SelectAll() : Exit Sub
        If txtSuç.Text.Trim = "" Then MsgBox("Suç bilgisini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSuç.Focus() : txtSuç.SelectAll() : Exit Sub
        ' When the result index is wrong, the combo's list is dropped open so the user can choose
        ' straight away.
        If txtSonuç.SelectedIndex <> 2 Then MsgBox("Uzlaştırma sonuç bilgisini düzenlemeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSonuç.Focus() : txtSonuç.DroppedDown = True : Exit Sub
        ' Only Button2 is enabled, so the second branch sets BelgeTip to 1 and the dialog below is
        ' skipped. Enabling two or more buttons would leave BelgeTip at -1 and show the dialog.
        BelgeMethodFrm.Button1.Enabled = False
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = False
        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 0
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 1
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then
            BelgeTip = 2
        End If
        ' If the dialog leaves BelgeTip negative, no report is built.
        If BelgeTip < 0 Then BelgeMethodFrm.ShowDialog(Me) : If BelgeTip < 0 Then Exit Sub
        ' The selected file row, the method and code 11 are passed to InitRapor. The two handlers
        ' below pass 12 and 31.
        InitRapor(DosyaList.SelectedRow, BelgeTip, 11, "")
    End Sub
    ''' <summary>
    ''' This handler runs the same checks and method choice as the one above, but it requires result
    ''' index 1 and passes code 12.
    ''' </summary>
    Private Sub Mn_TamEdimsiz_Click(sender As System.Object, e As System.EventArgs) Handles Mn_TamEdimsiz.Click
        On Error Resume Next
        If CheckLisansAlarm() = False Then Exit Sub
        If txtSoruşturmaBirim.Text.Trim = "" And txtMahkeme.Text.Trim = "" Then MsgBox("Dosyanın ait olduğu birimi kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSoruşturmaBirim.Focus() : txtSoruşturmaBirim.SelectAll() : Exit Sub
        If txtSoruşturmaNo.Text.Trim = "" And txtMahkemeNo.Text.Trim = "" Then MsgBox("Dosyanın soruşturma ya da esas numarasını kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSoruşturmaNo.Focus() : txtSoruşturmaNo.SelectAll() : Exit Sub
        If ReplaceStr(ReplaceStr(txtRaporTarihi.Text, "_", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text).Trim = "" Then MsgBox("Rapor tarihini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtRaporTarihi.Focus() : txtRaporTarihi.SelectAll() : Exit Sub
        If ReplaceStr(ReplaceStr(txtGörevTarihi.Text, "_", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text).Trim = "" Then MsgBox("Görevlendirme tarihini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtGörevTarihi.Focus() : txtGörevTarihi.SelectAll() : Exit Sub
        If txtSuç.Text.Trim = "" Then MsgBox("Suç bilgisini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSuç.Focus() : txtSuç.SelectAll() : Exit Sub
        ' Index 1 is the only result accepted here.
        If txtSonuç.SelectedIndex <> 1 Then MsgBox("Uzlaştırma sonuç bilgisini düzenlemeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSonuç.Focus() : txtSonuç.DroppedDown = True : Exit Sub
        BelgeMethodFrm.Button1.Enabled = False
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = False
        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 0
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 1
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then
            BelgeTip = 2
        End If
        If BelgeTip < 0 Then BelgeMethodFrm.ShowDialog(Me) : If BelgeTip < 0 Then Exit Sub
        ' Code 12 marks this report for InitRapor.
        InitRapor(DosyaList.SelectedRow, BelgeTip, 12, "")
    End Sub
    ''' <summary>
    ''' This handler runs the same checks and method choice again, with result index 5 required and
    ''' code 31 passed to InitRapor.
    ''' </summary>
    Private Sub Mn_KısmiEdimli_Click(sender As System.Object, e As System.EventArgs) Handles Mn_KısmiEdimli.Click
        On Error Resume Next
        If CheckLisansAlarm() = False Then Exit Sub
        If txtSoruşturmaBirim.Text.Trim = "" And txtMahkeme.Text.Trim = "" Then MsgBox("Dosyanın ait olduğu birimi kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSoruşturmaBirim.Focus() : txtSoruşturmaBirim.SelectAll() : Exit Sub
        If txtSoruşturmaNo.Text.Trim = "" And txtMahkemeNo.Text.Trim = "" Then MsgBox("Dosyanın soruşturma ya da esas numarasını kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSoruşturmaNo.Focus() : txtSoruşturmaNo.SelectAll() : Exit Sub
        If ReplaceStr(ReplaceStr(txtRaporTarihi.Text, "_", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text).Trim = "" Then MsgBox("Rapor tarihini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtRaporTarihi.Focus() : txtRaporTarihi.SelectAll() : Exit Sub
        If ReplaceStr(ReplaceStr(txtGörevTarihi.Text, "_", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text).Trim = "" Then MsgBox("Görevlendirme tarihini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtGörevTarihi.Focus() : txtGörevTarihi.SelectAll() : Exit Sub
        If txtSuç.Text.Trim = "" Then MsgBox("Suç bilgisini kaydetmeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSuç.Focus() : txtSuç.SelectAll() : Exit Sub
        If txtSonuç.SelectedIndex <> 5 Then MsgBox("Uzlaştırma sonuç bilgisini düzenlemeniz gerekiyor.",
         MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : TabDetay.SelectTab("Genel") : txtSonuç.Focus() : txtSonuç.DroppedDown = True : Exit Sub
        ' As above, Button2 alone is enabled, so BelgeTip becomes 1 without the dialog.
        BelgeMethodFrm.Button1.Enabled = False
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = False
        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 0
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 1
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then
            BelgeTip = 2
        End If
        If BelgeTip < 0 Then BelgeMethodFrm.ShowDialog(Me) : If BelgeTip < 0 Then Exit Sub
        InitRapor(DosyaList.SelectedRow, BelgeTip, 31, "")
    End Sub
End Class
