Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "MainFrm - Key Events"

    Private Sub MainFrm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Under Resume Next a failing step, such as touching a control that has already been
        ' disposed, is skipped and the remaining Escape, F-key and suppression steps still run.
        On Error Resume Next
        If e.KeyCode = Keys.Escape Then
            ' Escape closes every open overlay in one press, starting with the date/time panel,
            ' which goes through its own cancel handler rather than just being hidden.
            If PanelTarihSaat.Visible = True Then BtnTarihSaatCANCEL_Click(Nothing, Nothing)

            For Each o In TipPanel
                If o IsNot Nothing Then o.Visible = False
            Next

            If RequestList.Visible = True Then RequestList.Visible = False
            ' When the profile photo has been reparented to the form itself, it is moved back into
            ' PanelT and resized so its top aligns with lblIsim and its bottom with the bottom of
            ' txtPuan.
            If ProfilePhoto.Parent Is Me Then
                PanelT.Controls.Add(ProfilePhoto) : ProfilePhoto.Top = lblIsim.Top
                ProfilePhoto.Height = txtPuan.Top + txtPuan.Height - ProfilePhoto.Top
                ' Width keeps a 78:86 ratio to height; for example, a height of 86 gives a width
                ' of 78.
                ProfilePhoto.Width = ProfilePhoto.Height * 78 / 86
                ' The photo is placed 6 pixels left of whichever of lblIsim and BtnGelen sits
                ' further left; with lblIsim.Left 120, BtnGelen.Left 100 and width 78, Left
                ' becomes 100 - 78 - 6 = 16.
                ProfilePhoto.Left = IIf(lblIsim.Left - 6 > BtnGelen.Left - 6, BtnGelen.Left - ProfilePhoto.Width - 6, lblIsim.Left - ProfilePhoto.Width - 6)
            End If
            If Panel3.Visible Then Panel3.Visible = False
            If PanelLisansYöntem.Visible Then PanelLisansYöntem.Visible = False
            If PanelInput.Visible Then PanelInput.Visible = False
            If Panel7.Visible Then Panel7.Visible = False
            If PanelAdresSeç.Visible Then PanelAdresSeç.Visible = False
            ' LisansMetni is removed, disposed and set to Nothing, so any later use must create it
            ' again; once it is Nothing, the Visible check raises an error that Resume Next skips.
            If LisansMetni.Visible Then LisansMetni.Visible = False : Me.Controls.Remove(LisansMetni) : LisansMetni.Dispose() : LisansMetni = Nothing
            e.SuppressKeyPress = True
        End If
        If e.KeyCode = Keys.F1 Then
            BtnLesson_ButtonClick(Nothing, Nothing)
            e.SuppressKeyPress = True
        End If
        If e.KeyCode = Keys.F5 Then
            ' F5 refreshes according to the selected tab's Name: the file list, the reddiyat data
            ' for the current txtTC, or the Chrome view when a driver exists.
            If TabMain.SelectedTab.Name = "Tab0" Then
                Mn_DosyaRefresh_Click(Nothing, Nothing)
            ElseIf TabMain.SelectedTab.Name = "Tab1" Then
                AddReddiyatData(txtTC.Text)
            ElseIf TabMain.SelectedTab.Name = "PanelChrome" Then
                If Not driver Is Nothing Then
                    Chrome_Refresh()
                End If
            End If
            e.SuppressKeyPress = True
        End If
        If e.KeyCode = Keys.F8 Then
            ' F8 opens AdminFrm modally only when txtTC holds one of three fixed values and
            ' ConnectionWebOpen is true; F11 below accepts one more value and opens UsersFrm
            ' modelessly.
            If (txtTC.Text = "11111111110" Or txtTC.Text = "22222222220" Or txtTC.Text = "33333333330") And txtTC.Text <> "" Then
                If ConnectionWebOpen Then AdminFrm.ShowDialog(Me)
            End If
            e.SuppressKeyPress = True
        End If
        If e.KeyCode = Keys.F11 Then
            If (txtTC.Text = "11111111110" Or txtTC.Text = "22222222220" Or txtTC.Text = "33333333330" Or txtTC.Text = "44444444440") And txtTC.Text <> "" Then
                If ConnectionWebOpen Then UsersFrm.Show()
            End If
            e.SuppressKeyPress = True
        End If
        If e.KeyCode = Keys.F12 Then
            GetRequestList(True)
            e.SuppressKeyPress = True
        End If
    End Sub

#End Region

#Region "InputFrm"

    Private Sub BtnInputCancel_Click(sender As Object, e As EventArgs) Handles btnInputCancel.Click
        On Error Resume Next
        ' With PanelInput.Tag equal to "1", cancelling still reloads the party list for the
        ' selected file row and puts back the previous party selection.
        If PanelInput.Tag = "1" Then
            Dim y = TarafList.SelectedRow
            ' DosyaList.SelectedRow is 1-based here: a SelectedRow of 3 reads Rows(2).
            AddTarafData(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
            TarafList.SelectedRow = y
        End If
        PanelInput.Visible = False
    End Sub

    ''' <summary>
    ''' Baba, ana, doğumyeri and doğumtarihi are saved as four separate updates, each with its own
    ''' error check, so one failure does not stop the others; the list is reloaded and the panel
    ''' hidden in every case.
    ''' </summary>
    Private Sub BtnInputSave_Click(sender As Object, e As EventArgs) Handles btnInputSave.Click
        Dim Hata
        On Error Resume Next
        ' Apostrophes are stripped from the text box itself before saving, so the user also sees
        ' the cleaned value.
        txtBaba.Text = ReplaceStr(txtBaba.Text, "'", "", , , CompareMethod.Text)

        ' Err is cleared before each update so the check after it reports only that update's
        ' failure.
        Err.Clear()
        ' The row is matched on tcme, dosyaId and guncelKisiKurumNo, all read from the grid row
        ' being edited; the value is uppercased and trimmed through UpperText.
        Using cmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Taraf set baba=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"}
            cmd.Parameters.AddWithValue("@deger", UpperText(txtBaba.Text.Trim))
            ' PanelInput.AccessibleDescription holds the edited row as a 1-based number in text;
            ' Val("5") - 1 selects Rows(4), while an empty value gives index -1, which errors and
            ' leads to the message below.
            cmd.Parameters.AddWithValue("@tcme", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("tcme").Value))
            cmd.Parameters.AddWithValue("@dosyaId", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("dosyaId").Value))
            cmd.Parameters.AddWithValue("@guncelKisiKurumNo", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value))
            cmd.ExecuteNonQuery()
        End Using
        If Err.Number <> 0 Then
            Hata = ""
            ' Hata is always empty at this point, so the log label reduces to the current method
            ' name with no parentheses.
            WriteLog(Err, Hata & IIf(Hata <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(Hata <> "", ")", ""), "")
            MsgBox("Baba Adı güncellenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
        Else
            ' The grid cell is written only after a successful update, so the grid never shows a
            ' value the database rejected.
            TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("baba").Value = UpperText(txtBaba.Text.Trim)
        End If

        txtAna.Text = ReplaceStr(txtAna.Text, "'", "", , , CompareMethod.Text)
        Err.Clear()
        Using cmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Taraf set ana=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"}
            cmd.Parameters.AddWithValue("@deger", UpperText(txtAna.Text.Trim))
            cmd.Parameters.AddWithValue("@tcme", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("tcme").Value))
            cmd.Parameters.AddWithValue("@dosyaId", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("dosyaId").Value))
            cmd.Parameters.AddWithValue("@guncelKisiKurumNo", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value))
            cmd.ExecuteNonQuery()
        End Using
        If Err.Number <> 0 Then
            Hata = ""
            WriteLog(Err, Hata & IIf(Hata <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(Hata <> "", ")", ""), "")
            MsgBox("Ana Adı güncellenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
        Else
            TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("ana").Value = UpperText(txtAna.Text.Trim)
        End If
        txtDYeri.Text = ReplaceStr(txtDYeri.Text, "'", "", , , CompareMethod.Text)
        Err.Clear()
        Using cmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Taraf set doğumyeri=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"}
            cmd.Parameters.AddWithValue("@deger", UpperText(txtDYeri.Text.Trim))
            cmd.Parameters.AddWithValue("@tcme", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("tcme").Value))
            cmd.Parameters.AddWithValue("@dosyaId", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("dosyaId").Value))
            cmd.Parameters.AddWithValue("@guncelKisiKurumNo", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value))
            cmd.ExecuteNonQuery()
        End Using
        If Err.Number <> 0 Then
            Hata = ""
            WriteLog(Err, Hata & IIf(Hata <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(Hata <> "", ")", ""), "")
            MsgBox("Doğum Yeri güncellenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
        Else
            TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("doğumyeri").Value = UpperText(txtDYeri.Text.Trim)
        End If
        txtDTarihi.Text = ReplaceStr(txtDTarihi.Text, "'", "", , , CompareMethod.Text)
        ' The entered date is normalised for the emptiness test: slashes become dots, then dots,
        ' colons and spaces are removed, so "01/02/1980" becomes "01021980".
        Dim Tarih = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(txtDTarihi.Text, "/", ".", , , CompareMethod.Text), ".", "", , , CompareMethod.Text), ":", "", , , CompareMethod.Text), " ", "", , , CompareMethod.Text).Trim
        ' An empty result or either of the two fixed digit strings stores an empty date; any other
        ' input stores the entered text, not the normalised digits.
        Tarih = IIf(Tarih = "" Or Tarih = "31123000" Or Tarih = "31123000235959", "", txtDTarihi.Text)
        Err.Clear()
        Using cmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Taraf set doğumtarihi=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"}
            cmd.Parameters.AddWithValue("@deger", Convert.ToString(Tarih))
            cmd.Parameters.AddWithValue("@tcme", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("tcme").Value))
            cmd.Parameters.AddWithValue("@dosyaId", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("dosyaId").Value))
            cmd.Parameters.AddWithValue("@guncelKisiKurumNo", Convert.ToString(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value))
            cmd.ExecuteNonQuery()
        End Using
        If Err.Number <> 0 Then
            Hata = ""
            WriteLog(Err, Hata & IIf(Hata <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(Hata <> "", ")", ""), "")
            MsgBox("Doğum Tarihi güncellenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
        Else
            ' The grid receives the same value as the database, empty for the placeholder dates.
            TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("doğumtarihi").Value = Tarih
        End If
        ' AddTarafData repopulates TarafList, which loses the selection, so the selected row is
        ' saved before the reload and restored after it.
        Dim x = TarafList.SelectedRow
        ' The reload runs even when some updates failed, so the grid is rebuilt from what the
        ' database actually holds.
        AddTarafData(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
        TarafList.SelectedRow = x
        PanelInput.Visible = False
    End Sub

    ''' <summary>
    ''' Each input box selects its whole content on focus, so typing replaces the old value instead
    ''' of appending to it; the handlers below follow the same pattern.
    ''' </summary>
    Private Sub TxtBaba_GotFocus(sender As Object, e As EventArgs) Handles txtBaba.GotFocus
        txtBaba.SelectionStart = 0
        txtBaba.SelectAll()
    End Sub

    Private Sub TxtAna_GotFocus(sender As Object, e As EventArgs) Handles txtAna.GotFocus
        txtAna.SelectionStart = 0
        txtAna.SelectAll()
    End Sub

    Private Sub TxtDYeri_GotFocus(sender As Object, e As EventArgs) Handles txtDYeri.GotFocus
        txtDYeri.SelectionStart = 0
        txtDYeri.SelectAll()
    End Sub

    Private Sub TxtDTarihi_GotFocus(sender As Object, e As EventArgs) Handles txtDTarihi.GotFocus
        txtDTarihi.SelectionStart = 0
        txtDTarihi.SelectAll()
    End Sub

    Private Sub TxtYeniTel_GotFocus(sender As Object, e As EventArgs) Handles txtYeniTel.GotFocus
        txtYeniTel.SelectionStart = 0
        txtYeniTel.SelectAll()
    End Sub

    Private Sub TxtYeniAdres_GotFocus(sender As Object, e As EventArgs) Handles txtYeniAdres.GotFocus
        txtYeniAdres.SelectionStart = 0
        txtYeniAdres.SelectAll()
    End Sub

#End Region

    ''' <summary>
    ''' Genel is pinned to the top-left corner and sized to TabMain's width, not TabDetay's,
    ''' whenever TabDetay's client area changes.
    ''' </summary>
    Private Sub TabDetay_ClientSizeChanged(sender As Object, e As EventArgs) Handles TabDetay.ClientSizeChanged
        Genel.Left = 0
        Genel.Top = 0
        Genel.Width = TabMain.Width
    End Sub

End Class
