Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Queues three update jobs for the selected case: parties, requests and documents, in that
    ''' order. SelectedRow is 1-based, hence the -1. Each job string is esasNo, a space, the job
    ''' label, then "-" tcme and "-" dosyaId. For example, esasNo "12/345", tcme "111" and dosyaId
    ''' "9" give "12/345 Dosya Tarafları Güncelleniyor-111-9".
    ''' </summary>
    Private Sub BtnTümGüncelle_Click(sender As Object, e As EventArgs) Handles btnTümGüncelle.Click
        On Error Resume Next

        ' The Enabled check makes a call to this handler do nothing while the button is disabled,
        ' even when it is raised from code.
        If Not btnTümGüncelle.Enabled Then Exit Sub
        ProcessAdd(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString & " Dosya Tarafları Güncelleniyor-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
        ProcessAdd(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString & " Dosya Talepleri Güncelleniyor-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
        ProcessAdd(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString & " Dosya Evrakları Güncelleniyor-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
    End Sub

    ''' <summary>
    ''' Queues only the requests job, with the same string format as the update-all handler.
    ''' </summary>
    Private Sub BtnTalepGüncelle_Click(sender As Object, e As EventArgs) Handles btnTalepGüncelle.Click
        On Error Resume Next
        ProcessAdd(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString & " Dosya Talepleri Güncelleniyor-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
    End Sub

    ''' <summary>
    ''' Queues only the documents job, with the same string format as the update-all handler.
    ''' </summary>
    Private Sub BtnEvrakGüncelle_Click(sender As Object, e As EventArgs) Handles btnEvrakGüncelle.Click
        On Error Resume Next
        ProcessAdd(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString & " Dosya Evrakları Güncelleniyor-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
    End Sub

    ''' <summary>
    ''' Each of the thirteen LostFocus handlers below does the same thing: it passes ActiveDosyaRow
    ''' to CheckChanges when focus leaves the field. A new detail field needs its own handler of
    ''' this form.
    ''' </summary>
    Private Sub TxtNotlar_LostFocus(sender As Object, e As EventArgs) Handles txtNotlar.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtSonuç_LostFocus(sender As Object, e As EventArgs) Handles txtSonuç.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtRaporTarihi_LostFocus(sender As Object, e As EventArgs) Handles txtRaporTarihi.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtEkSüreTarihi_LostFocus(sender As Object, e As EventArgs) Handles txtEkSüreTarihi.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtGörevTarihi_LostFocus(sender As Object, e As EventArgs) Handles txtGörevTarihi.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtSavcı_LostFocus(sender As Object, e As EventArgs) Handles txtSavcı.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtGönderenSavcı_LostFocus(sender As Object, e As EventArgs) Handles txtGönderenSavcı.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtMahkemeNo_LostFocus(sender As Object, e As EventArgs) Handles txtMahkemeNo.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtMahkeme_LostFocus(sender As Object, e As EventArgs) Handles txtMahkeme.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtSuç_LostFocus(sender As Object, e As EventArgs) Handles txtSuç.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtSuçTarihi_LostFocus(sender As Object, e As EventArgs) Handles txtSuçTarihi.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtSoruşturmaBirim_LostFocus(sender As Object, e As EventArgs) Handles txtSoruşturmaBirim.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub TxtSoruşturmaNo_LostFocus(sender As Object, e As EventArgs) Handles txtSoruşturmaNo.LostFocus
        On Error Resume Next
        CheckChanges(ActiveDosyaRow)
    End Sub

    Private Sub ChkHatırla_CheckedChanged(sender As Object, e As EventArgs) Handles chkHatırla.CheckedChanged
        On Error Resume Next
        ' NoLoad lets code set the checkbox without running this handler, as the fallback below
        ' does when it unchecks the box.
        If NoLoad Then Exit Sub

        If chkHatırla.CheckState = CheckState.Checked Then

            ' Checking the box first tries to insert a TC row for this tcme. If the insert fails,
            ' the error is logged and the row is updated instead. Err.Clear before each
            ' ExecuteNonQuery makes Err.Number show only that call's result under On Error Resume
            ' Next.
            Command = New SQLite.SQLiteCommand
            With Command
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = "insert into TC (tcme,isim,eparola,hatırla) values (@tcme,@isim,@eparola,True)"
                .Parameters.AddWithValue("@tcme", txtTC.Text)
                .Parameters.AddWithValue("@isim", If(Isim, ""))
                ' Each "'" in the encrypted password is stored as "<#>". The load path reverses
                ' this before Decrypt, so both sides must keep the same swap and the same key
                ' argument.
                .Parameters.AddWithValue("@eparola", ReplaceStr(Encrypt(txtPass.Text, "23032010"), "'", "<#>", 1, -1, CompareMethod.Text))
            End With
            Err.Clear()
            Command.ExecuteNonQuery()

            If Err.Number Then
                Dim MethodName As Object
                MethodName = ""
                WriteLog(Err, MethodName & IIf(MethodName <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(MethodName <> "", ")", ""), "")

                Command.CommandText = "update TC set eparola=@eparola, hatırla=True where tcme=@tcme"
                Command.Parameters.Clear()
                Command.Parameters.AddWithValue("@eparola", ReplaceStr(Encrypt(txtPass.Text, "23032010"), "'", "<#>", 1, -1, CompareMethod.Text))
                Command.Parameters.AddWithValue("@tcme", txtTC.Text)
                Err.Clear()
                Command.ExecuteNonQuery()
                ' If the update also fails, the box is unchecked under NoLoad, so the screen does
                ' not claim the password was remembered and this handler does not run again.
                If Err.Number Then
                    WriteLog(Err, MethodName & IIf(MethodName <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(MethodName <> "", ")", ""), "")
                    NoLoad = True
                    chkHatırla.Checked = False
                    NoLoad = False
                End If
            End If
            Command.Dispose()
        Else
            ' Unchecking clears the stored password and the remember flag for this tcme only.
            Using cmd As New SQLite.SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update TC set eparola='', hatırla=False where tcme=@tcme"}
                cmd.Parameters.AddWithValue("@tcme", txtTC.Text)
                cmd.ExecuteNonQuery()
            End Using
        End If

    End Sub

    Private Sub TxtTC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles txtTC.SelectedIndexChanged
        On Error Resume Next
        If NoLoad Then Exit Sub

        Dim r As Object
        Dim KayıtlıSicil As Object
        Dim portalResponse As Object
        Dim f As Object
        Dim x As Object
        Dim İsmi As Object
        Dim portalAdSoyad As Object
        Dim i As Object

        ' NoLoad is saved and restored, not just reset to False, so a guard set by a caller is
        ' still in place afterwards.
        i = NoLoad
        NoLoad = True
        txtKim.SelectedIndex = txtTC.SelectedIndex
        NoLoad = i

        ' The handler stops when CheckTC returns any text or when the entry is not exactly 11
        ' characters.
        r = CheckTC(txtTC.Text)
        If r <> "" Then Exit Sub
        If Len(txtTC.Text) <> 11 Then
            Exit Sub
        End If

        Command = New SQLite.SQLiteCommand
        With Command
            .Connection = Connection
            .CommandType = CommandType.Text
            .CommandText = "select sicil from TC where tcme=@tcme"
            .Parameters.AddWithValue("@tcme", txtTC.Text)
        End With

        ' The stored sicil for this tcme is compared below with the id the portal reports.
        KayıtlıSicil = Command.ExecuteScalar.ToString.Trim
        İsmi = ""
        portalAdSoyad = ""

        portalResponse = ""
        ' A "CANCEL" reply stops the handler before any field or database value changes.
        portalResponse = Chrome_Response("https://uzlastirmaci.uyap.gov.tr/getUzlastirmaciDurumveKomisyonBilgileri.ajx")
        If portalResponse.ToString = "CANCEL" Then
            Exit Sub
        End If

        ' Values are found by text search, not by JSON parsing. A value starts right after the key
        ' and ends before the next comma. For example, `"uzlastirmaciId":"77",` gives `"77"`, and
        ' its quotes are removed further down. A value with no comma after it is left empty.
        f = 0
        f = InStr(1, portalResponse, """uzlastirmaciId"":", vbTextCompare)
        If f > 0 Then
            x = 0
            x = InStr(f + """uzlastirmaciId"":".Length, portalResponse, ",", vbTextCompare)
            If x > 0 Then
                İsmi = Mid(portalResponse, f + """uzlastirmaciId"":".Length, (x - f) - """uzlastirmaciId"":".Length)
            End If
        End If

        f = 0
        f = InStr(1, portalResponse, """adi"":", vbTextCompare)
        If f > 0 Then
            x = 0
            x = InStr(f + """adi"":".Length, portalResponse, ",", vbTextCompare)
            If x > 0 Then
                portalAdSoyad = Mid(portalResponse, f + """adi"":".Length, (x - f) - """adi"":".Length)

                ' The surname is looked for only after a name was found. The result is "name
                ' surname".
                f = 0
                f = InStr(1, portalResponse, """soyadi"":", vbTextCompare)
                If f > 0 Then
                    x = 0
                    x = InStr(f + """soyadi"":".Length, portalResponse, ",", vbTextCompare)
                    If x > 0 Then
                        portalAdSoyad = portalAdSoyad & " " & Mid(portalResponse, f + """soyadi"":".Length, (x - f) - """soyadi"":".Length)
                    End If
                End If
            End If
        End If

        İsmi = Replace(İsmi, """", "")
        portalAdSoyad = Replace(portalAdSoyad, """", "")

        ' If the portal reports a non-empty id that differs from the stored sicil, the user must
        ' confirm the switch. On any answer other than Yes, txtTC is restored from its
        ' AccessibleDescription under NoLoad and nothing is loaded.
        If İsmi <> "" And KayıtlıSicil <> İsmi Then
            If MsgBox("Portal " & portalAdSoyad & "(" & İsmi & ")" & " kullanıcısı için zaten açılmış durumda. Kullanıcı değiştirmek istediğinizden emin misiniz?", MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then
                i = NoLoad
                NoLoad = True
                txtTC.Text = txtTC.AccessibleDescription
                NoLoad = i
                Exit Sub
            End If
        End If

        ' The password box is cleared first, so it stays empty unless the row has the remember
        ' flag set.
        txtPass.Text = ""
        Command.CommandText = "select * from TC where tcme=@tcme order by tcme"
        rd = Command.ExecuteReader

        If rd.HasRows Then
            Do While rd.Read
                ' DoEvents lets the UI set bCancel during the loop. On cancel, the reader and the
                ' command are closed before leaving.
                System.Windows.Forms.Application.DoEvents()
                If bCancel Then
                    rd.Close()
                    Command.Dispose()
                    Exit Sub
                End If

                Isim = rd("isim")
                Sicil = rd("sicil")
                Adresim = UpperText(ReplaceStr(rd("adres"), "'", " ", 1, -1, CompareMethod.Text), True)
                Telefonum = rd("telefon")

                lblIsim.Text = IIf((rd("isim") <> "" Or rd("sicil") <> ""), rd("isim") & IIf(rd("sicil") <> "", " (" & rd("sicil") & ")", ""), "")

                PanelT_ClientSizeChanged(Nothing, Nothing)

                If rd("hatırla") = True Then txtPass.Text = Decrypt(ReplaceStr(rd("eparola"), "<#>", "'", 1, -1, CompareMethod.Text), "23032010")
                i = NoLoad
                NoLoad = True
                ' The checkbox is set under NoLoad so that showing the stored flag does not run
                ' ChkHatırla_CheckedChanged and write it back to the database.
                chkHatırla.CheckState = If(rd("hatırla") = True, CheckState.Checked, CheckState.Unchecked)
                NoLoad = i

                ' Both images are cleared before loading. If a blob fails to load under On Error
                ' Resume Next, the picture stays blank and does not keep the previous user's
                ' image.
                Imzam.Image = Nothing : ProfilePhoto.Image = Nothing
                Dim dt As Byte() = rd("imza") : Dim ms As New IO.MemoryStream(dt) : Imzam.Image = Drawing.Image.FromStream(ms) : Imzam.Refresh()
                dt = Nothing : ms = Nothing : dt = rd("foto") : ms = New IO.MemoryStream(dt) : ProfilePhoto.Image = Drawing.Image.FromStream(ms) : ProfilePhoto.Refresh()
            Loop
        End If
        rd.Close()
        Command.Dispose()
        TxtAdresim.Text = Adresim
        TxtTelefonum.Text = Telefonum

        ' After the profile is loaded, the case, status, current-year statistics, summary and
        ' commission data are loaded for this TC.
        AddDosyaData(txtTC.Text)

        AddDurumData(txtTC.Text, 0)
        AddIstatistikData(txtTC.Text, Now.Year)
        AddOzetData(txtTC.Text)

        AddKomisyonData(txtTC.Text)

    End Sub

    Private Sub TarafList_RowDoubleClick(ByVal lRow As Long) Handles TarafList.RowDoubleClick
        On Error Resume Next
    End Sub

End Class
