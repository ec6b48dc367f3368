' Refreshes a party's phone list in the local SQLite taraf table from two web responses, fills
' empty birth and parent fields, and offers a helper that cuts a value out of JSON-like text.
' GüncelleTarafTelefon finds the file's row in DosyaList by TC and file ID and continues only for
' an open file. It then calls GetDataFromWeb twice, reading the shared ResponseTxt after each
' call. Numbers from both responses are joined with "<~>" into one string and written to the
' telefon column. When that write succeeds and the same file is still selected, AddTarafData
' redraws it.
Imports System.Data.SQLite
Imports System.Web
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.ComponentModel
Imports System.Reflection
Imports Spire.Pdf
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports System.Web.UI
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Needs isConnected and IsI to be true; otherwise it goes straight to Son. Raises OnProcess
    ''' and stops the timers first, and restores both at Son unless bCancel is set.
    ''' </summary>
    Private Sub GüncelleTarafTelefon(ByVal gTC As String, ByVal gDosyaID As String, ByVal gGuncelKisiKurumNo As String, Optional gListing As Boolean = True)
        ' Any failing statement is skipped silently, so the code keeps going with whatever values
        ' are left. Only the final update checks Err.
        On Error Resume Next

        Dim oldTimerStatus, i, L, o, s, x, y
        Dim bg As Boolean = False
        OnProcess = True
        oldTimerStatus = StopTimers()
        bCancelLoad = False
        btnGüncelle.Text = "İptal"

        i = -1

        If Not isConnected Or Not IsI Then GoTo Son

        Dim t As String
        For n As Integer = 0 To DosyaList.ListObject.Rows.Count - 1
            ' Handles pending UI events on each row so a cancel click can stop the search.
            Application.DoEvents()
            If bCancel Or CancelSelectedIndex Then

                GoTo Son
            End If

            ' A row matches only when both the TC and the file ID are equal.
            If Convert.ToString(DosyaList.ListObject.Rows(n).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(n).Cells("dosyaId").Value) = gDosyaID Then
                i = n
                Exit For
            End If
        Next


        If i < 0 Then GoTo Son

        ' Only files whose status upper-cases to "AÇIK" are refreshed.
        If UCase(DosyaList.ListObject.Rows(i).Cells("dosyaDurumu").Value) <> "AÇIK" Then GoTo Son


        GetDataFromWeb(GetDataType.TarafDetay, gDosyaID, gGuncelKisiKurumNo, "")

        ' NODATA or CANCEL from the first request ends the method with nothing saved.
        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo Son
        If bCancelLoad Then GoTo Son

        t = ""

        L = 0
        ' `"cepTelefon":` is 13 characters, so the value runs from L+13 to the next comma. For
        ' `"cepTelefon":"532 111 22 33",` the quotes are removed, then the spaces, giving
        ' 5321112233.
        L = InStr(1, ResponseTxt, """cepTelefon"":", CompareMethod.Text)

        If L > 0 Then
            o = 0
            o = InStr(L, ResponseTxt, ",")

            If o > 0 Then

                s = ""
                s = Replace(Mid(ResponseTxt, L + 13, o - L - 13), """", "").Trim


                ' After one Replace no space is left, so the loop body runs at most once.
                Do While InStr(1, s, " ") : s = Replace(s, " ", "").Trim : Loop

                ' A number is kept only if it is non-empty, has no run of seven 0s or 5s, and does
                ' not already begin an entry in t. Both sides get a "<~>" prefix, so this is a
                ' prefix match: with "5321112233 [Dosyada]" stored, a later 5321112233 counts as a
                ' duplicate.
                If s <> "" And InStr(1, s, "0000000") <= 0 And InStr(1, s, "5555555") <= 0 And InStr(1, "<~>" & t, "<~>" & s, CompareMethod.Text) <= 0 Then
                    t = t & IIf(t <> "", "<~>", "") & s & " [Dosyada]"

                End If
            End If
        End If

        ' If this second request returns NODATA or CANCEL, the method jumps to Kaydet, so numbers
        ' from the first response are still saved.
        GetDataFromWeb(GetDataType.TarafGSM, gDosyaID, gGuncelKisiKurumNo, "")

        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then GoTo Kaydet

        If bCancelLoad Then GoTo Son


        L = 0
        L = InStr(1, ResponseTxt, """cepTelefonList"":", CompareMethod.Text)

        If L > 0 Then
            ' The key search only decides whether to scan. The scan itself checks every position
            ' of the whole response for the 8-character `"gsmNo":` key.
            For k As Integer = 1 To ResponseTxt.Length

                If StrComp(Mid(ResponseTxt, k, 8), """gsmNo"":", CompareMethod.Text) = 0 Then
                    o = 0
                    o = InStr(k, ResponseTxt, ",")

                    If o > 0 Then
                        s = ""
                        s = Replace(Mid(ResponseTxt, k + 8, o - k - 8), """", "").Trim


                        Do While InStr(1, s, " ") : s = Replace(s, " ", "").Trim : Loop

                        If s <> "" And InStr(1, s, "0000000") <= 0 And InStr(1, s, "5555555") <= 0 And InStr(1, "<~>" & t, "<~>" & s, CompareMethod.Text) <= 0 Then
                            t = t & IIf(t <> "", "<~>", "") & s


                        End If

                    End If

                End If

            Next


        End If

        L = 0
        ' Reads the same TarafGSM response again, this time for a different list.
        L = InStr(1, ResponseTxt, """gsmBtkDonenTelefonList"":", CompareMethod.Text)

        If L > 0 Then

            Dim dogumTarih As String = ""
            Dim dogumyer As String = ""
            Dim anneAd As String = ""
            Dim babaAd As String = ""
            ' Set only when this list adds at least one new number. Birth and parent fields are
            ' updated only in that case.
            x = False
            For k As Integer = 1 To ResponseTxt.Length

                If StrComp(Mid(ResponseTxt, k, 9), """oparty"":", CompareMethod.Text) = 0 Then
                    o = 0
                    o = InStr(k, ResponseTxt, ",")

                    If o > 0 Then

                        s = ""
                        s = Replace(Mid(ResponseTxt, k + 9, o - k - 9), """", "").Trim


                        Do While InStr(1, s, " ") : s = Replace(s, " ", "").Trim : Loop

                        If s <> "" And InStr(1, s, "0000000") <= 0 And InStr(1, s, "5555555") <= 0 And InStr(1, "<~>" & t, "<~>" & s, CompareMethod.Text) <= 0 Then

                            x = True
                            t = t & IIf(t <> "", "<~>", "") & s

                        End If
                    End If
                End If

                ' The empty-value guards keep only the first occurrence of each field. Each value
                ' ends at the next comma.
                If dogumTarih = "" And StrComp(Mid(ResponseTxt, k, 13), """dogumTarih"":", CompareMethod.Text) = 0 Then
                    o = 0
                    o = InStr(k, ResponseTxt, ",")

                    If o > 0 Then

                        dogumTarih = ""
                        dogumTarih = Replace(Mid(ResponseTxt, k + 13, o - k - 13), """", "").Trim


                        ' Spaces are removed from the date only. Birthplace and parent names are
                        ' only trimmed.
                        Do While InStr(1, dogumTarih, " ") : dogumTarih = Replace(dogumTarih, " ", "").Trim : Loop


                    End If
                End If

                If dogumyer = "" And StrComp(Mid(ResponseTxt, k, 11), """dogumYer"":", CompareMethod.Text) = 0 Then
                    o = 0
                    o = InStr(k, ResponseTxt, ",")

                    If o > 0 Then

                        dogumyer = ""
                        dogumyer = Replace(Mid(ResponseTxt, k + 11, o - k - 11), """", "").Trim

                    End If
                End If

                If anneAd = "" And StrComp(Mid(ResponseTxt, k, 9), """anneAd"":", CompareMethod.Text) = 0 Then
                    o = 0
                    o = InStr(k, ResponseTxt, ",")

                    If o > 0 Then

                        anneAd = ""
                        anneAd = Replace(Mid(ResponseTxt, k + 9, o - k - 9), """", "").Trim

                    End If
                End If

                If babaAd = "" And StrComp(Mid(ResponseTxt, k, 9), """babaAd"":", CompareMethod.Text) = 0 Then
                    o = 0
                    o = InStr(k, ResponseTxt, ",")

                    If o > 0 Then

                        babaAd = ""
                        babaAd = Replace(Mid(ResponseTxt, k + 9, o - k - 9), """", "").Trim

                    End If
                End If

            Next

            If x = True Then

                ' Reads the four current stored values so that fields already filled are left as
                ' they are.
                Dim V1 As New SQLiteCommand
                V1.Connection = Connection

                V1.CommandType = CommandType.Text
                V1.CommandText = "select doğumtarihi from taraf where guncelKisiKurumNo=@no limit 1"
                V1.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
                Dim dt1 As String = V1.ExecuteScalar.ToString.Trim
                V1.Dispose()

                Dim V2 As New SQLiteCommand
                V2.Connection = Connection

                V2.CommandType = CommandType.Text
                V2.CommandText = "select doğumyeri from taraf where guncelKisiKurumNo=@no limit 1"
                V2.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
                Dim dy1 As String = V2.ExecuteScalar.ToString.Trim
                V2.Dispose()

                Dim V3 As New SQLiteCommand
                V3.Connection = Connection

                V3.CommandType = CommandType.Text
                V3.CommandText = "select ana from taraf where guncelKisiKurumNo=@no limit 1"
                V3.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
                Dim an1 As String = V3.ExecuteScalar.ToString.Trim
                V3.Dispose()

                Dim V4 As New SQLiteCommand
                V4.Connection = Connection

                V4.CommandType = CommandType.Text
                V4.CommandText = "select baba from taraf where guncelKisiKurumNo=@no limit 1"
                V4.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
                Dim ba1 As String = V4.ExecuteScalar.ToString.Trim
                V4.Dispose()

                ' The date is written only when the stored value is not 10 characters long
                ' (dd.MM.yyyy). The first 8 source characters are read as yyyyMMdd: 19850312
                ' becomes 12.03.1985. Nothing is written when they are not a valid date.
                Dim dt As Date
                If dogumTarih <> "" And Len(dt1) <> 10 AndAlso Date.TryParseExact(Strings.Left(dogumTarih, 8).Trim, "yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, dt) Then
                    dogumTarih = Strings.Left(dogumTarih, 8).Trim
                    dogumTarih = dt.Day.ToString.PadLeft(2, "0") & "." & dt.Month.ToString.PadLeft(2, "0") & "." & dt.Year.ToString.Trim
                    Dim v As New SQLiteCommand
                    v.Connection = Connection

                    v.CommandType = CommandType.Text
                    v.CommandText = "update taraf set doğumtarihi=@deger where guncelKisiKurumNo=@no"
                    v.Parameters.AddWithValue("@deger", dogumTarih)
                    v.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
                    Dim sonuc = v.ExecuteNonQuery()
                    v.Dispose()

                End If

                ' Writes only when the stored value is shorter than 2 characters, that is empty or
                ' a single character. The same rule applies to the mother and father names below.
                If dogumyer <> "" And Len(dy1) < 2 Then

                    Dim v As New SQLiteCommand
                    v.Connection = Connection

                    v.CommandType = CommandType.Text
                    v.CommandText = "update taraf set doğumyeri=@deger where guncelKisiKurumNo=@no"
                    v.Parameters.AddWithValue("@deger", dogumyer)
                    v.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
                    Dim sonuc = v.ExecuteNonQuery()
                    v.Dispose()

                End If

                If anneAd <> "" And Len(an1) < 2 Then

                    Dim v As New SQLiteCommand
                    v.Connection = Connection

                    v.CommandType = CommandType.Text
                    v.CommandText = "update taraf set ana=@deger where guncelKisiKurumNo=@no"
                    v.Parameters.AddWithValue("@deger", anneAd)
                    v.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
                    Dim sonuc = v.ExecuteNonQuery()
                    v.Dispose()

                End If

                If babaAd <> "" And Len(ba1) < 2 Then

                    Dim v As New SQLiteCommand
                    v.Connection = Connection

                    v.CommandType = CommandType.Text
                    v.CommandText = "update taraf set baba=@deger where guncelKisiKurumNo=@no"
                    v.Parameters.AddWithValue("@deger", babaAd)
                    v.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
                    Dim sonuc = v.ExecuteNonQuery()
                    v.Dispose()

                End If
            End If
        End If


Kaydet:
        If t <> "" Then
            ' Merges doubled separators, left by empty entries, until none remain. A cancel also
            ' ends the loop.
            Do While InStr(1, t, "<~><~>") > 0 And Not bCancel
                Application.DoEvents()

                t = ReplaceStr(t, "<~><~>", "<~>", 1, -1, CompareMethod.Text)

            Loop
            Command = New SQLiteCommand
            Command.Connection = Connection
            Command.CommandType = CommandType.Text

            ' Replaces the whole telefon value of the row matching all three keys, so any numbers
            ' stored earlier that are not in t are dropped.
            Command.CommandText = "update Taraf set telefon=@telefon where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@no"
            Command.Parameters.AddWithValue("@telefon", t)
            Command.Parameters.AddWithValue("@tcme", gTC)
            Command.Parameters.AddWithValue("@dosyaId", gDosyaID)
            Command.Parameters.AddWithValue("@no", gGuncelKisiKurumNo)
            ' Cleared first so that Err.Number reflects only the ExecuteNonQuery below.
            Err.Clear()
            Dim DRecordsAffected As Integer = Command.ExecuteNonQuery()
            If Err.Number <> 0 Then
                y = ""
                ' y is always empty here, so the log label is just the method name.
                WriteLog(Err(), y & IIf(y <> "", "(", "") & Reflection.MethodBase.GetCurrentMethod().Name & IIf(y <> "", ")", ""), "")
                MsgBox("Veriler yüklenirken bir hata oluştu." & vbNewLine & vbNewLine & Err.Description, vbOKOnly, "Elreto Uzlaştırmacı Uygulaması")
            Else
                ' Marks a successful save; only then can the listing be refreshed at Son.
                bg = True

            End If

        End If
        Command.Dispose()

Son:
        bCancelLoad = False
        btnGüncelle.Text = "Güncelle"
        If bCancel Then Exit Sub

        ' SelectedRow is used as 1-based. The refresh happens only when gListing is set and the
        ' selected row still shows the file that was just updated.
        If bg And gListing And DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString.Trim = gDosyaID Then


            AddTarafData(gTC, gDosyaID)


        End If

        OnProcess = False
        StartTimers(oldTimerStatus)

    End Sub

    ''' <summary>
    ''' Finds the first case-insensitive match of aranan and takes the text after it up to the next
    ''' comma, or up to the next "}" if there is no comma. It then strips braces and parentheses and
    ''' trims. A non-blank başlık is put in front as "başlık=". Example: str1 "{durum:(Tutuklu)}",
    ''' aranan "durum:" and başlık "D" give "D=Tutuklu". The result is "" when aranan is not found
    ''' or neither end mark follows it.
    ''' </summary>
    Private Function DeğerBulCezaevi(ByVal str1 As String, ByVal aranan As String, ByVal başlık As String) As String
        On Error Resume Next
        Dim bas As Long
        Dim son As Long
        bas = 0
        son = 0

        bas = InStr(1, str1, aranan, CompareMethod.Text)
        If bas > 0 Then

            ' son is still 0 at this point, so the comma search always runs.
            If son <= 0 Then
                son = 0
                son = InStr(bas, str1, ",", CompareMethod.Text)
            End If
            If son <= 0 Then
                son = 0
                son = InStr(bas, str1, "}", CompareMethod.Text)
            End If
            If son > 0 Then
                Return IIf(başlık.Trim <> "", başlık & "=", "") & Mid(str1, bas + Len(aranan), son - bas - Len(aranan)).Replace("}", "").Replace("{", "").Replace("(", "").Replace(")", "").Trim
            End If
        End If
        Return ""
    End Function

End Class
