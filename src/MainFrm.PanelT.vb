' Builds and lays out the top panel of the main form. GelenlerPanel turns the line-separated
' entries stored in BtnGelen.AccessibleDescription into rows inside PanelGelen, one per entry,
' each a label plus Ret and Kabul buttons, and it replaces any rows left from an earlier call. The
' resize handler right-aligns PanelT's labels, buttons and profile photo, each placed from the one
' positioned before it, so its statements must keep their order. The refresh button queues two
' updates and reloads the current year, and focus entering PanelT or a click on it hides the popup
' panels.
Imports System.Data.SQLite

Partial Public Class MainFrm
   Inherits System.Windows.Forms.Form

   Private Sub GelenlerPanel()
      ' Any failing statement is skipped and execution continues with the next one, so a bad entry
      ' or control never stops the rest of the rebuild.
      On Error Resume Next

      Dim Gelen() As String = Split(BtnGelen.AccessibleDescription.Trim(), vbCrLf)
      ' Split of an empty string gives one empty element, so this check leaves an empty
      ' description with the old rows in place.
      If Gelen.Count <= 0 OrElse Gelen(0) = "" Then Return

      ' Handlers are removed before disposal so that no delegates from earlier rows stay attached
      ' when the panel is rebuilt.
      For i As Integer = gLbl.GetLowerBound(0) To gLbl.GetUpperBound(0)
         RemoveHandler gLbl(i).MouseEnter, AddressOf Lbl_MouseEnter
         RemoveHandler gLbl(i).MouseLeave, AddressOf Lbl_MouseLeave
         Me.PanelGelen.Controls.Remove(gLbl(i))
         gLbl(i).Dispose()
         gLbl(i) = Nothing

         RemoveHandler gRed(i).Click, AddressOf Red_Click
         RemoveHandler gRed(i).MouseEnter, AddressOf Red_MouseEnter
         RemoveHandler gRed(i).MouseLeave, AddressOf Red_MouseLeave
         Me.PanelGelen.Controls.Remove(gRed(i))
         gRed(i).Dispose()
         gRed(i) = Nothing

         RemoveHandler gKab(i).Click, AddressOf Kabul_Click
         RemoveHandler gKab(i).MouseEnter, AddressOf Kabul_MouseEnter
         RemoveHandler gKab(i).MouseLeave, AddressOf Kabul_MouseLeave
         Me.PanelGelen.Controls.Remove(gKab(i))
         gKab(i).Dispose()
         gKab(i) = Nothing
      Next
      ' ReDim without Preserve leaves every slot Nothing, so the checks below always create fresh
      ' controls. For example, three entry lines give an upper bound of 2 and three slots.
      ReDim gLbl(Gelen.GetUpperBound(0))
      ReDim gRed(Gelen.GetUpperBound(0))
      ReDim gKab(Gelen.GetUpperBound(0))

      ' Scrolling back to the top first makes the Top values set below count from the panel's
      ' origin.
      PanelGelen.VerticalScroll.Value = 0

      Dim rowTop As Object
      rowTop = 3
      For i As Integer = gLbl.GetLowerBound(0) To gLbl.GetUpperBound(0)

         ' Each entry needs six "="-separated fields. If one is missing, the failed assignment is
         ' skipped and that variable stays empty, since each local is reset to Nothing on every
         ' pass.
         Dim sira As Object = Nothing, birimId As Object = Nothing, dosyaNo As Object = Nothing, dosyaId As Object = Nothing, birimAdi As Object = Nothing, tarih As Object = Nothing
         sira = Val(Split(Gelen(i), "=")(0).Trim)
         birimId = Split(Gelen(i), "=")(1).Trim
         dosyaNo = Split(Gelen(i), "=")(2).Trim
         dosyaId = Split(Gelen(i), "=")(3).Trim
         birimAdi = Split(Gelen(i), "=")(4).Trim
         tarih = Split(Gelen(i), "=")(5).Trim

         If gLbl(i) Is Nothing Then
            gLbl(i) = New Label With {.AccessibleDescription = "", .Tag = ""} : PanelGelen.Controls.Add(gLbl(i))
         End If
         AddHandler gLbl(i).MouseEnter, AddressOf Lbl_MouseEnter
         AddHandler gLbl(i).MouseLeave, AddressOf Lbl_MouseLeave

         If gRed(i) Is Nothing Then
            gRed(i) = New Button With {.AccessibleDescription = "", .Tag = ""} : PanelGelen.Controls.Add(gRed(i))
         End If
         AddHandler gRed(i).Click, AddressOf Red_Click
         AddHandler gRed(i).MouseEnter, AddressOf Red_MouseEnter
         AddHandler gRed(i).MouseLeave, AddressOf Red_MouseLeave

         If gKab(i) Is Nothing Then
            gKab(i) = New Button With {.AccessibleDescription = "", .Tag = ""} : PanelGelen.Controls.Add(gKab(i))
         End If
         AddHandler gKab(i).Click, AddressOf Kabul_Click
         AddHandler gKab(i).MouseEnter, AddressOf Kabul_MouseEnter
         AddHandler gKab(i).MouseLeave, AddressOf Kabul_MouseLeave

         gLbl(i).AutoSize = True
         gLbl(i).FlatStyle = FlatStyle.Flat
         gLbl(i).BackColor = PanelGelen.BackColor
         gLbl(i).ForeColor = Color.DarkRed
         ' The index is padded to two characters with ChrW(8199). The continuation lines start
         ' with two of the same character plus three spaces, so the file number and date line up
         ' under the unit name.
         gLbl(i).Text = (i + 1).ToString.PadLeft(2, ChrW(8199)) & " : " & birimAdi & vbCrLf & StrDup(2, ChrW(8199)) & "   " & dosyaNo & vbCrLf & StrDup(2, ChrW(8199)) & "   " & tarih

         ' The row's ids are joined with "^" in the order dosyaId, birimId, dosyaNo.
         gLbl(i).AccessibleDescription = dosyaId & "^" & birimId & "^" & dosyaNo

         gLbl(i).Left = 3 : gLbl(i).Top = rowTop

         gRed(i).BackColor = Color.OrangeRed : gRed(i).Text = "Ret"
         ' The buttons sit 3 px apart to the right of the label, and each takes the label's height
         ' so the row reads as one band.
         gRed(i).Left = gLbl(i).Right + 3 : gRed(i).Top = rowTop : gRed(i).Width = 45 : gRed(i).Height = gLbl(i).Height

         gKab(i).BackColor = Color.YellowGreen : gKab(i).Text = "Kabul"
         gKab(i).Left = gRed(i).Right + 3 : gKab(i).Top = rowTop : gKab(i).Width = 45 : gKab(i).Height = gLbl(i).Height

         gLbl(i).Visible = True : gRed(i).Visible = True : gKab(i).Visible = True

         ' This runs on every pass, so the last row decides the final size. Once a row ends below
         ' 225 px, the height is capped at 230 and 20 px of width is added for the scrollbar.
         ' Otherwise the panel fits the rows plus a 5 px margin.
         If gKab(i).Bottom > 225 Then
            PanelGelen.Width = gKab(i).Right + 5 + 20
            PanelGelen.Height = 230
         Else
            PanelGelen.Width = gKab(i).Right + 5
            PanelGelen.Height = gKab(i).Bottom + 5
         End If

         rowTop = rowTop + gLbl(i).Height + 3
      Next

   End Sub

   Private Sub PanelT_ClientSizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PanelT.ClientSizeChanged
      On Error Resume Next

      ' Each label is centred vertically on btnGüncelle using the measured height of "A". LblKod
      ' is sized to its text and then placed left of LblLisans.
      LblLisans.Left = PanelT.Right - LblLisans.Width - 3 : LblLisans.Top = btnGüncelle.Top + (btnGüncelle.Height / 2 - TextRenderer.MeasureText("A", LblLisans.Font).Height / 2)
      LblKod.Width = TextRenderer.MeasureText(LblKod.Text, LblKod.Font).Width : LblKod.Height = TextRenderer.MeasureText("A", LblKod.Font).Height
      LblKod.Left = LblLisans.Left - LblKod.Width : LblKod.Top = btnGüncelle.Top + (btnGüncelle.Height / 2 - TextRenderer.MeasureText("A", LblKod.Font).Height / 2)

      LblKodLbl.Left = LblKod.Left - LblKodLbl.Width : LblKodLbl.Top = btnGüncelle.Top + (btnGüncelle.Height / 2 - TextRenderer.MeasureText("A", LblKodLbl.Font).Height / 2)

      lblIsim.Left = PanelT.Right - lblIsim.Width - 3 : lblIsim.Top = PanelT.Height / 2 - lblIsim.Height / 2

      BtnGelen.Left = PanelT.Right - BtnGelen.Width - 3 : BtnGelen.Top = BtnOzet.Top

      ' The photo spans from lblIsim's top to txtPuan's bottom, with width:height kept at 78:86.
      ProfilePhoto.Top = lblIsim.Top : ProfilePhoto.Height = txtPuan.Top + txtPuan.Height - ProfilePhoto.Top : ProfilePhoto.Width = ProfilePhoto.Height * 78 / 86
      ' The photo goes 6 px left of whichever of lblIsim and BtnGelen starts further left. With
      ' lblIsim.Left = 500 and BtnGelen.Left = 450, it goes at 450 − width − 6.
      ProfilePhoto.Left = IIf(lblIsim.Left - 6 > BtnGelen.Left - 6, BtnGelen.Left - ProfilePhoto.Width - 6, lblIsim.Left - ProfilePhoto.Width - 6)

      BtnBilgilerim.Left = ProfilePhoto.Left - BtnBilgilerim.Width - 10 : BtnBilgilerim.Top = BtnGelen.Top

      BtnPTT.Left = BtnBilgilerim.Left - BtnPTT.Width - 10 : BtnPTT.Top = BtnBilgilerim.Top

   End Sub

   Private Sub BtnGenelRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BtnGenelRefresh.Click
      On Error Resume Next

      ProcessAdd("Durum ve Komisyon Bilgisi Güncelleniyor" & "-" & txtTC.Text)
      ProcessAdd("Özet Bilgileri Güncelleniyor" & "-" & txtTC.Text)

      UpDown1.Value = Now.Year
      ' The handler is also called directly, so the reload runs even when the year was already
      ' set.
      UpDown1_ValueChanged(Nothing, Nothing)

   End Sub

   Private Sub PanelT_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles PanelT.Enter
      ' Enter covers keyboard focus; MouseDown below covers clicks. Mono raises it also when the
      ' focus moves within PanelT: into Panel3 or onto its button, Panel3 stays open then.
      If ActiveControl Is BtnBilgilerim Or Panel3.Contains(ActiveControl) Then Exit Sub
      Panel3.Visible = False : OzetList.Visible = False : PanelGelen.Visible = False
   End Sub

   Private Sub PanelT_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PanelT.MouseDown
      ' Any click on PanelT's own surface closes all three popups, whatever has focus.
      Panel3.Visible = False : OzetList.Visible = False : PanelGelen.Visible = False
   End Sub

End Class
