' Refreshes the stored document data for one case. GüncelleEvrak finds the DosyaList row that
' matches a TC and dosya ID, fetches that case's documents with GetDataFromWeb into ResponseTxt,
' and pulls sender and file numbers out of the parsed text by scanning backward. It then writes
' them to the SQLite Dosya table and copies the same values into the grid row and the detail text
' boxes. The state returned by StopTimers is handed back to StartTimers at the QF exit, and
' bCancel and bCancelLoad are polled throughout so the user can abort. GetNodeTag is an
' independent helper that turns a tag string's attributes into display text.
Imports System.Data.SQLite
Imports System.Reflection

Partial Public Class MainFrm

    Inherits System.Windows.Forms.Form

#Region " Form Values "

#End Region

    Private Sub GüncelleEvrak(ByVal gTC As String, ByVal gDosyaID As String, Optional ByVal gListing As Boolean = True)

        ' Errors never stop the method, so the Err.Clear and Err.Number pair around
        ' ExecuteNonQuery is the only place where a failure changes the flow.
        On Error Resume Next

        Dim sSS As Object = StopTimers()

        Dim tI As Object
        Dim i As Integer

        OnProcess = True

        bCancelLoad = False
        ' The caption stays "İptal" while work runs and goes back to "Güncelle" at QF.
        btnGüncelle.Text = "İptal"

        Dim IsAdd As Boolean = False

        If Not isConnected Or Not IsI Then

            GoTo QF
        End If

        ' -1 means "not found"; the loop keeps the first row whose tcme and dosyaId both match.
        tI = -1

        For i = 0 To DosyaList.ListObject.Rows.Count - 1
            ' DoEvents keeps the form responsive, so a cancel click can set bCancel or
            ' CancelSelectedIndex during the scan.
            Application.DoEvents()
            If bCancel = True Or CancelSelectedIndex = True Then GoTo QF

            If (Convert.ToString(DosyaList.ListObject.Rows(i).Cells("tcme").Value) = gTC) And (Convert.ToString(DosyaList.ListObject.Rows(i).Cells("dosyaId").Value) = gDosyaID) Then
                tI = i
                Exit For
            End If
        Next

        If tI < 0 Then GoTo QF

        ' Only rows whose dosyaDurumu is "AÇIK" (compared case-insensitively through UCase) are
        ' fetched.
        If UCase(DosyaList.ListObject.Rows(tI).Cells("dosyaDurumu").Value) <> "AÇIK" Then GoTo QF
        GetDataFromWeb(GetDataType.DosyaEvrak, gDosyaID, "", "")
        ' A NODATA or CANCEL reply ends the method through QF without writing anything.
        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo QF
        If bCancelLoad = True Then GoTo QF
        ResponseTxt = JSonParse(ResponseTxt)
        Dim dSor As Object = ""
        Dim evrakId As Object = ""
        Dim dosyaId As Object = ""

        Dim tSuç As Object

        tSuç = ""

        Dim t1, ti1, ti2, ti3 As Object

        t1 = ResponseTxt
        ' When the reply holds a referral document, the code finds that entry and scans backward
        ' to the nearest earlier gonderenSayi, gonderenDosyaNo and gonderenYerKisi keys. Each
        ' value runs to the next line feed, with the `",` sequence and then any remaining quotes
        ' removed. For example, the line `"gonderenDosyaNo": "ABC/15",` yields ABC/15.
        If InStr(1, t1, """tur"":", vbTextCompare) > 0 And (InStr(1, t1, "Uzlastirma Bürosuna Gönderme Karari", vbTextCompare) > 0 Or InStr(1, t1, "Mahkemeden Gelen Uzlastirma Talebi", vbTextCompare) > 0) Then 'gönderenSayi','gonderenDosyaNo','gonderenYerKisi'
            ti1 = 0
            ti1 = InStr(1, t1, """tur"":""Uzlastirma Bürosuna Gönderme Karari", vbTextCompare)
            ' If the first document type is not found after "tur":, the second is tried. If
            ' neither matches, ti1 stays 0, the backward loops never run and the three fields stay
            ' empty.
            If ti1 <= 0 Then
                ti1 = 0
                ti1 = InStr(1, t1, """tur"":""Mahkemeden Gelen Uzlastirma Talebi", vbTextCompare)
            End If
            For ti3 = ti1 To 1 Step -1
                If StrComp(Mid(t1, ti3, 15), """gonderenSayi"":", vbTextCompare) = 0 Then
                    tSuç = Replace(Replace(Mid(t1, ti3 + 15, (InStr(ti3 + 15, t1, vbLf) - (ti3 + 15))), """,", ""), """", "").Trim
                    Exit For
                End If
            Next
            For ti3 = ti1 To 1 Step -1
                If StrComp(Mid(t1, ti3, 18), """gonderenDosyaNo"":", vbTextCompare) = 0 Then
                    dosyaId = Replace(Replace(Mid(t1, ti3 + 18, (InStr(ti3 + 18, t1, vbLf) - (ti3 + 18))), """,", ""), """", "").Trim
                    Exit For
                End If
            Next
            For ti3 = ti1 To 1 Step -1
                If StrComp(Mid(t1, ti3, 18), """gonderenYerKisi"":", vbTextCompare) = 0 Then
                    dSor = Replace(Replace(Mid(t1, ti3 + 18, (InStr(ti3 + 18, t1, vbLf) - (ti3 + 18))), """,", ""), """", "").Trim
                    Exit For
                End If
            Next
        End If
        ' The nearest "dosyaId" key before the assignment record becomes evrakId.
        If InStr(1, t1, """tur"":", vbTextCompare) > 0 And InStr(1, t1, "Uzlaştırmacı Görevlendirme-Teslim Tutanağı", vbTextCompare) > 0 Then '"dosyaId":"123456742-0",
            ti2 = 0
            ti2 = InStr(1, t1, """tur"":""Uzlaştırmacı Görevlendirme-Teslim Tutanağı", vbTextCompare)
            For ti3 = ti2 To 1 Step -1
                If StrComp(Mid(t1, ti3, 10), """dosyaId"":", vbTextCompare) = 0 Then
                    evrakId = Replace(Replace(Mid(t1, ti3 + 10, (InStr(ti3 + 10, t1, vbLf) - (ti3 + 10))), """,", ""), """", "").Trim
                    Exit For
                End If
            Next
        End If
        ' gonderenSayi (held in tSuç) takes precedence over gonderenDosyaNo. If both are empty, no
        ' file number is written.
        Dim sDosyaId As Object = ""
        If dosyaId <> "" And tSuç <> "" Then
            sDosyaId = tSuç
        ElseIf dosyaId <> "" And tSuç = "" Then
            sDosyaId = dosyaId
        ElseIf dosyaId = "" And tSuç <> "" Then
            sDosyaId = tSuç
        End If
        ' If no assignment record was found, the case's own dosya ID is stored as evrakQueryId.
        If evrakId.trim = "" Then evrakId = gDosyaID

        ' The SET list grows only for the values that were found. If dSor contains "mahkeme" (any
        ' case), they go to mahkemeNo and mahkeme; otherwise they go to sorusturmaNo and
        ' sorusturmaBirim. For example, "X Asliye Ceza Mahkemesi" routes to the court columns.
        Command = New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Dosya set evrakQueryId=@evrakQueryId, evrakResponse=@evrakResponse" & IIf(sDosyaId <> "", IIf(InStr(1, dSor, "mahkeme", vbTextCompare) <= 0, ", sorusturmaNo=@dosyaNo", ", mahkemeNo=@dosyaNo"), "") & IIf(dSor <> "", IIf(InStr(1, dSor, "mahkeme", vbTextCompare) <= 0, ", sorusturmaBirim=@birim", ", mahkeme=@birim"), "") & " where tcme=@tcme and dosyaId=@dosyaId"}
        Command.Parameters.AddWithValue("@evrakQueryId", evrakId)
        ' Apostrophes are stored as <apos>, and the grid cell below uses the same encoding.
        Command.Parameters.AddWithValue("@evrakResponse", ReplaceStr(ResponseTxt, "'", "<apos>", 1, -1, vbTextCompare))
        If sDosyaId <> "" Then Command.Parameters.AddWithValue("@dosyaNo", sDosyaId)
        If dSor <> "" Then Command.Parameters.AddWithValue("@birim", dSor)
        Command.Parameters.AddWithValue("@tcme", gTC)
        Command.Parameters.AddWithValue("@dosyaId", gDosyaID)

        ' Clearing Err first ensures Err.Number reflects only this ExecuteNonQuery.
        Err.Clear()

        Command.ExecuteNonQuery()

        If Err.Number = 0 Then

            ' Only after a successful update is the matching grid row given the same values, using
            ' the same column routing as the SQL.
            For i = 0 To DosyaList.ListObject.Rows.Count - 1
                Application.DoEvents()
                If bCancel = True Then
                    Command.Dispose()
                    Exit Sub
                End If
                If bCancelLoad = True Then GoTo QF
                If Convert.ToString(DosyaList.ListObject.Rows(i).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(i).Cells("dosyaId").Value) = gDosyaID Then
                    DosyaList.ListObject.Rows(i).Cells("evrakResponse").Value = ReplaceStr(ResponseTxt, "'", "<apos>", 1, -1, vbTextCompare)
                    DosyaList.ListObject.Rows(i).Cells("evrakQueryId").Value = evrakId
                    If sDosyaId <> "" Then
                        If InStr(1, dSor, "mahkeme", vbTextCompare) <= 0 Then
                            DosyaList.ListObject.Rows(i).Cells("sorusturmaNo").Value = sDosyaId
                        Else
                            DosyaList.ListObject.Rows(i).Cells("mahkemeNo").Value = sDosyaId
                        End If
                    End If
                    If dSor <> "" Then
                        If InStr(1, dSor, "mahkeme", vbTextCompare) <= 0 Then
                            DosyaList.ListObject.Rows(i).Cells("sorusturmaBirim").Value = dSor
                        Else
                            DosyaList.ListObject.Rows(i).Cells("mahkeme").Value = dSor
                        End If
                    End If
                    ' DosyaList is indexed from 1 here and through SelectedRow, while
                    ' ListObject.Rows is indexed from 0, hence the offsets.
                    DosyaList(i + 1).Refresh()
                    ' The detail text boxes are refreshed only when the updated row is the one
                    ' currently selected.
                    If Convert.ToString(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value) = gDosyaID Then
                        txtSoruşturmaNo.Text = DosyaList.ListObject.Rows(i).Cells("sorusturmaNo").Value.ToString
                        txtSoruşturmaBirim.Text = DosyaList.ListObject.Rows(i).Cells("sorusturmaBirim").Value.ToString
                        txtMahkeme.Text = DosyaList.ListObject.Rows(i).Cells("mahkeme").Value.ToString
                        txtMahkemeNo.Text = DosyaList.ListObject.Rows(i).Cells("mahkemeNo").Value.ToString
                        txtSuç.Text = DosyaList.ListObject.Rows(i).Cells("suç").Value.ToString
                        txtSavcı.Text = DosyaList.ListObject.Rows(i).Cells("savcı").Value.ToString
                        txtGönderenSavcı.Text = DosyaList.ListObject.Rows(i).Cells("gönderensavcı").Value.ToString
                    End If
                    ' IsAdd lets AddEvrakData run at QF.
                    IsAdd = True

                    Exit For
                End If
            Next
        Else
            Dim info As Object = ""

            ' info is empty, so the log entry is labelled with just the method name.
            WriteLog(Err, info & IIf(info <> "", "(", "") & MethodInfo.GetCurrentMethod.Name & IIf(info <> "", ")", ""), "")
        End If

        Command.Dispose()
' This is the common exit for the early GoTo jumps and for the normal path. It resets the cancel
' flag and the button, then restores the timers.
QF:

        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"

        If bCancel Then Exit Sub

        ' Document data is added to the listing only after a row was updated and when gListing is
        ' True, which is the default.
        If IsAdd And gListing Then
            AddEvrakData(gTC, gDosyaID)
        End If

        OnProcess = False

        StartTimers(sSS)

    End Sub

    ''' <summary>
    ''' Builds display text from a tag string. The ana_evrak_id value runs up to the next space, the
    ''' evrak_id value runs up to "&gt;", and the title text runs up to "ce=", with &lt;div&gt;
    ''' removed and &lt;/div&gt; turned into line breaks. For example, `&lt;a ana_evrak_id="12"
    ''' evrak_id="34"&gt;` gives "Ana Evrak ID: 12" and "Evrak ID: 34" on two lines. Blank input
    ''' returns "".
    ''' </summary>
    Private Function GetNodeTag(ByVal iTag As String) As String
        On Error Resume Next

        GetNodeTag = ""

        If iTag.ToString.Trim = "" Then Exit Function

        Dim t1 As Object = ""

        t1 = iTag

        If t1 = "" Then Exit Function

        Dim DosyaId As Object

        DosyaId = ""
        Dim t2, c1, c2, c3 As Object

        c2 = ""
        t2 = InStr(1, t1, "ana_evrak_id=", vbTextCompare)

        If t2 > 0 Then
            ' If no space follows the value, c2 stays empty.
            c1 = InStr(t2 + 13, t1, " ", vbTextCompare)
            If c1 > 0 Then
                c2 = ReplaceStr(Mid(t1, t2 + 13, c1 - (t2 + 13)), """", "", 1, -1, vbTextCompare).Trim
            End If
        End If

        c3 = ""
        ' The leading space keeps this search from matching inside "ana_evrak_id=".
        t2 = InStr(1, t1, " evrak_id=", vbTextCompare)
        If t2 > 0 Then
            c1 = InStr(t2 + 10, t1, ">", vbTextCompare)
            If c1 > 0 Then
                c3 = ReplaceStr(Mid(t1, t2 + 10, c1 - (t2 + 10)), """", "", 1, -1, vbTextCompare).Trim
            End If
        End If

        t2 = InStr(1, t1, "title=", vbTextCompare)

        If t2 > 0 Then
            c1 = InStr(t2 + 6, t1, "ce=", vbTextCompare)
            If c1 > 0 Then
                ' The trimmed title text comes directly before the ID labels. If there is no title
                ' or no "ce=", only the two labels are returned.
                DosyaId = ReplaceStr(ReplaceStr(ReplaceStr(Mid(t1, t2 + 6, c1 - (t2 + 6)), """", "", 1, -1, vbTextCompare), "<div>", "", 1, -1, vbTextCompare), "</div>", vbNewLine, 1, -1, vbTextCompare).Trim + "Ana Evrak ID: " + c2 + vbNewLine + "Evrak ID: " + c3
            Else
                DosyaId = "Ana Evrak ID: " + c2 + vbNewLine + "Evrak ID: " + c3
            End If
        Else
            DosyaId = "Ana Evrak ID: " + c2 + vbNewLine + "Evrak ID: " + c3
        End If

        GetNodeTag = DosyaId

    End Function

End Class
