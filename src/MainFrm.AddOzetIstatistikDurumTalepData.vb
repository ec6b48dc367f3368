' Fills four areas of the main form from SQLite data keyed by a tcme value: a summary list, a
' statistics combo, the status combo with its tooltip, and a request grid for one file. Each
' routine first checks that the shared Connection is open and calls StopTimers, keeping its return
' value. It then queries through the shared DataAdapter into a fresh DataSet and parses a text
' column holding newline-separated or marker-separated fields. Finally it disposes both objects
' and hands the saved value to StartTimers. Under On Error Resume Next, a statement that fails is
' passed over and the following one still runs.
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Sub AddOzetData(ByVal gTC As String)
        On Error Resume Next
        If Connection.State <> ConnectionState.Open Then Exit Sub

        ' Holds whatever StopTimers returns, so StartTimers can put the timers back as they were
        ' once loading ends.
        Dim ÖnceTickEnable As Object

        ÖnceTickEnable = StopTimers()

        ' Updating of the list is suspended here and resumed by the matching FreezeWindow call
        ' with False, so the list is redrawn once rather than for each added item.
        FreezeWindow(OzetList.Handle, True)

        Dim SQLstring As Object
        SQLstring = "SELECT veri FROM Ozet where tcme=@tcme"

        ' The shared DataAdapter and DataSet fields are replaced on each call and set to Nothing
        ' at the end, so these routines must not overlap.
        DataAdapter = New SQLiteDataAdapter(SQLstring, Connection)
        DataAdapter.SelectCommand.Parameters.AddWithValue("@tcme", gTC)
        DataSet.Clear()
        DataSet = New DataSet
        DataAdapter.Fill(DataSet)

        OzetList.Items.Clear()

        Dim br As Object = ""

        ' Only the first matching row is used; its veri text holds one record per line.
        br = DataSet.Tables(0).Rows(0)("veri").ToString()

        ' Each line has the form Tc=AdSoyad=meslek=TCkayit=Durum, so "1=A=B=C=Kabul Ettiniz" gives
        ' Tc "1" and Durum "Kabul Ettiniz".
        For i = 0 To Split(br, vbNewLine).GetUpperBound(0)
            Application.DoEvents()

            Dim Tc As Object = Split(Split(br, vbNewLine)(i).Trim, "=")(0)
            Dim Adsoyad As Object = Split(Split(br, vbNewLine)(i).Trim, "=")(1)
            Dim meslekok As Object = Split(Split(br, vbNewLine)(i).Trim, "=")(2)
            Dim TCkayit As Object = Split(Split(br, vbNewLine)(i).Trim, "=")(3)
            Dim Durum As Object = Split(Split(br, vbNewLine)(i).Trim, "=")(4)

            Dim itm As Object = OzetList.Items.Add(Tc)
            ' Without turning this off, subitems would take the item's colour and the status
            ' colour set below would not show.
            itm.UseItemStyleForSubItems = False

            Dim clr As Object = itm.forecolor

            ' Listed statuses map to dark green or dark red; any other status keeps the item's own
            ' fore colour taken above.
            Select Case Durum
                Case "Uzlaştırma Aşamasında"
                    clr = Color.DarkGreen
                Case "Birim Henüz Onaylamadı"
                    clr = Color.DarkRed
                Case "Görevlendirmeden Vazgeçildi"
                    clr = Color.DarkRed
                Case "Henüz Cevap Vermediniz"
                    clr = Color.DarkRed
                Case "Kabul Ettiniz"
                    clr = Color.DarkGreen
                Case "Reddettiniz"
                    clr = Color.DarkRed
                Case "Kabul Ettiniz"
                    clr = Color.DarkGreen
                Case "Cevap Vermediniz"
                    clr = Color.DarkRed
                Case "Teslim Almadınız"
                    clr = Color.DarkRed
            End Select

            ' Subitems go in the order Durum, Adsoyad, meslek, TCkayit, which differs from the
            ' field order in the stored line, so the list's columns must follow this order.
            Dim lbl As Object = itm.subitems.add(Durum)
            lbl.forecolor = clr

            itm.subitems.add(Adsoyad)
            itm.subitems.add(meslekok)

            itm.subitems.add(TCkayit)

        Next

        OzetList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        ' Selects the first row after filling so that the list does not open with nothing
        ' selected.
        OzetList.Items(0).Selected = True

        FreezeWindow(OzetList.Handle, False)

        DataSet.Dispose()
        DataSet = Nothing
        DataAdapter.Dispose()
        DataAdapter = Nothing

        Call StartTimers(ÖnceTickEnable)

    End Sub

    Private Sub AddIstatistikData(ByVal gTC As String, Optional ByVal gYıl As Integer = 0)
        On Error Resume Next
        If Connection.State <> ConnectionState.Open Then Exit Sub

        Dim ÖnceTickEnable As Object

        ÖnceTickEnable = StopTimers()

        ' A year of zero or less, including the default, means the current year.
        If gYıl <= 0 Then gYıl = Now.Year

        Dim SQLstring As Object
        ' The year is concatenated into the SQL as an integer, while tcme is passed as a
        ' parameter.
        SQLstring = "SELECT * FROM Istatistik where tcme=@tcme and yıl=" + gYıl.ToString

        DataAdapter = New SQLiteDataAdapter(SQLstring, Connection)
        DataAdapter.SelectCommand.Parameters.AddWithValue("@tcme", gTC)
        DataSet.Clear()
        DataSet = New DataSet
        DataAdapter.Fill(DataSet)

        cmbIstatistik.Items.Clear()

        Dim br As Object = ""

        br = DataSet.Tables(0).Rows(0)("veri").ToString()

        For i = 0 To Split(br, vbNewLine).GetUpperBound(0)
            Application.DoEvents()

            ' Each line is label=count, for example "Dosya=5", and it is added to the combo only
            ' when the count is above zero.
            Dim label As Object = Split(Split(br, vbNewLine)(i).Trim, "=")(0)
            Dim sayi As Object = Split(Split(br, vbNewLine)(i).Trim, "=")(1)

            If sayi > 0 Then

                ' The count is left-padded to three characters with the given fill character and
                ' then followed by the label, so 5 becomes two fill characters plus "5".
                cmbIstatistik.Items.Add(sayi.ToString.PadLeft(3, ChrW(&H2007)) & "   " & label)

            End If

        Next

        ' Selects the first entry that was added.
        cmbIstatistik.SelectedIndex = 0

        DataSet.Dispose()
        DataSet = Nothing
        DataAdapter.Dispose()
        DataAdapter = Nothing

        Call StartTimers(ÖnceTickEnable)

    End Sub

    Private Sub AddDurumData(ByVal gTC As String, Optional ByVal gYıl As Integer = 0)
        On Error Resume Next
        If Connection.State <> ConnectionState.Open Then Exit Sub

        Dim ÖnceTickEnable As Object

        ÖnceTickEnable = StopTimers()

        If gYıl <= 0 Then gYıl = Now.Year

        Dim SQLstring As Object
        SQLstring = "SELECT aktif,tarih FROM TC where tcme=@tcme"

        DataAdapter = New SQLiteDataAdapter(SQLstring, Connection)
        DataAdapter.SelectCommand.Parameters.AddWithValue("@tcme", gTC)
        DataSet.Clear()
        DataSet = New DataSet
        DataAdapter.Fill(DataSet)

        ' Setting Text to the stored aktif value picks the matching combo entry, which the
        ' SelectedIndex test below then relies on.
        cmbDurum.Text = DataSet.Tables(0).Rows(0)("aktif").ToString()

        Dim br As Object = ""

        br = DataSet.Tables(0).Rows(0)("tarih").ToString()

        ' A tarih whose first ten characters are "31.12.3000" is treated as blank, so no countdown
        ' is shown for it.
        br = IIf(Strings.Left(br, 10).Trim = "31.12.3000", "", br)

        ' The remaining time is shown only when the second combo entry is selected and a date is
        ' present.
        If cmbDurum.SelectedIndex = 1 AndAlso Not br.ToString.Trim = "" Then

            ' 4320 hours is 180 days. For a date 100 hours ago, enFark is 4220, which gives 175
            ' days and 20 hours, shown as "175 Gün 20 Saat Kaldı!".
            Dim enFark As Object = 4320 - DateDiff(DateInterval.Hour, br, Now)
            Dim enFarkGÜN As Object = Int(enFark / 24)
            Dim enFarkSAAT As Object = enFark Mod 24

            ' A zero day or hour part is left out, so 0 days and 5 hours gives " 5 Saat".
            Dim enFarkMesaj As Object = IIf(enFarkGÜN > 0, enFarkGÜN.ToString.Trim + " Gün", "") & " " & IIf(enFarkSAAT > 0, enFarkSAAT.ToString.Trim + " Saat", "")

            cmbDurum.AccessibleDescription = br & " (" & enFarkMesaj & " Kaldı!)"

        Else
            cmbDurum.AccessibleDescription = br
        End If

        ' The tooltip shows the text stored in AccessibleDescription, with or without the
        ' countdown, followed by a fixed explanation of the status options.
        MyToolTip.SetToolTip(cmbDurum, "Durum güncelleme tarihi : " + cmbDurum.AccessibleDescription + vbNewLine + vbNewLine + "AKTİF seçeneğini işaretleyecek olan uzlaştırmacılar," + vbNewLine + "Cumhuriyet Başsavcılıkları tarafından görevlendirilen dosyaları alıp," + vbNewLine + "uzlaştırma işlemleri gerçekleştirebileceklerdir." + vbNewLine + "PASİF seçeneğini işaretleyecek olan uzlaştırmacılar ise dosya alamayacaktır." + vbNewLine + vbNewLine + "Uzlaştırmacılar en fazla 6 (altı) ay süre ile pasif durumunda kalabilirler." + vbNewLine + "Tekrar dosya almak isteyen adaylar, durumlarını" + vbNewLine + """AKTİF"" olarak güncellemesi gerekmektedir.")


        DataSet.Dispose()
        DataSet = Nothing
        DataAdapter.Dispose()
        DataAdapter = Nothing

        Call StartTimers(ÖnceTickEnable)

    End Sub
    Private Sub AddTalepData(ByVal gTC As String, ByVal gDosyaID As String)
        On Error Resume Next
        If Connection.State <> ConnectionState.Open Then Exit Sub

        Label31.Text = "Talep listesi yükleniyor..."
        Label31.Visible = True

        ' This flag stays True while the grid is loading and is set back to False on both exit
        ' paths below.
        OnSelectedLoadTalep = True

        Dim ÖnceTickEnable As Object

        ÖnceTickEnable = StopTimers()

        FreezeWindow(TalepList.Handle, True)

        ' The grid is rebuilt from scratch because its columns come from the data rather than from
        ' a fixed layout.
        TalepList.Rows.Clear()
        TalepList.Columns.Clear()

        ' The CAST makes ggEvrakId sort as a number, so 10 comes after 9 rather than after 1.
        DataAdapter = New SQLiteDataAdapter("select * from Talep where tcme=@tcme and dosyaId=@dosyaId order by CAST(ggEvrakId as INTEGER)", Connection)
        DataAdapter.SelectCommand.Parameters.AddWithValue("@tcme", gTC)
        DataAdapter.SelectCommand.Parameters.AddWithValue("@dosyaId", gDosyaID)
        DataSetTalep.Clear()
        DataSetTalep = New DataSet
        DataAdapter.Fill(DataSetTalep)

        If DataSetTalep Is Nothing Then GoTo talepYok
        If DataSetTalep.Tables(0).Rows.Count <= 0 Then GoTo talepYok

        ' The first pass creates the union of field names across all records as columns and adds
        ' one empty grid row for each record, so the second pass can index rows by i.
        For i = 0 To DataSetTalep.Tables(0).Rows.Count - 1
            Application.DoEvents()

            ' Loading stops if the user cancels or if the file selected in DosyaList is no longer
            ' gDosyaID; SelectedRow is treated as one-based, hence the minus one.
            If (bCancel Or DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim <> gDosyaID) Or CancelSelectedIndex Then GoTo cıkış

            ' talepevrak holds name=value pairs separated by "<^>"; apostrophes in it are first
            ' passed through ReplaceStr with "<apos>".
            Dim DataRow As Object = Split(ReplaceStr(DataSetTalep.Tables(0).Rows(i)("talepevrak").ToString, "'", "<apos>", 1, -1, CompareMethod.Text), "<^>")

            For Each Row In DataRow

                Application.DoEvents()
                If (bCancel Or DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim <> gDosyaID) Or CancelSelectedIndex Then GoTo cıkış

                Dim ColumnName As Object = ""
                ColumnName = Split(Row, "=")(0)

                Dim VarMi As Object = False

                For c = 0 To TalepList.Columns.Count - 1

                    Application.DoEvents()
                    If (bCancel Or DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim <> gDosyaID) Or CancelSelectedIndex Then GoTo cıkış

                    If TalepList.Columns(c).Name = ColumnName Then
                        VarMi = True
                        Exit For
                    End If
                Next

                If VarMi = False Then

                    TalepList.Columns.Add(ColumnName, ColumnName)

                    ' These four technical fields get hidden columns when created, and every other
                    ' field is shown.
                    If ColumnName <> "islemTuru" And ColumnName <> "havaleEdildi" And ColumnName <> "ggEvrakId" And ColumnName <> "uzlastirmaPortaldaGozukecekNot" Then
                        TalepList.Columns(ColumnName).Visible = True
                    Else
                        TalepList.Columns(ColumnName).Visible = False
                    End If

                    TalepList.Refresh()

                End If

            Next

            TalepList.Rows.Add()

        Next

        ' The second pass fills the cells and converts numeric codes for talepTuru and talepSonuc
        ' into readable Turkish text. A code outside 0 to 3, or 0 to 2, stays as stored.
        For i = 0 To DataSetTalep.Tables(0).Rows.Count - 1
            Application.DoEvents()

            If (bCancel Or DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim <> gDosyaID) Or CancelSelectedIndex Then GoTo cıkış

            Dim DataRow As Object = Split(ReplaceStr(DataSetTalep.Tables(0).Rows(i)("talepevrak").ToString, "'", "<apos>", 1, -1, CompareMethod.Text), "<^>")

            For Each Row In DataRow
                Application.DoEvents()
                If (bCancel Or DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim <> gDosyaID) Or CancelSelectedIndex Then GoTo cıkış


                Dim ColumnName As Object = ""
                ColumnName = Split(Row, "=")(0)

                Dim ColumnValue As Object = ""
                ColumnValue = Split(Row, "=")(1)

                Select Case ColumnName

                    Case "talepTuru"
                        If ColumnValue = "0" Then
                            ColumnValue = "Görevlendirme Teslim Tutanağı Onaylama"
                        ElseIf ColumnValue = "1" Then
                            ColumnValue = "Ek Süre Talep Dilekçesi"
                        ElseIf ColumnValue = "2" Then
                            ColumnValue = "Görevden Çekilme Talep Dilekçesi"
                        ElseIf ColumnValue = "3" Then
                            ColumnValue = "SEGBİS Görüşme Talep Dilekçesi"
                        End If
                        TalepList.Columns(ColumnName).HeaderText = "Talep"

                    Case "talepSonuc"
                        If ColumnValue = "0" Then
                            ColumnValue = "Talep Kabul Edildi"
                        ElseIf ColumnValue = "1" Then
                            ColumnValue = "Talep Ret Edildi"
                        ElseIf ColumnValue = "2" Then
                            ColumnValue = "Talep Havale Edildi"
                        End If
                        TalepList.Columns(ColumnName).HeaderText = "Sonuç"

                    Case "uzlastirmaPortaldaGozukecekNot"
                        TalepList.Columns(ColumnName).HeaderText = "Not"

                    Case "ekSure"
                        TalepList.Columns(ColumnName).HeaderText = "Ek Süre"

                    Case "ggEvrakId"
                        TalepList.Columns(ColumnName).HeaderText = "Evrak ID"

                    Case Else
                        TalepList.Columns(ColumnName).HeaderText = ColumnName

                End Select

                ' The header and cell value are set on every pair, so the last header written for
                ' a column is the one that stays.
                TalepList.Rows(i).Cells(ColumnName).Value = ColumnValue

            Next

        Next

        ' Each column is hidden when the values of all its cells, joined together, form an empty
        ' string, so fields that are present but blank in every record do not show.
        For i = 0 To TalepList.Columns.Count - 1

            Application.DoEvents()

            If (bCancel Or DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim <> gDosyaID) Or CancelSelectedIndex Then GoTo cıkış

            Dim gtoplam As Object = ""

            For i2 = 0 To TalepList.Rows.Count - 1
                Application.DoEvents()
                If (bCancel Or DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim <> gDosyaID) Or CancelSelectedIndex Then GoTo cıkış

                gtoplam = gtoplam & TalepList.Rows(i2).Cells(i).Value.ToString
            Next

            If gtoplam = "" Then
                TalepList.Columns(i).Visible = False
            End If


        Next

' Normal loading also falls through to this label; the block below runs only when the query
' returned no rows.
talepYok:

        If DataSetTalep.Tables(0).Rows.Count <= 0 Then
            For i = 0 To DosyaList.ListObject.Rows.Count - 1
                Application.DoEvents()
                If (bCancel Or DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim <> gDosyaID) Or CancelSelectedIndex Then Exit For
                ' With no requests, the matching row in DosyaList is looked up by tcme and
                ' dosyaId. If its status is AÇIK, the same cleanup as at cıkış is done, and when
                ' IsI and isConnected are both set, the request update button handler is run.
                If bCancelLoad = False And DosyaList.ListObject.Rows(i).Cells("tcme").Value.ToString = gTC And DosyaList.ListObject.Rows(i).Cells("dosyaId").Value.ToString = gDosyaID Then
                    Dim enSonStr As Object = UCase(DosyaList.ListObject.Rows(i).Cells("dosyaDurumu").Value.ToString)
                    If enSonStr.ToString.Trim = "AÇIK" Then
                        FreezeWindow(TalepList.Handle, False)
                        TalepList.Refresh()
                        DataSetTalep.Dispose()
                        DataSetTalep = Nothing
                        DataAdapter.Dispose()
                        DataAdapter = Nothing
                        Call StartTimers(ÖnceTickEnable)
                        OnSelectedLoadTalep = False
                        Label31.Text = ""
                        If IsI And isConnected Then BtnTalepGüncelle_Click(Nothing, Nothing)
                        Exit Sub
                    End If
                End If
            Next


        End If

' Shared cleanup for normal completion, cancellation and the empty case: it unfreezes the grid,
' releases the data objects, restores the timers and clears the flag and the status label.
cıkış:

        FreezeWindow(TalepList.Handle, False)

        TalepList.Refresh()

        DataSetTalep.Dispose()
        DataSetTalep = Nothing
        DataAdapter.Dispose()
        DataAdapter = Nothing

        Call StartTimers(ÖnceTickEnable)

        OnSelectedLoadTalep = False

        Label31.Text = ""

    End Sub

End Class
