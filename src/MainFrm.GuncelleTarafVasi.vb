' Refreshes the vasi column of one party row in the local SQLite Taraf table from web data. The
' method finds the matching DosyaList row by tcme and dosyaId. Only when that file's dosyaDurumu
' reads AÇIK does it ask GetDataFromWeb for TarafVasi data, which arrives in the shared
' ResponseTxt. A NODATA reply clears the column. Otherwise the tagged lines are read into nine
' values, joined with "<#>" and written back. Timers are stopped first and restored at Bitir. If
' the write succeeds and the same file is still selected, AddTarafData reloads the shown party
' data.
Imports Elreto.MainModule
Imports System.Data.SQLite

Partial Public Class MainFrm
    ''' <summary>
    ''' gTC, gDosyaID and gGuncelKisiKurumNo together pick the single Taraf row to update. Passing
    ''' gListing as False keeps the database write but skips the AddTarafData reload at the end.
    ''' </summary>
    Private Sub GüncelleTarafVasi(gTC As String, gDosyaID As String, gGuncelKisiKurumNo As String, Optional gListing As Boolean = True)
        ' Because of this, any failing statement is skipped and execution continues. The Err.Clear
        ' and Err.Number pairs around each ExecuteNonQuery are how a failed SQL update is detected
        ' and leaves sonuc False.
        On Error Resume Next
        Dim vasi, vasiAdiSoyadi, vasiUnvanlari, dosyaNo, ilgilisiAdiSoyadi, ilgilisiTcKimlikNo, kararNo, kararTarihi, vesayetBaslamaTarihi As String
        Dim gGun, gAy, gYil, gSaat, gDakika, gSaniye As String
        Dim sonuc As Boolean = False
        Dim gHavaleIndex As Integer = -1
        Dim gStr As String = ""
        Dim gLine As String = ""
        Dim OnProcess_Old As Object
        ' StopTimers returns the previous timer state, kept in OnProcess_Old so StartTimers can
        ' restore exactly that state at Bitir.
        OnProcess = True
        OnProcess_Old = StopTimers()
        MainModule.bCancelLoad = False
        ' The caption reads İptal while work runs and is set back to Güncelle at Bitir.
        btnGüncelle.Text = "İptal"
        ' With no connection or IsI False, nothing is fetched and sonuc stays False, so Bitir does
        ' no reload.
        If isConnected = False Or IsI = False Then
            GoTo Bitir
        End If

        ' Linear scan that stops at the first row matching both tcme and dosyaId. DoEvents lets a
        ' click set bCancel or CancelSelectedIndex mid-scan. gHavaleIndex stays -1 when nothing
        ' matches or the scan is cancelled, and then the database is left untouched.
        For i As Integer = 0 To DosyaList.ListObject.Rows.Count - 1
            Application.DoEvents()
            If bCancel Or CancelSelectedIndex Then
                Exit For
            End If

            If Convert.ToString(DosyaList.ListObject.Rows(i).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(i).Cells("dosyaId").Value) = gDosyaID Then
                gHavaleIndex = i
                Exit For
            End If
        Next

        If gHavaleIndex >= 0 Then
            ' The status is upper-cased before comparison, and only open files are refreshed from
            ' the web.
            If UCase(DosyaList.ListObject.Rows(gHavaleIndex).Cells("dosyaDurumu").Value) = "AÇIK" Then
                GetDataFromWeb(GetDataType.TarafVasi, gDosyaID, gGuncelKisiKurumNo, "")
                ' NODATA empties the stored vasi for this party. sonuc becomes True if the update
                ' ran without error, so the listing is still reloaded.
                If ResponseTxt.ToString.Trim = "NODATA" Then
                    Command = New SQLiteCommand()
                    Command.Connection = Connection
                    Command.CommandType = CommandType.Text
                    Command.CommandText = "update Taraf set vasi='' where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                    Command.Parameters.AddWithValue("@tcme", gTC)
                    Command.Parameters.AddWithValue("@dosyaId", gDosyaID)
                    Command.Parameters.AddWithValue("@guncelKisiKurumNo", gGuncelKisiKurumNo)
                    Err.Clear()
                    Command.ExecuteNonQuery()
                    If Err.Number = 0 Then
                        sonuc = True
                    End If

                    Command.Dispose()
                End If

                ' CANCEL ends here with the row unchanged and sonuc False. NODATA was already
                ' written above.
                If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then
                    GoTo Bitir
                End If

                If bCancelLoad = True Then
                    GoTo Bitir
                End If

                Dim gSatirlar() As String = Nothing
                ' The response is turned into "~"-separated text and split on carriage returns.
                ' The loop starts at index 1, so element 0 is never read.
                gSatirlar = JSonToCSV(ResponseTxt, "~").Split(CChar(vbCr))
                Dim gVasiListesi As String = ""
                For gSatir As Integer = 1 To gSatirlar.GetUpperBound(0)
                    Dim gTarih As String = ""
                    ' Field 2 is a date. Ten passes collapse runs of double spaces before CDate
                    ' parses it. Only day, month and year are kept, zero-padded, so day 5 of month
                    ' 3 in 2021 gives "05.03.2021".
                    gTarih = gSatirlar(gSatir).Split("~"c)(2).Trim
                    For ii As Integer = 1 To 10
                        gTarih = ReplaceStr(gTarih, "  ", " ", , , vbTextCompare).Trim
                    Next
                    gGun = CDate(gTarih).Day.ToString.PadLeft(2, "0"c)
                    gAy = CDate(gTarih).Month.ToString.PadLeft(2, "0"c)
                    gYil = CDate(gTarih).Year.ToString
                    gSaat = CDate(gTarih).Hour.ToString.PadLeft(2, "0"c)
                    gDakika = CDate(gTarih).Minute.ToString.PadLeft(2, "0"c)
                    gSaniye = CDate(gTarih).Second.ToString.PadLeft(2, "0"c)
                    gTarih = gGun & "." & gAy & "." & gYil
                    Dim gTarihStr As String = ""
                    gTarihStr = gTarih
                    Dim gAlan1 As String = ""
                    gAlan1 = gSatirlar(gSatir).Split("~"c)(3).Trim
                    Dim gAlan2 As String = ""
                    gAlan2 = gSatirlar(gSatir).Split("~"c)(4).Trim
                    ' Rows whose field 4 is empty are skipped. The others are appended as
                    ' "field4<#>date<#>field3", separated by CRLF.
                    If gAlan2 <> "" Then
                        gVasiListesi = gVasiListesi & IIf(gVasiListesi <> "", vbCrLf, "") & gAlan2 & "<#>" & gTarihStr & "<#>" & gAlan1
                    End If
                Next

                ' All nine values start empty so a tag missing from the response is stored as an
                ' empty field.
                vasi = ""
                vasiAdiSoyadi = ""
                vasiUnvanlari = ""
                dosyaNo = ""
                ilgilisiAdiSoyadi = ""
                ilgilisiTcKimlikNo = ""
                kararNo = ""
                kararTarihi = ""
                vesayetBaslamaTarihi = ""
                Dim gArray() As String = Nothing
                ' This is a second pass over the raw ResponseTxt, split on line feeds. Each line
                ' is expected to carry one tag, and its value is the text between the first ">"
                ' and the first "</".
                gArray = Split(ResponseTxt, vbLf)
                For iii As Integer = 0 To UBound(gArray)
                    Application.DoEvents()
                    If bCancel Then
                        Exit For
                    End If
                    If bCancelLoad = True Then
                        GoTo Bitir
                    End If
                    gLine = gArray(iii)
                    If gLine <> "" Then
                        ' Tags match case-insensitively. The ElseIf chain fills at most one value
                        ' per line, and a later line with the same tag overwrites an earlier one.
                        If InStr(1, gLine, "<TCKimlikNo>", vbTextCompare) > 0 Then
                            gStr = ""
                            ' Example: for "<dosyaNo>2021/15</dosyaNo>", ">" is at 9 and "</" at
                            ' 17. Mid therefore starts at 10 with length 17-9-1 = 7, giving
                            ' "2021/15".
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            vasi = gStr
                        ElseIf InStr(1, gLine, "<adiSoyadi>", vbTextCompare) > 0 Then
                            gStr = ""
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            vasiAdiSoyadi = gStr
                        ElseIf InStr(1, gLine, "<birimAdi>", vbTextCompare) > 0 Then
                            gStr = ""
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            vasiUnvanlari = gStr
                        ElseIf InStr(1, gLine, "<dosyaNo>", vbTextCompare) > 0 Then
                            gStr = ""
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            dosyaNo = gStr
                        ElseIf InStr(1, gLine, "<ilgilisiAdiSoyadi>", vbTextCompare) > 0 Then
                            gStr = ""
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            ilgilisiAdiSoyadi = gStr
                        ElseIf InStr(1, gLine, "<ilgilisiTcKimlikNo>", vbTextCompare) > 0 Then
                            gStr = ""
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            ilgilisiTcKimlikNo = gStr
                        ElseIf InStr(1, gLine, "<kararNo>", vbTextCompare) > 0 Then
                            gStr = ""
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            kararNo = gStr
                        ElseIf InStr(1, gLine, "<kararTarihi>", vbTextCompare) > 0 Then
                            gStr = ""
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            ' "/" and "-" become ".", spaces are collapsed, and the text is cut to
                            ' 19 characters, the length of "dd.MM.yyyy HH:mm:ss". Text that IsDate
                            ' rejects is stored as empty.
                            gStr = ReplaceStr(ReplaceStr(gStr, "/", ".", , , vbTextCompare), "-", ".", , , vbTextCompare)
                            For ii As Integer = 1 To 10
                                gStr = ReplaceStr(gStr, "  ", " ", , , vbTextCompare).Trim
                            Next
                            gStr = Mid(gStr, 1, 19)
                            If Not IsDate(gStr) Then
                                gStr = ""
                            ElseIf Len(gStr) > 10 Then
                                gGun = IIf(CDate(gStr).Day < 10, "0", "") & CDate(gStr).Day.ToString
                                gAy = IIf(CDate(gStr).Month < 10, "0", "") & CDate(gStr).Month.ToString
                                gYil = CDate(gStr).Year.ToString
                                gSaat = IIf(CDate(gStr).Hour < 10, "0", "") & CDate(gStr).Hour.ToString
                                gDakika = IIf(CDate(gStr).Minute < 10, "0", "") & CDate(gStr).Minute.ToString
                                gSaniye = IIf(CDate(gStr).Second < 10, "0", "") & CDate(gStr).Second.ToString
                                gStr = gGun & "." & gAy & "." & gYil & " " & gSaat & ":" & gDakika & ":" & gSaniye
                            Else
                                gGun = IIf(CDate(gStr).Day < 10, "0", "") & CDate(gStr).Day.ToString
                                gAy = IIf(CDate(gStr).Month < 10, "0", "") & CDate(gStr).Month.ToString
                                gYil = CDate(gStr).Year.ToString
                                gStr = gGun & "." & gAy & "." & gYil
                            End If
                            kararTarihi = gStr
                        ElseIf InStr(1, gLine, "<vesayetBaslamaTarihi>", vbTextCompare) > 0 Then
                            gStr = ""
                            gStr = Mid(gLine, InStr(1, gLine, ">", vbTextCompare) + 1, InStr(1, gLine, "</", vbTextCompare) - InStr(1, gLine, ">", vbTextCompare) - 1)
                            gStr = ReplaceStr(ReplaceStr(gStr, "/", ".", , , vbTextCompare), "-", ".", , , vbTextCompare)
                            For ii As Integer = 1 To 10
                                gStr = ReplaceStr(gStr, "  ", " ", , , vbTextCompare).Trim
                            Next
                            gStr = Mid(gStr, 1, 19)
                            If Not IsDate(gStr) Then
                                gStr = ""
                            ElseIf Len(gStr) > 10 Then
                                gGun = IIf(CDate(gStr).Day < 10, "0", "") & CDate(gStr).Day.ToString
                                gAy = IIf(CDate(gStr).Month < 10, "0", "") & CDate(gStr).Month.ToString
                                gYil = CDate(gStr).Year.ToString
                                gSaat = IIf(CDate(gStr).Hour < 10, "0", "") & CDate(gStr).Hour.ToString
                                gDakika = IIf(CDate(gStr).Minute < 10, "0", "") & CDate(gStr).Minute.ToString
                                gSaniye = IIf(CDate(gStr).Second < 10, "0", "") & CDate(gStr).Second.ToString
                                gStr = gGun & "." & gAy & "." & gYil & " " & gSaat & ":" & gDakika & ":" & gSaniye
                            Else
                                gGun = IIf(CDate(gStr).Day < 10, "0", "") & CDate(gStr).Day.ToString
                                gAy = IIf(CDate(gStr).Month < 10, "0", "") & CDate(gStr).Month.ToString
                                gYil = CDate(gStr).Year.ToString
                                gStr = gGun & "." & gAy & "." & gYil
                            End If
                            vesayetBaslamaTarihi = gStr
                        End If
                    End If
                Next

                Command.Cancel()

                Command = New SQLiteCommand()
                Command.Connection = Connection
                Command.CommandType = CommandType.Text
                Command.CommandText = "update Taraf set vasi=@vasi where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                ' The nine values are joined with "<#>" in this fixed order, giving eight
                ' separators. When vasiAdiSoyadi is empty, the whole column is cleared instead.
                Command.Parameters.AddWithValue("@vasi", IIf(vasiAdiSoyadi <> "", vasi + "<#>" +
                                    vasiAdiSoyadi + "<#>" +
                                    vasiUnvanlari + "<#>" +
                                    dosyaNo + "<#>" +
                                    ilgilisiAdiSoyadi + "<#>" +
                                    ilgilisiTcKimlikNo + "<#>" +
                                    kararNo + "<#>" +
                                    kararTarihi + "<#>" +
                                    vesayetBaslamaTarihi + "", ""))
                Command.Parameters.AddWithValue("@tcme", gTC)
                Command.Parameters.AddWithValue("@dosyaId", gDosyaID)
                Command.Parameters.AddWithValue("@guncelKisiKurumNo", gGuncelKisiKurumNo)
                Err.Clear()
                Command.ExecuteNonQuery()
                ' On failure, the error is logged under the method name and a message box shows
                ' Err.Description. mStr is always empty here, so no parentheses are added. sonuc
                ' stays False.
                If Err.Number = 0 Then
                    sonuc = True
                Else
                    Dim mStr As String = ""
                    WriteLog(Err, mStr + IIf(mStr <> "", "(", "") + System.Reflection.MethodBase.GetCurrentMethod().Name + IIf(mStr <> "", ")", ""), "")
                    MsgBox("Veriler yüklenirken bir hata oluştu." + vbCrLf + vbCrLf + Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                End If

                Command.Dispose()
            End If
        End If

Bitir:
        ' Every path, including early GoTo jumps, comes here to reset bCancelLoad and the button
        ' caption.
        MainModule.bCancelLoad = False
        btnGüncelle.Text = "Güncelle"
        ' A general cancel returns before OnProcess is cleared and the timers are restarted.
        If bCancel Then
            Exit Sub
        End If

        ' SelectedRow is used here as a 1-based position, hence the -1. The reload runs only if
        ' the selected row still has the updated dosyaId, since DoEvents may have let the user
        ' move the selection.
        If sonuc = True And gListing = True And DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim = gDosyaID Then
            AddTarafData(gTC, gDosyaID)
        End If

        OnProcess = False
        ' Restores the timer state that StopTimers captured at the start.
        StartTimers(OnProcess_Old)
    End Sub

End Class
