Imports System.Net.Mail
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports System.Web
Imports System.Math
Imports System.Management
Imports System.Runtime.InteropServices.Marshal
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "Grid Değişkenleri"
#End Region

    Private Sub BtnBilgilerim_Click(sender As Object, e As EventArgs) Handles BtnBilgilerim.Click
        ' With Resume Next any failing statement below is skipped silently, so the panel may still
        ' toggle even if a value could not be copied.
        On Error Resume Next
        ' The panel opens only once a TC number has been entered, because the fields it shows are
        ' stored against that number.
        If txtTC.Text.Trim = "" Then Exit Sub
        TxtAdresim.Text = Adresim
        TxtTelefonum.Text = Telefonum
        ' The panel sits 6 pixels left of the button, its top aligned with txtKim, and each click
        ' flips it between shown and hidden.
        Panel3.Left = BtnBilgilerim.Left - Panel3.Width - 6
        Panel3.Top = txtKim.Top : Panel3.Visible = Not Panel3.Visible
        If Panel3.Visible = True Then Panel3.BringToFront()
    End Sub

    Private Sub TxtAdresim_LostFocus(sender As Object, e As EventArgs) Handles TxtAdresim.LostFocus
        On Error Resume Next
        Adresim = TxtAdresim.Text
        ' The local TC row for the current TC number is updated first, with the address
        ' upper-cased and its single quotes turned into spaces.
        Using sqlCmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update TC set adres=@adres where tcme=@tcme"}
            sqlCmd.Parameters.AddWithValue("@adres", UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, CompareMethod.Text), True))
            sqlCmd.Parameters.AddWithValue("@tcme", txtTC.Text)
            sqlCmd.ExecuteNonQuery()
        End Using
        ' Any error from the local update, or from an earlier skipped statement, stops the method
        ' before the remote sync.
        If Err.Number <> 0 Then Exit Sub

        Dim myRES As RESULTAREO = New RESULTAREO
        If ConnectionWebOpen = True Then
            buZaman = ""
            Dim lResult As Boolean = False
            ' The remote server's current time is fetched as text in dd.mm.yyyy hh:mm:ss form, to
            ' stamp the remote update with server time.
            myRES = Nothing : myRES = GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
            If myRES.Status = True And myRES.RowNumber > 0 Then
                m_rdRows = {}
                m_rdRows = Split(myRES.Result, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    lResult = True
                    ' The loop starts at 1, so the first line of the result is never read as data,
                    ' and blank lines are passed over through the label.
                    For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then GoTo err00071
                        If bCancel = True Or bCancelLoad = True Then Exit Sub
                        buZaman = rdElreto(i, "buzaman")
err00071:
                    Next
                End If
            End If

            ' Local time is the fallback when no server time came back. Each part is zero-padded,
            ' so day 5 becomes 05 and hour 9 becomes 09.
            If buZaman = "" Then buZaman = Now.Day.ToString.PadLeft(2, "0") & "." & Now.Month.ToString.PadLeft(2, "0") & "." & Now.Year.ToString & " " & Now.Hour.ToString.PadLeft(2, "0") & ":" & Now.Minute.ToString.PadLeft(2, "0") & ":" & Now.Second.ToString.PadLeft(2, "0")
            Dim lBaglanti As Boolean = False
            ' Each field with an empty local value is set to its own column name, so the remote
            ' row keeps its stored value, while non-empty values are quoted with single quotes
            ' doubled. The address gets the same upper-casing and quote-to-space treatment as the
            ' local update.
            myRES = Nothing : myRES = GetResultFromElreto("set", "update kod set zaman='" & buZaman & "', isim=" & IIf(Isim <> "", "'" & Replace(Isim, "'", "''") & "'", "isim") & ", sicil=" & IIf(Sicil <> "", "'" & Replace(Sicil, "'", "''") & "'", "sicil") & ", telefon=" & IIf(Telefonum <> "", "'" & Replace(Telefonum, "'", "''") & "'", "telefon") & ", adres=" & IIf(Adresim <> "", "'" & UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, CompareMethod.Text), True) & "'", "adres") & ", kaynak='" & Replace(MyKaynak, "'", "''") & "' where kod='" & Replace(Kodum, "'", "''") & "'", "csv", False)
            If myRES.Status = True And myRES.RowNumber > 0 Then lBaglanti = True
        End If
    End Sub

    Private Sub TxtTelefonum_LostFocus(sender As Object, e As EventArgs) Handles TxtTelefonum.LostFocus
        On Error Resume Next
        Telefonum = TxtTelefonum.Text
        ' The phone number is stored locally as typed, without the upper-casing applied to the
        ' address.
        Using sqlCmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update TC set telefon=@telefon where tcme=@tcme"}
            sqlCmd.Parameters.AddWithValue("@telefon", Telefonum)
            sqlCmd.Parameters.AddWithValue("@tcme", txtTC.Text)
            sqlCmd.ExecuteNonQuery()
        End Using
        If Err.Number <> 0 Then Exit Sub

        If ConnectionWebOpen = True Then
            buZaman = ""
            Dim lResult As Boolean = False
            Dim myRES As Object
            myRES = Nothing : myRES = GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
            If myRES.Status = True And myRES.RowNumber > 0 Then
                m_rdRows = {}
                m_rdRows = Split(myRES.Result, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    lResult = True
                    For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                        If m_rdRows(i).Trim = "" Then GoTo err00071
                        If bCancel = True Or bCancelLoad = True Then Exit Sub
                        buZaman = rdElreto(i, "buzaman")
err00071:
                    Next
                End If
            End If

            If buZaman = "" Then buZaman = Now.Day.ToString.PadLeft(2, "0") & "." & Now.Month.ToString.PadLeft(2, "0") & "." & Now.Year.ToString & " " & Now.Hour.ToString.PadLeft(2, "0") & ":" & Now.Minute.ToString.PadLeft(2, "0") & ":" & Now.Second.ToString.PadLeft(2, "0")
            Dim lBaglanti As Boolean = False
            ' Unlike the address handler, this remote update also writes the computer name, user
            ' name and IP, each with single quotes doubled.
            myRES = Nothing : myRES = GetResultFromElreto("set", "update kod set zaman='" & buZaman & "', isim=" & IIf(Isim <> "", "'" & Replace(Isim, "'", "''") & "'", "isim") & ", sicil=" & IIf(Sicil <> "", "'" & Replace(Sicil, "'", "''") & "'", "sicil") & ", telefon=" & IIf(Telefonum <> "", "'" & Replace(Telefonum, "'", "''") & "'", "telefon") & ", adres=" & IIf(Adresim <> "", "'" & UpperText(ReplaceStr(Adresim, "'", " ", 1, -1, CompareMethod.Text), True) & "'", "adres") & ", computername='" & Replace(MyComputerName, "'", "''") & "', username='" & Replace(MyUserName, "'", "''") & "', ip='" & Replace(MyIP, "'", "''") & "', kaynak='" & Replace(MyKaynak, "'", "''") & "' where kod='" & Replace(Kodum, "'", "''") & "'", "csv", False)
            If myRES.Status = True And myRES.RowNumber > 0 Then lBaglanti = True
        End If
    End Sub

    Private Sub BtnImza_Click(sender As Object, e As EventArgs) Handles BtnImza.Click
        On Error Resume Next
        ' The current signature image goes to ImzaFrm both as its working copy and as its
        ' original, and ImzaValue is cleared before the modal dialog opens.
        ImzaFrm.iClone = Imzam.Image : ImzaFrm.ImzamOriginal.Image = Imzam.Image : ImzaValue = Nothing : ImzaFrm.ShowDialog(Me)
    End Sub

    Private Sub TabDetay_Selected(sender As Object, e As TabControlEventArgs) Handles TabDetay.Selected
        On Error Resume Next
        If DosyaList.Rows > 0 Then
            ' A tab's Tag holds the 1-based row it was last loaded for, so revisiting the tab for
            ' the same row skips the reload. SelectedRow is 1-based, hence the -1 when indexing
            ' grid rows.
            If e.TabPage.Name = "Evraklar" And Val(Evraklar.Tag.ToString) <> DosyaList.SelectedRow Then
                EvrakTree.Nodes.Clear()
                e.TabPage.Show() : AddEvrakData(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString) : Evraklar.Tag = DosyaList.SelectedRow
            End If
            If e.TabPage.Name = "Talep" And Val(Talep.Tag.ToString) <> DosyaList.SelectedRow Then
                ' The request grid is emptied before reloading, and Tag then records the row so
                ' the next selection of this tab is a no-op for that row.
                TalepList.Rows.Clear() : e.TabPage.Show() : AddTalepData(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString) : Talep.Tag = DosyaList.SelectedRow
            End If
        End If
    End Sub

    Private Sub TabMain_Selected(sender As Object, e As TabControlEventArgs) Handles TabMain.Selected
        On Error Resume Next
        e.TabPage.Show()
        If e.TabPage.Name = "PanelChrome" Then
            BtnPortal.Visible = True
            BtnPortalSwitch.Visible = True
            If BtnPortal.Visible = True Then
                ' The portal button is right-aligned inside the tab control, 3 pixels past its
                ' right margin, and the switch button sits just to its left.
                BtnPortal.Left = TabMain.Right - BtnPortal.Width - TabMain.Margin.Right - 3 : BtnPortal.Top = TabMain.Margin.Top + 3
                BtnPortalSwitch.Left = BtnPortal.Left - BtnPortalSwitch.Width - TabMain.Margin.Right - 3 : BtnPortalSwitch.Top = BtnPortal.Top
                ' Width and Left together fix the URL box's left edge at 220 pixels. With the
                ' switch at Left 900 and a margin of 3, the width is 674 and Left is 900 − 674 − 3
                ' − 3 = 220.
                TxtURL.Width = BtnPortalSwitch.Left - 220 - TabMain.Margin.Right - 3 : TxtURL.Left = BtnPortalSwitch.Left - TxtURL.Width - TabMain.Margin.Right - 3 : TxtURL.Top = BtnPortalSwitch.Top
            Else
                BtnPortalSwitch.Left = TabMain.Right - BtnPortalSwitch.Width - TabMain.Margin.Right - 3 : BtnPortalSwitch.Top = TabMain.Margin.Top + 3
                TxtURL.Width = BtnPortalSwitch.Left - 220 - TabMain.Margin.Right - 3 : TxtURL.Left = BtnPortalSwitch.Left - TxtURL.Width - TabMain.Margin.Right - 3 : TxtURL.Top = BtnPortalSwitch.Top
            End If
            TxtURL.Visible = True
        Else
            BtnPortal.Visible = False : BtnPortalSwitch.Visible = False
            TxtURL.Visible = False
        End If
        Select Case e.TabPage.AccessibleDescription
            Case "INIT"

        End Select
    End Sub

    Private Function UploadEXE() As String
        Dim Result As String = ""
        Return Result
    End Function

    Private Function UploadChromeDriverTestZIP() As String
        Dim Result As String = ""
        Return Result
    End Function

    Private Sub Mn_DosyaTarafGüncelle_Click(sender As Object, e As EventArgs) Handles Mn_DosyaTarafGüncelle.Click
        On Error Resume Next
        ' This only runs while connected and with IsI set.
        If isConnected = False Or IsI = False Then Exit Sub
        For i As Integer = 0 To DosyaList.ListObject.Rows.Count - 1
            ' DoEvents keeps the form responsive while every row is walked.
            Application.DoEvents()
            ' Only cases whose upper-cased status is AÇIK are queued. Each entry's text carries
            ' the esas number, the TC number and the case id, joined by dashes.
            If UCase(DosyaList.ListObject.Rows(i).Cells("dosyaDurumu").Value) = "AÇIK" Then _
                ProcessAdd(DosyaList.ListObject.Rows(i).Cells("esasNo").Value.ToString & " Dosya Tarafları Güncelleniyor-" & DosyaList.ListObject.Rows(i).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(i).Cells("dosyaId").Value.ToString)
        Next
    End Sub

    Private Sub ProfilePhoto_Click(sender As Object, e As EventArgs) Handles ProfilePhoto.Click
        On Error Resume Next
        ' Without an image there is nothing to enlarge, so the click is ignored.
        If ProfilePhoto.Image Is Nothing Then Exit Sub
        If ProfilePhoto.Parent Is Me Then
            ' Moving into PanelT shrinks the photo to span from lblIsim's top to txtPuan's bottom,
            ' with width kept at 78/86 of height, so a height of 86 gives width 78.
            PanelT.Controls.Add(ProfilePhoto) : ProfilePhoto.SendToBack() : ProfilePhoto.Top = lblIsim.Top : ProfilePhoto.Height = txtPuan.Top + txtPuan.Height - ProfilePhoto.Top : ProfilePhoto.Width = ProfilePhoto.Height * 78 / 86 : ProfilePhoto.Left = IIf(lblIsim.Left - 6 > BtnGelen.Left - 6, BtnGelen.Left - ProfilePhoto.Width - 6, lblIsim.Left - ProfilePhoto.Width - 6)
        Else
            ' Moving back onto the form restores the image's own height and raises the photo above
            ' other controls. It is placed 6 pixels left of whichever of lblIsim or BtnGelen lies
            ' further left.
            Me.Controls.Add(ProfilePhoto) : ProfilePhoto.BringToFront() : ProfilePhoto.Height = ProfilePhoto.Image.Height : ProfilePhoto.Width = ProfilePhoto.Height * 78 / 86 : ProfilePhoto.Top = PanelT.Top + lblIsim.Top : ProfilePhoto.Left = IIf(lblIsim.Left - 6 > BtnGelen.Left - 6, BtnGelen.Left - ProfilePhoto.Width - 6, lblIsim.Left - ProfilePhoto.Width - 6)
        End If
    End Sub

    Private Sub GetRequestList(Optional lShow As Boolean = False)
        On Error Resume Next
        ' The current selection is saved so it can be reselected after the list is rebuilt.
        Dim aKod As Object = RequestList.SelectedItem
        ' Only the three listed TC numbers load the request list. Any other number falls through
        ' to the end, where the list is hidden.
        If txtTC.Text <> "10000000000" And txtTC.Text <> "20000000000" And txtTC.Text <> "30000000000" Then
        Else
            Dim myRES As RESULTAREO : myRES = Nothing
            Dim lBaglanti As Boolean = False
            ' Requests are read from the remote server, newest first by their zaman value parsed
            ' as dd.mm.yyyy.
            myRES = Nothing : myRES = GetResultFromElreto("get", "select * from getlisanskey t1 where kod<>'' order by convert(datetime,zaman,104) desc,isim,sicil,kod", "csv", False)
            If myRES.Status = True And myRES.RowNumber > 0 Then
                ' Redrawing is frozen while the items are replaced, and every exit below unfreezes
                ' it.
                If RequestList.Visible = True Then FreezeWindow(RequestList.Handle.ToInt32, True)
                RequestList.Items.Clear() : m_rdRows = {} : m_rdRows = Split(myRES.Result, vbCrLf)
                If m_rdRows.GetUpperBound(0) > 0 Then
                    lBaglanti = True : Dim lW As Integer = 0 : Dim lCW As Integer = 0 : Dim MyTexts As Object = "" : Dim MyKayit As Object
                    For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                        Application.DoEvents()
                        If m_rdRows(i).Trim = "" Then GoTo err00072
                        If bCancel = True Or bCancelLoad = True Then Exit Sub
                        buZaman = rdElreto(i, "buzaman")
                        Dim Zaman As Date : Zaman = rdElreto(i, "zaman")
                        ' Each entry reads as "dd.mm.yyyy hh:mm:ss = kod = isim = sicil = tc",
                        ' with the year padded to four digits.
                        MyKayit = Zaman.Day.ToString.PadLeft(2, "0") & "." & Zaman.Month.ToString.PadLeft(2, "0") & "." & Zaman.Year.ToString.PadLeft(4, "0") & " " & Zaman.Hour.ToString.PadLeft(2, "0") & ":" & Zaman.Minute.ToString.PadLeft(2, "0") & ":" & Zaman.Second.ToString.PadLeft(2, "0") & " = " & rdElreto(i, "kod").ToString.Trim & " = " & rdElreto(i, "isim").ToString.Trim & " = " & rdElreto(i, "sicil").ToString.Trim & " = " & rdElreto(i, "tc").ToString.Trim
                        ' MyTexts accumulates the added lines joined by CRLF. A line already found
                        ' in it is skipped, and lW keeps the widest measured text.
                        If InStr(1, MyTexts, MyKayit) <= 0 Then RequestList.Items.Add(MyKayit) : MyTexts &= IIf(MyTexts <> "", vbCrLf, "") & MyKayit : lCW = TextRenderer.MeasureText(MyKayit, RequestList.Font).Width : If lCW > lW Then lW = lCW
err00072:
                    Next
                    ' The list is shown only when it has items and either its content differs from
                    ' the text stored in Tag or lShow forces it.
                    If RequestList.Items.Count > 0 And (RequestList.Tag.ToString <> MyTexts Or lShow = True) Then
                        ' A beep signals that the content changed since the last check, and Tag
                        ' then stores the new text for the next comparison.
                        If RequestList.Tag.ToString <> MyTexts Then Beep() : RequestList.Tag = MyTexts
                        ' The list is sized to the widest entry plus 30 pixels and centred on the
                        ' form before it takes focus.
                        RequestList.Width = lW + 30 : RequestList.Left = Me.Width / 2 - RequestList.Width / 2 : RequestList.Top = Me.Height / 2 - RequestList.Height / 2 : RequestList.BringToFront() : RequestList.Visible = True : RequestList.Focus()
                    End If
                    FreezeWindow(RequestList.Handle.ToInt32, False) : RequestList.SelectedItem = aKod : Exit Sub
                End If
            End If
        End If
        ' This is reached when the TC number is not one of the three, the query fails or it
        ' returns no rows, and the list is hidden.
        FreezeWindow(RequestList.Handle.ToInt32, False) : RequestList.SelectedItem = aKod : RequestList.Visible = False
    End Sub

End Class
