' Refreshes the party and request records of one file in the local SQLite database from data
' fetched over the web. Both methods follow the same path: mark the form busy and pause its
' timers, find the file's row in DosyaList, require its status to be "AÇIK", call GetDataFromWeb,
' turn the shared ResponseTxt into "~"-separated rows with JSonToCSV, then insert each row and
' fall back to an update when the insert raises an error. At exitsub they reset the cancel flag
' and button caption, may reload the shown grid, then clear OnProcess and restart the paused
' timers.
Imports System.Data.SQLite
Imports System.Web
Imports Elreto.MainModule
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome

Partial Public Class MainFrm
    Inherits Form

#Region "Variables"

#Region "Form Variables"

#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' gListing decides whether the party grid is reloaded after a successful write.
    ''' </summary>
    Private Sub GüncelleTaraf(gTC As String, gDosyaID As String, Optional gListing As Boolean = True)
        ' Failing statements are skipped rather than thrown, so each database step checks
        ' Err.Number itself to choose between insert, update and error message.
        On Error Resume Next

        Dim IsUpdated As Boolean = False

        OnProcess = True
        ' StopTimers hands back the timers it stopped so StartTimers can restart exactly those at
        ' the end.
        Dim gTimers = StopTimers()

        bCancelLoad = False
        ' While the method runs, the update button acts as a cancel button; exitsub restores its
        ' caption.
        btnGüncelle.Text = "İptal"

        ' Declared as Object so it can hold the -1 sentinel; it stays -1 when no row matches both
        ' tcme and dosyaId.
        Dim iListing As Object = -1

        If Not isConnected Or Not IsI Then
            GoTo exitsub
        End If

        For iTotalRow As Integer = 0 To DosyaList.ListObject.Rows.Count - 1
            ' DoEvents keeps the form responsive during the scan and lets a cancel click set
            ' bCancel, which is checked on every row.
            Application.DoEvents()
            If bCancel Or CancelSelectedIndex Then GoTo exitsub

            ' Convert.ToString turns an empty cell into an empty string, so a blank cell simply
            ' fails the match.
            If Convert.ToString(DosyaList.ListObject.Rows(iTotalRow).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(iTotalRow).Cells("dosyaId").Value) = gDosyaID Then
                iListing = iTotalRow
                Exit For
            End If
        Next

        If iListing < 0 Then GoTo exitsub

        ' Only files whose status upper-cases to "AÇIK" are refreshed; any other status leaves the
        ' database untouched.
        Dim aDosyaDurumu = UCase(DosyaList.ListObject.Rows(iListing).Cells("dosyaDurumu").Value)
        If aDosyaDurumu <> "AÇIK" Then GoTo exitsub

        GetDataFromWeb(GetDataType.DosyaTaraflari, gDosyaID, "", "")

        ' "NODATA" and "CANCEL" are marker replies in ResponseTxt that end the refresh without
        ' writing.
        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo exitsub
        If bCancelLoad Then GoTo exitsub

        Dim DosyaStatistikVeriRows() As String = Nothing
        DosyaStatistikVeriRows = JSonToCSV(ResponseTxt, "~").Split(vbNewLine)
        ' The loop starts at 1, so the first converted row is never stored.
        For index As Integer = 1 To DosyaStatistikVeriRows.GetUpperBound(0)

            Dim ilkKisiKurumNo As String = ""
            ' Fields are read by position: 0 initial number, 1 current number, 2 and 4 identity
            ' numbers, 5 full name, 6 role, 7 kind; field 3 is not read.
            ilkKisiKurumNo = DosyaStatistikVeriRows(index).Split("~")(0).Trim

            Dim guncelKisiKurumNo As String = ""
            guncelKisiKurumNo = DosyaStatistikVeriRows(index).Split("~")(1).Trim
            Dim tcNo As String = ""
            tcNo = DosyaStatistikVeriRows(index).Split("~")(2).Trim
            Dim tcNoKurum As String = ""
            tcNoKurum = DosyaStatistikVeriRows(index).Split("~")(4).Trim
            Dim adiSoyadi As String = ""
            adiSoyadi = DosyaStatistikVeriRows(index).Split("~")(5).Trim
            Dim adi As String = ""
            Dim soyadi As String = ""
            ' Scans backwards for the last space to split the name: "Ali Veli Kaya" finds the
            ' space at position 9, giving adi "Ali Veli" and soyadi "Kaya". A name without a space
            ' leaves both empty.
            For i As Integer = adiSoyadi.ToString.Length To 1 Step -1
                If Mid(adiSoyadi, i, 1) = " " Then
                    adi = ""
                    adi = Strings.Left(adiSoyadi, i).Trim
                    soyadi = ""
                    soyadi = Mid(adiSoyadi, i).Trim
                    Exit For
                End If
            Next

            Dim tarafAdi As String = ""
            tarafAdi = adi
            Dim tarafSoyadi As String = ""
            tarafSoyadi = soyadi
            Dim kisiKurumAdi As String = ""
            kisiKurumAdi = adiSoyadi

            Dim tarafSifati As String = ""
            tarafSifati = DosyaStatistikVeriRows(index).Split("~")(6).Trim
            Dim kisiMiKurumMu As String = ""
            kisiMiKurumMu = DosyaStatistikVeriRows(index).Split("~")(7).Trim

            ' Rows without a current number or a surname (a single-word name) are skipped
            ' entirely.
            If guncelKisiKurumNo <> "" And tarafSoyadi <> "" Then

                Dim tmpCommand As New SQLite.SQLiteCommand
                tmpCommand.Connection = Connection
                tmpCommand.CommandType = CommandType.Text
                ' A fresh command per row keeps parameters from piling up across rows; the
                ' form-level Command then points at it.
                Command = tmpCommand

                Command.CommandText = "insert into Taraf (tcme, ilkKisiKurumNo, guncelKisiKurumNo, dosyaId, tcNo, adi, soyadi, kisiKurumAdi, tarafSifati, kisiMiKurumMu) values (@tcme, @ilkKisiKurumNo, @guncelKisiKurumNo, @dosyaId, @tcNoKurum, @adi, @soyadi, @kisiKurumAdi, @tarafSifati, @kisiMiKurumMu)"
                Command.Parameters.AddWithValue("@tcme", gTC)
                Command.Parameters.AddWithValue("@dosyaId", gDosyaID)
                Command.Parameters.AddWithValue("@ilkKisiKurumNo", ilkKisiKurumNo)
                Command.Parameters.AddWithValue("@guncelKisiKurumNo", guncelKisiKurumNo)
                Command.Parameters.AddWithValue("@tcNo", tcNo)
                Command.Parameters.AddWithValue("@tcNoKurum", tcNoKurum)
                Command.Parameters.AddWithValue("@adi", tarafAdi)
                Command.Parameters.AddWithValue("@soyadi", tarafSoyadi)
                Command.Parameters.AddWithValue("@kisiKurumAdi", kisiKurumAdi)
                Command.Parameters.AddWithValue("@tarafSifati", tarafSifati)
                Command.Parameters.AddWithValue("@kisiMiKurumMu", kisiMiKurumMu)
                ' Clearing first makes Err.Number reflect only this ExecuteNonQuery.
                Err.Clear()
                Dim lngRowsAffected = Command.ExecuteNonQuery()

                ' Any insert error is logged and treated as the row already existing, so the same
                ' parameters are reused for an update keyed on tcme, dosyaId and
                ' guncelKisiKurumNo.
                If Err.Number <> 0 Then

                    Dim tmpMod As String = ""
                    WriteLog(Err, tmpMod & IIf(tmpMod <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(tmpMod <> "", ")", ""), "")
                    Command.CommandText = "update Taraf set ilkKisiKurumNo=@ilkKisiKurumNo, tcNo=@tcNoKurum, adi=@adi, soyadi=@soyadi, kisiKurumAdi=@kisiKurumAdi, tarafSifati=@tarafSifati, kisiMiKurumMu=@kisiMiKurumMu where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                    Err.Clear()
                    lngRowsAffected = Command.ExecuteNonQuery()

                    If Err.Number <> 0 Then

                        tmpMod = ""
                        WriteLog(Err, tmpMod & IIf(tmpMod <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(tmpMod <> "", ")", ""), "")
                        ' If the update also fails the user is told, but the loop carries on with
                        ' the next row.
                        MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")

                    Else
                        IsUpdated = True
                    End If
                Else

                    IsUpdated = True
                End If

                Command.Dispose()

            End If

        Next

' Reached both on early exits and after all rows, so the caption and cancel flag are always reset.
exitsub:
        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"

        ' When bCancel is set the method returns here, before the grid reload, the OnProcess reset
        ' and the timer restart.
        If bCancel Then Exit Sub

        ' SelectedRow is used one-based, hence the -1; the grid reloads only if something was
        ' written and the selected file is still the refreshed one.
        If IsUpdated And gListing And DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim = gDosyaID Then

            AddTarafData(gTC, gDosyaID)

        End If

        OnProcess = False
        StartTimers(gTimers)

    End Sub

    ''' <summary>
    ''' Same flow as GüncelleTaraf, but for the file's requests, stored in the Talep table.
    ''' </summary>
    Private Sub GüncelleTalep(gTC As String, gDosyaID As String, Optional gListing As Boolean = True)
        On Error Resume Next

        Dim IsUpdated As Boolean = False

        OnProcess = True
        Dim gTimers = StopTimers()

        bCancelLoad = False
        btnGüncelle.Text = "İptal"

        If Not isConnected Or Not IsI Then
            GoTo exitsub
        End If

        Dim iListing As Object = -1

        For iTotalRow As Integer = 0 To DosyaList.ListObject.Rows.Count - 1
            Application.DoEvents()
            If bCancel Or CancelSelectedIndex Then GoTo exitsub

            If Convert.ToString(DosyaList.ListObject.Rows(iTotalRow).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(iTotalRow).Cells("dosyaId").Value) = gDosyaID Then
                iListing = iTotalRow
                Exit For
            End If
        Next

        If iListing < 0 Then GoTo exitsub

        Dim aDosyaDurumu = UCase(DosyaList.ListObject.Rows(iListing).Cells("dosyaDurumu").Value)
        If aDosyaDurumu <> "AÇIK" Then GoTo exitsub

        GetDataFromWeb(GetDataType.DosyaTalepleri, gDosyaID, "", "")

        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo exitsub
        If bCancelLoad Then GoTo exitsub

        Dim DosyaStatistikVeriRows() As String = Nothing
        DosyaStatistikVeriRows = JSonToCSV(ResponseTxt, "~").Split(vbNewLine)
        For index As Integer = 1 To DosyaStatistikVeriRows.GetUpperBound(0)

            Dim ggEvrakId As String = ""
            Dim talepevrak As String = ""

            ' Packs fields 6, 5, 0, 3, 7 and 4 into "key=value" pairs joined by "<^>", e.g.
            ' "talepSonuc=A<^>talepTuru=B<^>…<^>havaleEdildi=false"; havaleEdildi is always
            ' written as false.
            talepevrak = "talepSonuc=" & DosyaStatistikVeriRows(index).Split("~")(6).Trim
            talepevrak &= "<^>" & "talepTuru=" & DosyaStatistikVeriRows(index).Split("~")(5).Trim
            talepevrak &= "<^>" & "uzlastirmaPortaldaGozukecekNot=" & DosyaStatistikVeriRows(index).Split("~")(0).Trim
            talepevrak &= "<^>" & "ggEvrakId=" & DosyaStatistikVeriRows(index).Split("~")(3).Trim
            ggEvrakId = DosyaStatistikVeriRows(index).Split("~")(3).Trim
            talepevrak &= "<^>" & "islemTuru=" & DosyaStatistikVeriRows(index).Split("~")(7).Trim
            talepevrak &= "<^>" & "ekSure=" & DosyaStatistikVeriRows(index).Split("~")(4).Trim
            talepevrak &= "<^>" & "havaleEdildi=false"

            ' talepevrak always has content by now, so only an empty ggEvrakId skips the row.
            If talepevrak <> "" And ggEvrakId <> "" Then

                Dim tmpCommand As New SQLite.SQLiteCommand
                tmpCommand.Connection = Connection
                tmpCommand.CommandType = CommandType.Text
                Command = tmpCommand

                Command.CommandText = "insert into Talep (tcme, dosyaId, talepevrak, ggEvrakId) values (@tcme, @dosyaId, @talepevrak, @ggEvrakId)"
                Command.Parameters.AddWithValue("@tcme", gTC)
                Command.Parameters.AddWithValue("@dosyaId", gDosyaID)
                ' Apostrophes are stored as "<apos>", so readers of talepevrak must reverse this
                ' replacement.
                Command.Parameters.AddWithValue("@talepevrak", ReplaceStr(talepevrak, "'", "<apos>", 1, -1, CompareMethod.Text))
                Command.Parameters.AddWithValue("@ggEvrakId", ggEvrakId)
                Err.Clear()
                Dim lngRowsAffected = Command.ExecuteNonQuery()

                If Err.Number <> 0 Then

                    Dim tmpMod As String = ""
                    WriteLog(Err, tmpMod & IIf(tmpMod <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(tmpMod <> "", ")", ""), "")
                    ' The fallback update rewrites only talepevrak, matching on tcme, dosyaId and
                    ' ggEvrakId.
                    Command.CommandText = "update Talep set talepevrak=@talepevrak where tcme=@tcme and dosyaId=@dosyaId and ggEvrakId=@ggEvrakId"
                    Err.Clear()
                    lngRowsAffected = Command.ExecuteNonQuery()

                    If Err.Number <> 0 Then

                        tmpMod = ""
                        WriteLog(Err, tmpMod & IIf(tmpMod <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(tmpMod <> "", ")", ""), "")
                        MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")

                    Else
                        IsUpdated = True
                    End If
                Else

                    IsUpdated = True
                End If

                Command.Dispose()

            End If

        Next

exitsub:
        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"

        If bCancel Then Exit Sub

        ' Unlike the party refresh, the reload does not check which file is selected in the grid.
        If IsUpdated And gListing Then

            AddTalepData(gTC, gDosyaID)

        End If

        OnProcess = False
        StartTimers(gTimers)

    End Sub

#End Region

End Class
