' Refreshes the active/passive status and score data for one TC value from a web response, and
' stores both in the local SQLite database. GüncelleDurum asks GetDataFromWeb for the status data.
' It then cuts single values out of the shared ResponseTxt by plain text search, not a JSON
' parser, and rewrites dates as dd.MM.yyyy HH:mm:ss and decimals with a comma and two digits. It
' sets cmbDurum and its tooltip, writes the status into table TC and a joined score string into
' Komisyon, and can reload the list through AddKomisyonData. OnProcess and the timers are set
' aside at the start and restored at label L1, where every early exit lands.
Imports System.Data.SQLite


Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' gTC picks the row in TC and Komisyon; gListing only controls whether AddKomisyonData runs
    ''' after a successful write.
    ''' </summary>
    Private Sub GüncelleDurum(gTC As String, Optional gListing As Boolean = True)
        ' Any failing statement is skipped and execution carries on, so an unparseable date or a
        ' missing field never stops the method; Err is read explicitly only around the database
        ' writes.
        On Error Resume Next

        Dim i, j, k, l, o, s, x, gunText, ayText, yilText, saatText, dakikaText, saniyeText, gDurum, gTarih, gPuan, uzlastirmaciSayisi, puanTarihi, gLog As Object

        Dim Islem As Boolean = False

        ' OnProcess and the stopped timers stay in effect until L1, where the same timers object
        ' is handed back to StartTimers.
        OnProcess = True

        Dim timers As Object = StopTimers()

        ' Cleared here so that the check after the fetch only reacts to a cancel raised during
        ' this call.
        bCancelLoad = False

        btnGüncelle.Text = "İptal"

        ' With no connection, or with IsI False, nothing is fetched or written and Islem stays
        ' False, so the jump to L1 also skips AddKomisyonData.
        If Not isConnected Or Not IsI Then GoTo L1

        Call GetDataFromWeb(GetDataType.Durum, "", "", "")
        ' Either marker means there is nothing to parse, so the method goes to cleanup without
        ' touching cmbDurum or the database.
        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo L1
        If bCancelLoad = True Then GoTo L1

        i = ""

        ' Same extraction pattern for every field: find "key":, then if the value starts with a
        ' quote the end is the next quote; otherwise it is the first comma, or the closing brace
        ' if no comma follows. For "puan":"85.456", the slice is "85.456 with its opening quote,
        ' which the quote removal then drops.
        i = Chr(34) & "dosyaAlmaDurumu" & Chr(34) & ":"
        l = ""
        o = 0
        o = InStr(1, ResponseTxt, i, CompareMethod.Text)
        If o > 0 Then
            o = o + Len(i)
            If Mid(ResponseTxt, o, 1) = Chr(34) Then
                s = 0 : s = InStr(o + 1, ResponseTxt, Chr(34), CompareMethod.Text)
            Else
                s = 0 : s = InStr(o, ResponseTxt, ",", CompareMethod.Text)
                If s = 0 Then s = 0 : s = InStr(o, ResponseTxt, "}", CompareMethod.Text)
            End If
            If s > 0 Then
                ' Only this value is uppercased, so the E/H test further down matches lowercase
                ' input too.
                l = ReplaceStr(UpperText(Mid(ResponseTxt, o, s - o), False), Chr(34), "", 1, -1, CompareMethod.Text).Trim
            End If
        End If

        i = ""

        i = Chr(34) & "durumGuncellemeTarihi" & Chr(34) & ":"
        x = ""
        o = 0
        o = InStr(1, ResponseTxt, i, CompareMethod.Text)
        If o > 0 Then
            o = o + Len(i)
            If Mid(ResponseTxt, o, 1) = Chr(34) Then
                s = 0 : s = InStr(o + 1, ResponseTxt, Chr(34), CompareMethod.Text)
            Else
                s = 0 : s = InStr(o, ResponseTxt, ",", CompareMethod.Text)
                If s = 0 Then s = 0 : s = InStr(o, ResponseTxt, "}", CompareMethod.Text)
            End If
            If s > 0 Then
                x = ReplaceStr(Mid(ResponseTxt, o, s - o), Chr(34), "", 1, -1, CompareMethod.Text).Trim
            End If
        End If

        ' The repeated pass collapses runs of spaces before CDate parses the text; each part is
        ' zero-padded, so day 5 becomes "05". The result has the same layout as gTarih below,
        ' which DateDiff relies on.
        If Not x.ToString.Trim = "" Then
            For n As Integer = 1 To 10
                x = ReplaceStr(x, "  ", " ", 1, -1, CompareMethod.Text).Trim
            Next
            gunText = IIf(DateAndTime.Day(CDate(x)) < 10, "0", "") & DateAndTime.Day(CDate(x)).ToString
            ayText = IIf(Month(CDate(x)) < 10, "0", "") & Month(CDate(x)).ToString
            yilText = Year(CDate(x)).ToString
            saatText = IIf(Hour(CDate(x)) < 10, "0", "") & Hour(CDate(x)).ToString
            dakikaText = IIf(Minute(CDate(x)) < 10, "0", "") & Minute(CDate(x)).ToString
            saniyeText = IIf(Second(CDate(x)) < 10, "0", "") & Second(CDate(x)).ToString
            x = gunText & "." & ayText & "." & yilText & " " & saatText & ":" & dakikaText & ":" & saniyeText
        End If

        gPuan = ""
        i = "" : i = Chr(34) & "puan" & Chr(34) & ":"
        k = ""
        o = 0
        o = InStr(1, ResponseTxt, i, CompareMethod.Text)
        If o > 0 Then
            o = o + Len(i)
            If Mid(ResponseTxt, o, 1) = Chr(34) Then
                s = 0 : s = InStr(o + 1, ResponseTxt, Chr(34), CompareMethod.Text)
            Else
                s = 0 : s = InStr(o, ResponseTxt, ",", CompareMethod.Text)
                If s = 0 Then s = 0 : s = InStr(o, ResponseTxt, "}", CompareMethod.Text)
            End If
            If s > 0 Then
                k = ReplaceStr(Mid(ResponseTxt, o, s - o), Chr(34), "", 1, -1, CompareMethod.Text).Trim
            End If
        End If
        If Not k.ToString.Trim = "" Then
            ' Decimals are cut, not rounded, to two digits with a comma: "85.456" becomes "85,45"
            ' and "7,5" stays "7,5". A value without a separator is kept as is.
            If InStr(1, k, ".") > 0 Then
                k = Split(k, ".")(0).Trim & "," & Strings.Left(Split(k, ".")(1), 2).Trim
            ElseIf InStr(1, k, ",") > 0 Then
                k = Split(k, ",")(0).Trim & "," & Strings.Left(Split(k, ",")(1), 2).Trim
            End If
        End If
        gPuan = k

        i = "" : i = Chr(34) & "komisyonOrtalamaPuan" & Chr(34) & ":"
        j = ""
        o = 0
        o = InStr(1, ResponseTxt, i, CompareMethod.Text)
        If o > 0 Then
            o = o + Len(i)
            If Mid(ResponseTxt, o, 1) = Chr(34) Then
                s = 0 : s = InStr(o + 1, ResponseTxt, Chr(34), CompareMethod.Text)
            Else
                s = 0 : s = InStr(o, ResponseTxt, ",", CompareMethod.Text)
                If s = 0 Then s = 0 : s = InStr(o, ResponseTxt, "}", CompareMethod.Text)
            End If
            If s > 0 Then
                j = ReplaceStr(Mid(ResponseTxt, o, s - o), Chr(34), "", 1, -1, CompareMethod.Text).Trim
            End If
        End If
        If Not j.ToString.Trim = "" Then
            If InStr(1, j, ".") > 0 Then
                j = Split(j, ".")(0).Trim & "," & Strings.Left(Split(j, ".")(1), 2).Trim
            ElseIf InStr(1, j, ",") > 0 Then
                j = Split(j, ",")(0).Trim & "," & Strings.Left(Split(j, ",")(1), 2).Trim
            End If
        End If
        ' gPuan is built as puan=komisyonOrtalamaPuan=birimUzlastirmaciSayisi=date. A separator is
        ' only added after a non-empty part, so when an earlier field is missing the later ones
        ' move forward one position.
        gPuan = gPuan & IIf(gPuan <> "", "=", "") & j

        i = "" : i = Chr(34) & "birimUzlastirmaciSayisi" & Chr(34) & ":"
        uzlastirmaciSayisi = ""
        o = 0
        o = InStr(1, ResponseTxt, i, CompareMethod.Text)
        If o > 0 Then
            o = o + Len(i)
            If Mid(ResponseTxt, o, 1) = Chr(34) Then
                s = 0 : s = InStr(o + 1, ResponseTxt, Chr(34), CompareMethod.Text)
            Else
                s = 0 : s = InStr(o, ResponseTxt, ",", CompareMethod.Text)
                If s = 0 Then s = 0 : s = InStr(o, ResponseTxt, "}", CompareMethod.Text)
            End If
            If s > 0 Then
                uzlastirmaciSayisi = ReplaceStr(Mid(ResponseTxt, o, s - o), Chr(34), "", 1, -1, CompareMethod.Text).Trim
            End If
        End If
        gPuan = gPuan & IIf(gPuan <> "", "=", "") & uzlastirmaciSayisi

        i = "" : i = Chr(34) & "puanGuncellemeTarihi" & Chr(34) & ":"
        puanTarihi = ""
        o = 0
        o = InStr(1, ResponseTxt, i, CompareMethod.Text)
        If o > 0 Then
            o = o + Len(i)
            If Mid(ResponseTxt, o, 1) = Chr(34) Then
                s = 0 : s = InStr(o + 1, ResponseTxt, Chr(34), CompareMethod.Text)
            Else
                s = 0 : s = InStr(o, ResponseTxt, ",", CompareMethod.Text)
                If s = 0 Then s = 0 : s = InStr(o, ResponseTxt, "}", CompareMethod.Text)
            End If
            If s > 0 Then
                puanTarihi = ReplaceStr(Mid(ResponseTxt, o, s - o), Chr(34), "", 1, -1, CompareMethod.Text).Trim
            End If
        End If

        ' For this date only the day, month and year are appended; the time parts are computed but
        ' do not go into gPuan.
        If Not puanTarihi.ToString.Trim = "" Then
            For n As Integer = 1 To 10
                puanTarihi = ReplaceStr(puanTarihi, "  ", " ", 1, -1, CompareMethod.Text).Trim
            Next
            gunText = IIf(DateAndTime.Day(CDate(puanTarihi)) < 10, "0", "") & DateAndTime.Day(CDate(puanTarihi)).ToString
            ayText = IIf(Month(CDate(puanTarihi)) < 10, "0", "") & Month(CDate(puanTarihi)).ToString
            yilText = Year(CDate(puanTarihi)).ToString
            saatText = IIf(Hour(CDate(puanTarihi)) < 10, "0", "") & Hour(CDate(puanTarihi)).ToString
            dakikaText = IIf(Minute(CDate(puanTarihi)) < 10, "0", "") & Minute(CDate(puanTarihi)).ToString
            saniyeText = IIf(Second(CDate(puanTarihi)) < 10, "0", "") & Second(CDate(puanTarihi)).ToString
            puanTarihi = gunText & "." & ayText & "." & yilText
            gPuan = gPuan & IIf(gPuan <> "", "=", "") & puanTarihi
        End If

        ' "E" selects index 0; any other value, including "H" or an empty string, selects index 1.
        cmbDurum.SelectedIndex = IIf(l = "E", 0, IIf(l = "H", 1, 1))

        Dim oCmd As New SQLiteCommand
        oCmd.Connection = Connection
        oCmd.CommandType = CommandType.Text
        ' SQLite DATETIME() with no arguments returns the current UTC time. It is reformatted
        ' below into the same text layout as x, so the two can be compared.
        oCmd.CommandText = "SELECT DATETIME()"
        Using oCmd
            gTarih = CDate(oCmd.ExecuteScalar)
        End Using
        For n As Integer = 1 To 10
            gTarih = ReplaceStr(gTarih, "  ", " ", 1, -1, CompareMethod.Text).Trim
        Next
        gunText = IIf(DateAndTime.Day(CDate(gTarih)) < 10, "0", "") & DateAndTime.Day(CDate(gTarih)).ToString
        ayText = IIf(Month(CDate(gTarih)) < 10, "0", "") & Month(CDate(gTarih)).ToString
        yilText = Year(CDate(gTarih)).ToString
        saatText = IIf(Hour(CDate(gTarih)) < 10, "0", "") & Hour(CDate(gTarih)).ToString
        dakikaText = IIf(Minute(CDate(gTarih)) < 10, "0", "") & Minute(CDate(gTarih)).ToString
        saniyeText = IIf(Second(CDate(gTarih)) < 10, "0", "") & Second(CDate(gTarih)).ToString
        gTarih = gunText & "." & ayText & "." & yilText & " " & saatText & ":" & dakikaText & ":" & saniyeText

        ' Only a passive status with a known update date gets a countdown. 4320 hours is 180 days:
        ' if the date was 240 hours before gTarih, gDurum is 4080, giving 170 days and 0 hours,
        ' which shows as "170 Gün". Parts that are zero or negative are left out of the text.
        If cmbDurum.SelectedIndex = 1 AndAlso Not x.ToString.Trim = "" Then
            gDurum = (4320 - CLng(Math.Abs(DateDiff(DateInterval.Hour, CDate(x), CDate(gTarih)))))
            Dim gun As Object = Int(gDurum / 24), saat As Object = gDurum Mod 24, gunsaat As Object = IIf(gun > 0, gun.ToString.Trim & " Gün", "") & " " & IIf(saat > 0, saat.ToString.Trim & " Saat", "")
            cmbDurum.AccessibleDescription = x & " (" & gunsaat & " " & "Kaldı!)"
        Else
            cmbDurum.AccessibleDescription = x
        End If

        ' The tooltip reads AccessibleDescription, so it shows the countdown text when one was
        ' built.
        Call MyToolTip.SetToolTip(cmbDurum, "Durum güncelleme tarihi : " & cmbDurum.AccessibleDescription & vbCrLf & vbCrLf &
                                "AKTİF seçeneğini işaretleyecek olan uzlaştırmacılar," & vbCrLf &
            "Cumhuriyet Başsavcılıkları tarafından görevlendirilen dosyaları alıp," & vbCrLf &
            "uzlaştırma işlemleri gerçekleştirebileceklerdir." & vbCrLf &
            "PASİF seçeneğini işaretleyecek olan uzlaştırmacılar ise dosya alamayacaktır." & vbCrLf & vbCrLf &
            "Uzlaştırmacılar en fazla 6 (altı) ay süre ile pasif durumunda kalabilirler." & vbCrLf &
            "Tekrar dosya almak isteyen adaylar, durumlarını" & vbCrLf &
            """AKTİF"" olarak güncellemesi gerekmektedir.")

        Command = New SQLiteCommand
        Command.Connection = Connection
        Command.CommandType = CommandType.Text

        Command.CommandText = "update TC set aktif=@aktif, tarih=@tarih where tcme=@tcme"
        ' The displayed combo text is stored, not the index, and the date without the remaining
        ' time, which AddDurumData works out again from it.
        Command.Parameters.AddWithValue("@aktif", cmbDurum.Text)
        ' x is either the reformatted update date or an empty string when the response had none.
        Command.Parameters.AddWithValue("@tarih", x)
        Command.Parameters.AddWithValue("@tcme", gTC)

        ' Err is cleared first so that the check below only sees a failure from this
        ' ExecuteNonQuery.
        Err.Clear()
        Call Command.ExecuteNonQuery()
        If Err.Number <> 0 Then
            gLog = ""
            ' gLog is always empty here, so the IIf parts add nothing and the log label is just
            ' the method name.
            WriteLog(Err, gLog & IIf(gLog <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(gLog <> "", ")", ""), "")
            MsgBox("Veriler yüklenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description, vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
        Else
            Islem = True
        End If
        Command.Dispose()
        Command = Nothing

        ' Nothing is written to Komisyon when every score field came back empty.
        If gPuan <> "" Then
            Command = New SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text

            ' The insert is tried first; if it raises any error, that error is logged and the same
            ' command and parameters are reused for an update of the existing row.
            Command.CommandText = "insert into Komisyon (tcme, veri) values (@tcme, @veri)"
            Command.Parameters.AddWithValue("@tcme", gTC)
            Command.Parameters.AddWithValue("@veri", CStr(gPuan))

            Err.Clear()
            Call Command.ExecuteNonQuery()
            If Err.Number <> 0 Then
                gLog = ""
                WriteLog(Err, gLog & IIf(gLog <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(gLog <> "", ")", ""), "")

                ' Only the command text changes, so @tcme and @veri keep the values bound for the
                ' insert.
                Command.CommandText = "update Komisyon set veri=@veri where tcme=@tcme"

                Err.Clear()
                Call Command.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    gLog = ""
                    WriteLog(Err, gLog & IIf(gLog <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(gLog <> "", ")", ""), "")
                    MsgBox("Veriler yüklenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description, vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
                Else
                    ' Islem becomes True when the TC update succeeded or either Komisyon write
                    ' succeeded; a later failure does not reset it.
                    Islem = True
                End If
            Else
                Islem = True
            End If

            Command.Dispose()
        End If

L1:
        ' Every path, including the early jumps, clears the cancel flag and restores the button
        ' caption here.
        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"
        ' When bCancel is set the sub returns before OnProcess is reset and before the timers are
        ' restarted.
        If bCancel Then Exit Sub
        ' The list is reloaded only after at least one write succeeded and the caller asked for
        ' listing.
        If Islem = True And gListing = True Then Call AddKomisyonData(gTC)

        OnProcess = False
        StartTimers(timers)
    End Sub
End Class
