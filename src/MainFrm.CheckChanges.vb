' Saves edits to the detail fields of the selected Dosya grid row back to SQLite, and reloads the
' detail panes when the grid selection moves. Each detail control keeps its last saved value in
' AccessibleDescription. CheckChanges compares Text with that baseline, writes only the changed
' columns, mirrors them into the grid, and then moves the baselines forward.
' DosyaList_SelectionChange must call CheckChanges for the old ActiveDosyaRow before FillText and
' the other loaders overwrite the controls with the new row. Otherwise unsaved edits would be
' lost.
Imports Spire.Pdf
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRow is a 1-based grid row, so the grid is indexed with lRow - 1. Returns True only after an
    ''' UPDATE that raised no error. In every other case the controls are reset to their baselines
    ''' and False is returned.
    ''' </summary>
    Private Function CheckChanges(lRow As Long) As Boolean
        ' Errors do not stop execution. Err is cleared just before the UPDATE so that the check
        ' after it sees only database errors.
        On Error Resume Next
        CheckChanges = False

        ' Row 0 or below, a missing or closed connection, or no changes all discard the edits by
        ' restoring the baselines at RestoreFields.
        If lRow <= 0 Then GoTo RestoreFields
        If Connection Is Nothing Then GoTo RestoreFields
        If Connection.State = ConnectionState.Closed Then GoTo RestoreFields

        ' strData collects "column=@param" pairs and prms holds the matching parameters. For
        ' example, if only mahkeme and notlar differ, strData becomes "mahkeme=@mahkeme,
        ' notlar=@notlar" with two parameters.
        Dim strData = ""
        Dim prms As New List(Of SQLite.SQLiteParameter)
        If txtSoruşturmaNo.Text <> txtSoruşturmaNo.AccessibleDescription Then
            strData &= IIf(strData <> "", ", ", "") & "sorusturmaNo=@sorusturmaNo"
            prms.Add(New SQLite.SQLiteParameter("@sorusturmaNo", txtSoruşturmaNo.Text))
        End If

        If txtSoruşturmaBirim.Text <> txtSoruşturmaBirim.AccessibleDescription Then
            strData &= IIf(strData <> "", ", ", "") & "sorusturmaBirim=@sorusturmaBirim"
            prms.Add(New SQLite.SQLiteParameter("@sorusturmaBirim", txtSoruşturmaBirim.Text))
        End If

        If txtMahkeme.Text <> txtMahkeme.AccessibleDescription Then
            strData &= IIf(strData <> "", ", ", "") & "mahkeme=@mahkeme"
            prms.Add(New SQLite.SQLiteParameter("@mahkeme", txtMahkeme.Text))
        End If

        If txtMahkemeNo.Text <> txtMahkemeNo.AccessibleDescription Then
            strData &= IIf(strData <> "", ", ", "") & "mahkemeNo=@mahkemeNo"
            prms.Add(New SQLite.SQLiteParameter("@mahkemeNo", txtMahkemeNo.Text))
        End If

        If txtSuç.Text <> txtSuç.AccessibleDescription Then
            strData &= IIf(strData <> "", ", ", "") & "suç=@suc"
            prms.Add(New SQLite.SQLiteParameter("@suc", txtSuç.Text))
        End If

        ' Date fields are compared with dots removed and trimmed. An empty masked value such as "
        ' .  ." therefore counts the same as an empty baseline, and "01.02.2020" matches a
        ' baseline of "01022020".
        If ReplaceStr(txtSuçTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim <> ReplaceStr(txtSuçTarihi.AccessibleDescription, ".", "", 1, -1, CompareMethod.Text).Trim Then
            strData &= IIf(strData <> "", ", ", "") & "suçtarihi=@suctarihi"
            prms.Add(New SQLite.SQLiteParameter("@suctarihi", txtSuçTarihi.Text))
        End If

        If txtSavcı.Text <> txtSavcı.AccessibleDescription Then
            strData &= IIf(strData <> "", ", ", "") & "savcı=@savci"
            prms.Add(New SQLite.SQLiteParameter("@savci", txtSavcı.Text))
        End If

        If txtGönderenSavcı.Text <> txtGönderenSavcı.AccessibleDescription Then
            strData &= IIf(strData <> "", ", ", "") & "gönderensavcı=@gonderensavci"
            prms.Add(New SQLite.SQLiteParameter("@gonderensavci", txtGönderenSavcı.Text))
        End If

        If ReplaceStr(txtGörevTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim <> ReplaceStr(txtGörevTarihi.AccessibleDescription, ".", "", 1, -1, CompareMethod.Text).Trim Then
            strData &= IIf(strData <> "", ", ", "") & "gorevlendirmeTarihi=@gorevlendirmeTarihi"
            prms.Add(New SQLite.SQLiteParameter("@gorevlendirmeTarihi", txtGörevTarihi.Text))
        End If

        If ReplaceStr(txtEkSüreTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim <> ReplaceStr(txtEkSüreTarihi.AccessibleDescription, ".", "", 1, -1, CompareMethod.Text).Trim Then
            strData &= IIf(strData <> "", ", ", "") & "ekSureTarihi=@ekSureTarihi"
            prms.Add(New SQLite.SQLiteParameter("@ekSureTarihi", txtEkSüreTarihi.Text))
        End If

        If ReplaceStr(txtRaporTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim <> ReplaceStr(txtRaporTarihi.AccessibleDescription, ".", "", 1, -1, CompareMethod.Text).Trim Then
            strData &= IIf(strData <> "", ", ", "") & "raporTarihi=@raporTarihi"
            prms.Add(New SQLite.SQLiteParameter("@raporTarihi", txtRaporTarihi.Text))
        End If

        If txtSonuç.Text <> txtSonuç.AccessibleDescription Then
            ' Change is detected by the combo's Text, but the column gets SelectedIndex written
            ' straight into the SQL, so no parameter is added for it.
            strData &= IIf(strData <> "", ", ", "") & "raporSonuc=" & txtSonuç.SelectedIndex & ""
        End If

        If txtNotlar.Text <> txtNotlar.AccessibleDescription Then
            strData &= IIf(strData <> "", ", ", "") & "notlar=@notlar"
            prms.Add(New SQLite.SQLiteParameter("@notlar", txtNotlar.Text))
        End If

        ' Nothing differs, so restoring the baselines changes nothing visible and the function
        ' returns False.
        If strData = "" Then
            GoTo RestoreFields
        End If

        Err.Clear()
        Using Command As New SQLite.SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text
            ' The row is identified by both tcme and dosyaId taken from the grid. Appending ""
            ' turns a Nothing cell value into an empty string.
            Command.CommandText = "update Dosya set " & strData & " where tcme=@tcme and dosyaId=@dosyaId"
            Command.Parameters.AddRange(prms.ToArray())
            Command.Parameters.AddWithValue("@tcme", DosyaList.ListObject.Rows(lRow - 1).Cells("tcme").Value & "")
            Command.Parameters.AddWithValue("@dosyaId", DosyaList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value & "")
            Command.ExecuteNonQuery()
        End Using

        ' On a database error the message is logged and shown. Control then falls out of the If
        ' into RestoreFields, so the user's edits are discarded and False is returned.
        If Err.Number <> 0 Then
            Dim strFunc = "" : WriteLog(Err, strFunc & IIf(strFunc <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(strFunc <> "", ")", ""), "")
            MsgBox("Veriler güncellenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", vbInformation + vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
        Else
            ' Every cell is rewritten from the controls, not only the changed ones. An empty date
            ' is stored in the grid as "31.12.3000" rather than blank.
            DosyaList.ListObject.Rows(lRow - 1).Cells("sorusturmaNo").Value = txtSoruşturmaNo.Text
            DosyaList.ListObject.Rows(lRow - 1).Cells("sorusturmaBirim").Value = txtSoruşturmaBirim.Text
            DosyaList.ListObject.Rows(lRow - 1).Cells("mahkeme").Value = txtMahkeme.Text
            DosyaList.ListObject.Rows(lRow - 1).Cells("mahkemeNo").Value = txtMahkemeNo.Text
            DosyaList.ListObject.Rows(lRow - 1).Cells("suç").Value = txtSuç.Text
            DosyaList.ListObject.Rows(lRow - 1).Cells("suçtarihi").Value = IIf(ReplaceStr(txtSuçTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim = "", "31.12.3000", txtSuçTarihi.Text)
            DosyaList.ListObject.Rows(lRow - 1).Cells("savcı").Value = txtSavcı.Text
            DosyaList.ListObject.Rows(lRow - 1).Cells("gönderensavcı").Value = txtGönderenSavcı.Text
            DosyaList.ListObject.Rows(lRow - 1).Cells("gorevlendirmeTarihi").Value = IIf(ReplaceStr(txtGörevTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim = "", "31.12.3000", txtGörevTarihi.Text)
            DosyaList.ListObject.Rows(lRow - 1).Cells("ekSureTarihi").Value = IIf(ReplaceStr(txtEkSüreTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim = "", "31.12.3000", txtEkSüreTarihi.Text)
            DosyaList.ListObject.Rows(lRow - 1).Cells("raporTarihi").Value = IIf(ReplaceStr(txtRaporTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim = "", "31.12.3000", txtRaporTarihi.Text)
            DosyaList.ListObject.Rows(lRow - 1).Cells("raporSonuc").Value = txtSonuç.SelectedIndex
            DosyaList.ListObject.Rows(lRow - 1).Cells("notlar").Value = txtNotlar.Text

            DosyaList.ReDraw(lRow)

            ' Baselines are moved to the saved text so that the next call finds no difference.
            ' Each field is compared again here, so this must stay after the UPDATE succeeds.
            If txtSoruşturmaNo.Text <> txtSoruşturmaNo.AccessibleDescription Then
                txtSoruşturmaNo.AccessibleDescription = txtSoruşturmaNo.Text
            End If

            If txtSoruşturmaBirim.Text <> txtSoruşturmaBirim.AccessibleDescription Then
                txtSoruşturmaBirim.AccessibleDescription = txtSoruşturmaBirim.Text
            End If

            If txtMahkeme.Text <> txtMahkeme.AccessibleDescription Then
                txtMahkeme.AccessibleDescription = txtMahkeme.Text
            End If

            If txtMahkemeNo.Text <> txtMahkemeNo.AccessibleDescription Then
                txtMahkemeNo.AccessibleDescription = txtMahkemeNo.Text
            End If

            If txtSuç.Text <> txtSuç.AccessibleDescription Then
                txtSuç.AccessibleDescription = txtSuç.Text
            End If

            If txtSuçTarihi.Text <> txtSuçTarihi.AccessibleDescription Then
                txtSuçTarihi.AccessibleDescription = txtSuçTarihi.Text
            End If

            ' A changed, non-blank savcı is also inserted into Savcılar under the row's tcme after
            ' UpperText, and the combo's list is then rebuilt from that table.
            If txtSavcı.Text <> txtSavcı.AccessibleDescription Then
                txtSavcı.AccessibleDescription = txtSavcı.Text
                If txtSavcı.Text.Trim <> "" Then

                    Using Command As New SQLite.SQLiteCommand
                        Command.Connection = Connection
                        Command.CommandType = CommandType.Text
                        Command.CommandText = "insert into Savcılar (tcme,savcı) values (@tcme,@savci)"
                        Command.Parameters.AddWithValue("@tcme", DosyaList.ListObject.Rows(lRow - 1).Cells("tcme").Value & "")
                        Command.Parameters.AddWithValue("@savci", UpperText(txtSavcı.Text.Trim, False))
                        Command.ExecuteNonQuery()
                    End Using
                End If

                Command = New SQLite.SQLiteCommand
                Command.Connection = Connection
                Command.CommandType = CommandType.Text
                ' Sorts by tcme, then by name with Turkish letters mapped to ASCII, so that for
                ' example "Çelik" sorts among the "C" names instead of after "Z".
                Command.CommandText = "select * from Savcılar where ifnull(savcı,'')<>'' order by tcme, replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(savcı,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u')"
                ' rd is a form-level reader shared with other code, so any open reader is closed
                ' before it is reassigned.
                If Not rd Is Nothing AndAlso Not rd.IsClosed Then rd.Close()

                rd = Command.ExecuteReader

                ' The list is cleared only when rows exist, and a blank first item allows an empty
                ' choice. DoEvents keeps the form responsive, and bCancel can end the loop early,
                ' leaving a partial list.
                If rd.HasRows Then
                    Me.txtSavcı.Items.Clear()
                    Me.txtSavcı.Items.Add("")
                    Do While rd.Read
                        Application.DoEvents()
                        If bCancel Then Exit Do
                        Me.txtSavcı.Items.Add(rd("savcı"))
                    Loop
                End If
                rd.Close()
                Command.Dispose()
            End If

            If txtGönderenSavcı.Text <> txtGönderenSavcı.AccessibleDescription Then
                txtGönderenSavcı.AccessibleDescription = txtGönderenSavcı.Text
            End If

            If txtGörevTarihi.Text <> txtGörevTarihi.AccessibleDescription Then
                txtGörevTarihi.AccessibleDescription = txtGörevTarihi.Text
            End If

            If txtEkSüreTarihi.Text <> txtEkSüreTarihi.AccessibleDescription Then
                txtEkSüreTarihi.AccessibleDescription = txtEkSüreTarihi.Text
            End If

            If txtRaporTarihi.Text <> txtRaporTarihi.AccessibleDescription Then
                txtRaporTarihi.AccessibleDescription = txtRaporTarihi.Text
            End If

            ' GetIstatistik runs while the old baseline is still in place, only when the result
            ' combo changed.
            If txtSonuç.Text <> txtSonuç.AccessibleDescription Then
                GetIstatistik()
                txtSonuç.AccessibleDescription = txtSonuç.Text
            End If

            If txtNotlar.Text <> txtNotlar.AccessibleDescription Then
                txtNotlar.AccessibleDescription = txtNotlar.Text
            End If

            ' The only place the function returns True. Exit Function skips RestoreFields.
            CheckChanges = True

            Exit Function
        End If

' Reached for an invalid row or connection, when nothing changed, or after a failed UPDATE. Every
' control is reset to its baseline.
RestoreFields:
        txtSoruşturmaNo.Text = txtSoruşturmaNo.AccessibleDescription
        txtSoruşturmaBirim.Text = txtSoruşturmaBirim.AccessibleDescription
        txtMahkeme.Text = txtMahkeme.AccessibleDescription
        txtMahkemeNo.Text = txtMahkemeNo.AccessibleDescription
        txtSuç.Text = txtSuç.AccessibleDescription
        txtSuçTarihi.Text = txtSuçTarihi.AccessibleDescription
        txtSavcı.Text = txtSavcı.AccessibleDescription
        txtGönderenSavcı.Text = txtGönderenSavcı.AccessibleDescription
        txtGörevTarihi.Text = txtGörevTarihi.AccessibleDescription
        txtEkSüreTarihi.Text = txtEkSüreTarihi.AccessibleDescription
        txtRaporTarihi.Text = txtRaporTarihi.AccessibleDescription
        txtSonuç.Text = txtSonuç.AccessibleDescription
        txtNotlar.Text = txtNotlar.AccessibleDescription

        CheckChanges = False

    End Function

    ''' <summary>
    ''' OldRow and lRow are 1-based grid rows.
    ''' </summary>
    Private Sub DosyaList_SelectionChange(OldRow As Long, lRow As Long) Handles DosyaList.SelectionChange
        On Error Resume Next
        DosyaList(OldRow).Refresh()
        DosyaList(lRow).Refresh()

        ' Saves the previously active row, tracked by ActiveDosyaRow rather than OldRow. It must
        ' run before FillText and the ActiveDosyaRow assignment below. The result is ignored.
        Call CheckChanges(ActiveDosyaRow)

        ' Update buttons are enabled only when the row's dosyaDurumu, upper-cased and trimmed, is
        ' "AÇIK" and isConnected is true.
        Dim OKStr = UCase(DosyaList.ListObject.Rows(lRow - 1).Cells("dosyaDurumu").Value.ToString)
        If OKStr.ToString.Trim = "AÇIK" Then
            btnTümGüncelle.Enabled = isConnected
        Else
            btnTümGüncelle.Enabled = False
        End If

        btnTalepGüncelle.Enabled = btnTümGüncelle.Enabled
        btnEvrakGüncelle.Enabled = btnTümGüncelle.Enabled

        FillText(lRow)

        ActiveDosyaRow = lRow

        AddTarafData(DosyaList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString)

        ' Genel.Tag, like Evraklar.Tag and Talep.Tag below, records the row whose data the tab
        ' holds, so reloads can be skipped for the same row.
        Genel.Tag = lRow

        ' f is set when any party row has a blank bilgi. Rows that have bilgi but lack baba, ana,
        ' doğumyeri or doğumtarihi are passed by index to SaveAnaBabaDoğum.
        Dim f = False
        If TarafList.ListObject.Rows.Count > 0 Then
            For i As Integer = 0 To TarafList.ListObject.Rows.Count - 1
                If TarafList.ListObject.Rows(i).Cells("bilgi").Value.ToString.Trim = "" Then
                    f = True
                ElseIf TarafList.ListObject.Rows(i).Cells("baba").Value.ToString.Trim = "" Or TarafList.ListObject.Rows(i).Cells("ana").Value.ToString.Trim = "" Or TarafList.ListObject.Rows(i).Cells("doğumyeri").Value.ToString.Trim = "" Or TarafList.ListObject.Rows(i).Cells("doğumtarihi").Value.ToString.Trim = "" Then
                    Call SaveAnaBabaDoğum(DosyaList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString, i, TarafList.ListObject.Rows(i).Cells("bilgi").Value.ToString.Trim, True)
                End If
            Next i
        End If

        ' Evrak data is reloaded for a new row in two cases. The first is when the Evraklar tab is
        ' showing. The second is when IsI and isConnected hold and the row looks incomplete: a
        ' blank bilgi was found, savcı or suç is empty, or both mahkeme and gönderensavcı are
        ' empty. FillText then runs again after the reload.
        If (TabDetay.SelectedTab.Name = "Evraklar" And Val(Evraklar.Tag.ToString) <> lRow) Or (Val(Evraklar.Tag.ToString) <> lRow And IsI And isConnected And (f = True Or DosyaList.ListObject.Rows(lRow - 1).Cells("savcı").Value.ToString = "" Or (DosyaList.ListObject.Rows(lRow - 1).Cells("mahkeme").Value.ToString = "" And DosyaList.ListObject.Rows(lRow - 1).Cells("gönderensavcı").Value.ToString = "") Or DosyaList.ListObject.Rows(lRow - 1).Cells("suç").Value.ToString = "")) Then
            AddEvrakData(DosyaList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString)
            FillText(lRow)

            Evraklar.Tag = lRow
        End If

        ' Talep data is loaded only while its tab is showing, and only once per row.
        If TabDetay.SelectedTab.Name = "Talep" And Val(Talep.Tag.ToString) <> lRow Then
            AddTalepData(DosyaList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString)
            Talep.Tag = lRow
        End If

        ' Selects the first party row and calls its handler directly, since setting SelectedRow
        ' alone is not relied on to raise it.
        TarafList.SelectedRow = 1
        Call TarafList_SelectionChange(0, 1)

        ' With no party rows, the full update handler is run with Nothing for sender and
        ' arguments.
        If TarafList.Rows <= 0 Then Call BtnTümGüncelle_Click(Nothing, Nothing)

    End Sub

End Class
