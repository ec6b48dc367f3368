' Pulls two kinds of records from the web through GetDataFromWeb, turns the JSON reply into
' "~"-separated lines with JSonToCSV, and stores them in the local SQLite database under the gTC
' value. Both update routines follow the same order: set OnProcess, stop the timers, show the
' cancel caption on btnGüncelle, fetch, write, restore the caption, optionally refresh the list,
' then restart the timers with the state StopTimers returned. Each write tries an insert first
' and, on any error, logs it and retries as an update. Errors are handled through On Error Resume
' Next and Err checks, not exceptions. A small helper pulls one value out of JSON-like text by
' key.
Imports System.Data.SQLite
Imports System.IO.Compression
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports DataTable = System.Data.DataTable
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports Spire.Pdf
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports System.Windows.Forms.VisualStyles
Imports System.ComponentModel
Imports System.Web.Script.Serialization
Imports System.Runtime.CompilerServices

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Downloads the Reddiyat records and writes each one to the Reddiyat table for gTC;
    ''' AddReddiyatData runs only when at least one write succeeded and gListing is True.
    ''' </summary>
    Private Sub GüncelleReddiyat(gTC As String, Optional gListing As Boolean = True)

        'GÜNCELLE REDDİYAT

        On Error Resume Next
        Dim i As Integer
        Dim z As Object
        Dim tmp As Object
        Dim sonuc As Boolean
        Dim sBirimAdi As String
        Dim sDosyaNo As String
        Dim sMasraf As String
        Dim sUcret As String
        Dim sToplamMiktar As String
        Dim sGelirVergisi As String
        Dim sDamgaVergisi As String
        Dim sYatirilanMiktar As String
        Dim sAciklama As String
        Dim sGGuid As String

        ' sonuc stays False unless a database write succeeds, and it gates the refresh at the end.
        sonuc = False

        OnProcess = True

        ' tmp keeps what StopTimers returned so that StartTimers at the end restarts the same
        ' timers.
        tmp = StopTimers()

        bCancelLoad = False

        btnGüncelle.Text = "İptal"

        ' Without a connection, or when IsI is False, nothing is fetched and sonuc stays False, so
        ' no refresh follows.
        If isConnected = False Or IsI = False Then
            GoTo EndOfSub
        End If

        ' The reply is read from ResponseTxt right after this call.
        GetDataFromWeb(GetDataType.Reddiyat, "", "", "")

        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then
            GoTo EndOfSub
        End If

        If bCancelLoad Then
            GoTo EndOfSub
        End If

        Dim ArrRcv() As String = Nothing

        ' Each resulting line is one record with its fields separated by "~".
        ArrRcv = JSonToCSV(ResponseTxt, "~").Split(vbCrLf)

        ' Starts at index 1, so the first line of the converted text is never stored.
        For i = 1 To ArrRcv.GetUpperBound(0)

            '=============================================
            sBirimAdi = ""
            ' Clearing before each split matters under On Error Resume Next: on a line with too
            ' few fields the index fails, the assignment is skipped and the variable stays empty
            ' instead of keeping the previous record's value. Field index 2 is never read.
            sBirimAdi = ArrRcv(i).Split("~")(0).Trim
            sDosyaNo = ""
            sDosyaNo = ArrRcv(i).Split("~")(1).Trim
            sMasraf = ""
            sMasraf = ArrRcv(i).Split("~")(3).Trim
            sUcret = ""
            sUcret = ArrRcv(i).Split("~")(4).Trim
            sToplamMiktar = ""
            sToplamMiktar = ArrRcv(i).Split("~")(5).Trim
            sDamgaVergisi = ""
            sDamgaVergisi = ArrRcv(i).Split("~")(6).Trim
            sGelirVergisi = ""
            sGelirVergisi = ArrRcv(i).Split("~")(7).Trim
            sYatirilanMiktar = ""
            sYatirilanMiktar = ArrRcv(i).Split("~")(8).Trim
            sAciklama = ""
            sAciklama = ArrRcv(i).Split("~")(9).Trim
            sGGuid = ""
            sGGuid = ArrRcv(i).Split("~")(10).Trim

            ' Lines whose first field is empty, such as a blank trailing line, are skipped.
            If sBirimAdi <> "" Then

                '===========================================================
                Command = New SQLiteCommand

                Command.Connection = Connection
                Command.CommandType = CommandType.Text

                Command.CommandText = "insert into Reddiyat " &
                                      "(tcme, " &
                                      "birimAdi, " &
                                      "dosyaNo, " &
                                      "masraf, " &
                                      "ucret, " &
                                      "toplamMiktar, " &
                                      "damgaVergisi, " &
                                      "gelirVergisi, " &
                                      "yatirilanMiktar, " &
                                      "aciklama, " &
                                      "ggEvrakId) " &
                                      "values " &
                                      "(@tcme, " &
                                      "@birimAdi, " &
                                      "@dosyaNo, " &
                                      "@masraf, " &
                                      "@ucret, " &
                                      "@toplamMiktar, " &
                                      "@damgaVergisi, " &
                                      "@gelirVergisi, " &
                                      "@yatirilanMiktar, " &
                                      "@aciklama, " &
                                      "@ggEvrakId)"
                Command.Parameters.AddWithValue("@tcme", gTC)
                Command.Parameters.AddWithValue("@birimAdi", sBirimAdi)
                Command.Parameters.AddWithValue("@dosyaNo", sDosyaNo)
                Command.Parameters.AddWithValue("@masraf", sMasraf)
                Command.Parameters.AddWithValue("@ucret", sUcret)
                Command.Parameters.AddWithValue("@toplamMiktar", sToplamMiktar)
                Command.Parameters.AddWithValue("@damgaVergisi", sDamgaVergisi)
                Command.Parameters.AddWithValue("@gelirVergisi", sGelirVergisi)
                Command.Parameters.AddWithValue("@yatirilanMiktar", sYatirilanMiktar)
                Command.Parameters.AddWithValue("@aciklama", sAciklama)
                Command.Parameters.AddWithValue("@ggEvrakId", sGGuid)

                Err.Clear()
                ' Any insert error, not only a duplicate row, sends control to the update below,
                ' which reuses the parameters already bound.
                Command.ExecuteNonQuery()
                If Err.Number <> 0 Then
                    z = ""
                    WriteLog(Err(), z & IIf(z <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(z <> "", ")", ""), "")
                    ' The update matches on tcme, dosyaNo and ggEvrakId, so those three stay
                    ' unchanged and only the other columns are overwritten.
                    Command.CommandText = "update Reddiyat set " &
                                          "birimAdi=@birimAdi, " &
                                          "masraf=@masraf, " &
                                          "ucret=@ucret, " &
                                          "toplamMiktar=@toplamMiktar, " &
                                          "damgaVergisi=@damgaVergisi, " &
                                          "gelirVergisi=@gelirVergisi, " &
                                          "yatirilanMiktar=@yatirilanMiktar, " &
                                          "aciklama=@aciklama " &
                                          "where tcme=@tcme and " &
                                          "dosyaNo=@dosyaNo and " &
                                          "gGEvrakId=@ggEvrakId"

                    Err.Clear()
                    Command.ExecuteNonQuery()
                    If Err.Number <> 0 Then
                        z = ""
                        WriteLog(Err(), z & IIf(z <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(z <> "", ")", ""), "")
                        ' The loop carries on with the next record; sonuc may already be True from
                        ' an earlier row, so one failure does not block the refresh.
                        MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                    Else
                        sonuc = True
                    End If

                Else
                    sonuc = True
                End If
                Command.Dispose()
                '==================================================================================

            End If

        Next

        ' Set after the loop whether or not any row was stored; skipped only when an early GoTo
        ' jumps to EndOfSub.
        TabMain.TabPages(1).AccessibleDescription = "INIT"

        '========================================================================================
EndOfSub:
        '========================================================================================

        bCancelLoad = False

        btnGüncelle.Text = "Güncelle"

        ' When bCancel is set the method returns here, before the refresh, before OnProcess is
        ' cleared and before StartTimers runs.
        If bCancel Then Exit Sub

        If sonuc And gListing Then
            AddReddiyatData(gTC)
        End If

        OnProcess = False

        StartTimers(tmp)

    End Sub

    ''' <summary>
    ''' Downloads the summary records, flattens them into one newline-joined text and stores it as
    ''' the veri value for gTC in the Ozet table.
    ''' </summary>
    Private Sub GüncelleOzet(gTC As String, Optional gListing As Boolean = True)

        'GÜNCELLE OZET

        On Error Resume Next
        Dim j As Integer
        ' Late-bound locals holding strings; i accumulates the whole text and l builds one record
        ' line.
        Dim i, l, o, s, x, y, z, dk, sn As Object
        Dim tmp As Object
        Dim sonuc As Boolean
        Dim sHlp As String

        sonuc = False

        OnProcess = True

        tmp = StopTimers()

        bCancelLoad = False

        btnGüncelle.Text = "İptal"

        If isConnected = False Or IsI = False Then
            GoTo EndOfSub
        End If

        GetDataFromWeb(GetDataType.Ozet, "", "", "")

        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then
            GoTo EndOfSub
        End If

        If bCancelLoad Then
            GoTo EndOfSub
        End If

        Dim ArrRcv() As String = Nothing

        ArrRcv = JSonToCSV(ResponseTxt, "~").Split(vbCrLf)

        i = ""
        l = ""
        For j = 1 To ArrRcv.GetUpperBound(0)
            ' Blank lines are skipped; every other line needs at least seventeen fields because
            ' index 16 is read.
            If ArrRcv(j).Trim = "" Then Continue For
            ' Each stored line has the form field16=field10=date from field0=date from
            ' field1=status text.
            l = ArrRcv(j).Split("~")(16).Trim
            l = l & "=" & ArrRcv(j).Split("~")(10).Trim
            o = ""
            o = ArrRcv(j).Split("~")(0).Trim
            ' Each pass halves runs of spaces, so ten passes reduce any run of up to 1024 spaces
            ' to one; for example eight spaces become four, two, then one.
            For k As Integer = 1 To 10
                o = ReplaceStr(CStr(o), "  ", " ", 1, -1, CompareMethod.Text).Trim
            Next
            ' CDate parses with the current culture; the parts are reassembled as day.month.year
            ' hour:minute:second, each padded to two digits except the year, so a day of 5 becomes
            ' "05" and the hour is on a 0 to 23 scale.
            s = CDate(o).Day.ToString.PadLeft(2, "0")
            x = CDate(o).Month.ToString.PadLeft(2, "0")
            y = CDate(o).Year.ToString
            z = CDate(o).Hour.ToString.PadLeft(2, "0")
            dk = CDate(o).Minute.ToString.PadLeft(2, "0")
            sn = CDate(o).Second.ToString.PadLeft(2, "0")
            o = s & "." & x & "." & y & " " & z & ":" & dk & ":" & sn
            l = l & "=" & o
            o = ""
            ' Same cleanup and reformatting for the second date field.
            o = ArrRcv(j).Split("~")(1).Trim
            For k As Integer = 1 To 10
                o = ReplaceStr(CStr(o), "  ", " ", 1, -1, CompareMethod.Text).Trim
            Next
            s = CDate(o).Day.ToString.PadLeft(2, "0")
            x = CDate(o).Month.ToString.PadLeft(2, "0")
            y = CDate(o).Year.ToString
            z = CDate(o).Hour.ToString.PadLeft(2, "0")
            dk = CDate(o).Minute.ToString.PadLeft(2, "0")
            sn = CDate(o).Second.ToString.PadLeft(2, "0")
            o = s & "." & x & "." & y & " " & z & ":" & dk & ":" & sn
            l = l & "=" & o
            sHlp = ArrRcv(j).Split("~")(3).Trim
            ' Codes not listed keep their raw value, so "3" stays "3"; codes 8 and 10 map to the
            ' same text.
            Select Case sHlp
                Case "1"
                    sHlp = "Uzlaştırma Aşamasında"
                Case "2"
                    sHlp = "Birim Henüz Onaylamadı"
                Case "6"
                    sHlp = "Görevlendirmeden Vazgeçildi"
                Case "7"
                    sHlp = "Henüz Cevap Vermediniz"
                Case "8"
                    sHlp = "Kabul Ettiniz"
                Case "9"
                    sHlp = "Reddettiniz"
                Case "10"
                    sHlp = "Kabul Ettiniz"
                Case "11"
                    sHlp = "Cevap Vermediniz"
                Case "12"
                    sHlp = "Teslim Almadınız"
            End Select
            l = l & "=" & sHlp
            ' vbNewLine is inserted only between lines, never before the first.
            i = i & IIf(i <> "", vbNewLine, "") & l
            l = ""
        Next

        ' When no line was built there is nothing to store, and sonuc stays False.
        If i <> "" Then
        Else
            GoTo EndOfSub
        End If

        Command = New SQLiteCommand

        Command.Connection = Connection
        Command.CommandType = CommandType.Text

        Command.CommandText = "insert into Ozet " &
            "(tcme, " &
            "veri) " &
            "values " &
            "(@tcme, " &
            "@veri)"
        Command.Parameters.AddWithValue("@tcme", gTC)
        Command.Parameters.AddWithValue("@veri", i)

        Err.Clear()
        ' On any insert error the update below rewrites veri in every Ozet row whose tcme matches.
        Command.ExecuteNonQuery()
        If Err.Number <> 0 Then
            z = ""
            WriteLog(Err(), z & IIf(z <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(z <> "", ")", ""), "")
            Command.CommandText = "update Ozet set " &
                "veri=@veri where " &
                "tcme=@tcme"

            Err.Clear()
            Command.ExecuteNonQuery()
            If Err.Number <> 0 Then
                z = ""
                WriteLog(Err(), z & IIf(z <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(z <> "", ")", ""), "")
                MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
            Else
                sonuc = True
            End If

        Else
            sonuc = True
        End If
        Command.Dispose()

        '========================================================================================
EndOfSub:
        '========================================================================================

        bCancelLoad = False

        btnGüncelle.Text = "Güncelle"

        If bCancel Then Exit Sub

        If sonuc And gListing Then
            AddOzetData(gTC)
        End If

        OnProcess = False

        StartTimers(tmp)

    End Sub


    ''' <summary>
    ''' Returns the text between the first case-insensitive match of aranan and the next comma, or
    ''' the next "}" when no comma follows, prefixed with "başlık=" when başlık is not blank;
    ''' returns "" when aranan is absent or no delimiter follows.
    ''' </summary>
    Private Function DeğerBulIstatistik(str1 As String, aranan As String, başlık As String) As String

        On Error Resume Next
        Dim rr, NextSpace As Long

        rr = 0
        NextSpace = 0

        ' InStr is 1-based and returns 0 when aranan is not found, which leads straight to the
        ' empty result.
        rr = InStr(1, str1, aranan, CompareMethod.Text)
        If rr > 0 Then
            ' NextSpace is still 0 here, so the comma is always searched first and "}" only when
            ' no comma follows; both searches start at the match itself.
            If NextSpace <= 0 Then
                NextSpace = 0
                NextSpace = InStr(rr, str1, ",", CompareMethod.Text)
            End If
            If NextSpace <= 0 Then
                NextSpace = 0
                NextSpace = InStr(rr, str1, "}", CompareMethod.Text)
            End If
            If NextSpace > 0 Then
                ' For str1 {"a":12,"b":3} and aranan "b": the match is at 9 with length 4, no
                ' comma follows, "}" is at 14, so Mid takes 1 character from 13, giving "3", or
                ' "B=3" when başlık is "B"; braces and parentheses are then removed.
                DeğerBulIstatistik = IIf(başlık.Trim <> "", başlık & "=", "") & Mid(str1, rr + Len(aranan), NextSpace - rr - (Len(aranan))).Replace("}", "").Replace("{", "").Replace("(", "").Replace(")", "").Trim
                Exit Function
            End If
        End If
        DeğerBulIstatistik = ""

    End Function


End Class
