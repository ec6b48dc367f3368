' Reads a free-text description of a party and pulls out the father's name, the mother's name, a
' birth date and a birth place, writing each into the matching TarafList row cell only while that
' cell is blank. The text is used only if it contains the row's kisikurumAdi. It is normalized
' first, then split around the markers " oğlu"/" kızı", " olma" and " doğumlu". Two layouts are
' handled: both parents joined by " ve " before the oğlu/kızı word, or the father before that word
' and the mother between it and " olma". The place step reuses the mother name and the date
' position found just before it, so that order must stay.
Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' i is the zero-based TarafList row index; every Save call and the refresh receive i + 1
    ''' instead.
    ''' </summary>
    Private Sub SaveAnaBabaDoğum(ByVal gTC As String, ByVal gDosyaId As String, i As Long, bilgi As String, Optional ByVal rowrefresh As Boolean = True)
        ' A failing statement does not reach the caller; execution resumes at the next statement,
        ' so later steps run with whatever values were set before the failure.
        On Error Resume Next

        If InStr(1, bilgi, TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, CompareMethod.Text) > 0 Then
            ' Repeats the rewrite until no double space, spaced colon or slash, apostrophe or tab
            ' is left, so every later offset works on one normalized form; apostrophes become
            ' "<apos>", which holds no apostrophe, so that pattern cannot keep the loop going.
            Do Until InStr(1, bilgi.Trim, "  ", CompareMethod.Binary) <= 0 And InStr(1, bilgi.Trim, " : ", CompareMethod.Binary) <= 0 And InStr(1, bilgi.Trim, " :", CompareMethod.Binary) <= 0 And InStr(1, bilgi.Trim, " / ", CompareMethod.Binary) <= 0 And InStr(1, bilgi.Trim, "/ ", CompareMethod.Binary) <= 0 And InStr(1, bilgi.Trim, " /", CompareMethod.Binary) <= 0 And InStr(1, bilgi.Trim, "'", CompareMethod.Binary) <= 0 And InStr(1, bilgi.Trim, vbTab, CompareMethod.Binary) <= 0
                ' Lets the form process pending messages between passes.
                Application.DoEvents()
                bilgi = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(bilgi.Trim, "  ", " "), " : ", ": "), " :", ": "), " / ", "/"), "/ ", "/"), " /", "/"), "'", "<apos>"), vbTab, " ")
            Loop


            ' i1 marks the relation word after the father's name; " kızı" is looked for only when
            ' " oğlu" is absent.
            Dim i1 = InStr(1, bilgi.Trim, " oğlu", CompareMethod.Text)
            If i1 <= 0 Then
                i1 = InStr(1, bilgi.Trim, " kızı", CompareMethod.Text)
            End If
            Dim ib = InStr(1, bilgi.Trim, " olma", CompareMethod.Text)
            Dim ia = InStr(1, bilgi.Trim, " doğumlu", CompareMethod.Text)
            ' Requires " doğumlu" plus at least one parent marker; otherwise nothing is saved,
            ' though the row refresh below still runs.
            If (i1 > 0 Or ib > 0) And ia > 0 Then

                ' x1 becomes True only when the phrase before oğlu/kızı contains " ve ", which
                ' selects the joint-parents layout.
                Dim x1 As Object = False
                Dim x2 = ""

                ' Walks back from just before i1 to the nearest comma or colon and takes the
                ' phrase between it and i1; the loop stops at that first delimiter whatever the
                ' phrase holds. When i1 is 0 the range is empty and x1 stays False. Example: "...,
                ' Ali ve Ayşe oğlu ..." gives x2 = "Ali ve Ayşe".
                For ninebe As Long = i1 - 1 To 1 Step -1
                    If Mid(bilgi.Trim, ninebe, 1) = "," Or Mid(bilgi.Trim, ninebe, 1) = ":" Or Mid(bilgi.Trim, ninebe, 1) = vbTab Then
                        ' The party's own name is removed so it is not read as a parent.
                        x2 = ReplaceStr(ReplaceStr(Mid(bilgi.Trim, ninebe + 1, (i1 - ninebe - 1)), ",", ""), TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, "")
                        x2 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(x2, "  ", " "), ":", ""), "/", ""), ",", ""), "(", ""), ")", ""), vbTab, " ").Trim
                        If InStr(1, x2, " ve ", CompareMethod.Text) > 0 Then
                            x1 = True
                            Exit For
                        Else
                            Exit For
                        End If
                    End If
                Next

                If x1 = True Then

                    'baba
                    Dim x As String = UpperText(Mid(x2, 1, InStr(1, x2, " ve ", CompareMethod.Text) - 1).Trim)
                    ' The father is the part of x2 before " ve ", so "Ali ve Ayşe" gives "Ali",
                    ' upper-cased. After cleanup it is saved only if it is non-empty,
                    ' IsContainNumber finds no digit, and the baba cell is blank, so a value
                    ' already present is never replaced.
                    x = ReplaceStr(ReplaceStr(x, ",", ""), TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, "")
                    x = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(x, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim

                    If x <> "" And IsContainNumber(x) = False Then
                        If TarafList.ListObject.Rows(i).Cells("baba").Value.ToString.Trim = "" Then
                            SaveBaba(x, i + 1, False)
                        End If
                    End If

                    'ana
                    Dim y As String = UpperText(Mid(x2, InStr(1, x2, " ve ", CompareMethod.Text) + 4).Trim)
                    ' The mother is everything after " ve "; the +4 skips the four characters of "
                    ' ve ". She is saved under the same rules as the father.
                    y = ReplaceStr(ReplaceStr(y, ",", ""), TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, "")
                    y = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(y, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim

                    If y <> "" And IsContainNumber(y) = False Then
                        If TarafList.ListObject.Rows(i).Cells("ana").Value.ToString.Trim = "" Then
                            SaveAna(y, i + 1, False)
                        End If

                    End If

                    'doğum tarihi
                    Dim v As Integer = 0
                    Dim chr As String = ""
                    Dim _L = Len(bilgi.Trim)
                    ' Finds the first ten-character window shaped as two Rakamlar characters, one
                    ' non-Rakamlar separator, two more, another separator, then four more, as in
                    ' "12.05.1980". The loop stops at _L - 9 so p + 9 never passes the end of the
                    ' text.
                    For p As Integer = 1 To _L - 9
                        If InStr(1, Rakamlar, Mid(bilgi.Trim, p, 1)) > 0 Then
                            If (InStr(1, Rakamlar, Mid(bilgi.Trim, p + 1, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 2, 1)) <= 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 3, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 4, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 5, 1)) <= 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 6, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 7, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 8, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 9, 1)) > 0) Then

                                chr = Mid(bilgi.Trim, p, 1) & Mid(bilgi.Trim, p + 1, 1) & Mid(bilgi.Trim, p + 2, 1) & Mid(bilgi.Trim, p + 3, 1) & Mid(bilgi.Trim, p + 4, 1) & Mid(bilgi.Trim, p + 5, 1) & Mid(bilgi.Trim, p + 6, 1) & Mid(bilgi.Trim, p + 7, 1) & Mid(bilgi.Trim, p + 8, 1) & Mid(bilgi.Trim, p + 9, 1)
                                ' Slashes and dashes become dots, so "12/05/1980" and "12-05-1980"
                                ' are both stored as "12.05.1980".
                                chr = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(chr, "  ", " "), ":", ""), "/", "."), "-", "."), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                ' The window is accepted only when IsContainChar reports false. v
                                ' keeps its start even when the cell already held a date, so the
                                ' birth place can still be read.
                                If chr <> "" And IsContainChar(chr) = False Then
                                    If TarafList.ListObject.Rows(i).Cells("doğumtarihi").Value.ToString.Trim = "" Then
                                        SaveDoğumTarihi(chr, i + 1, False)
                                    End If

                                    v = p
                                    Exit For
                                End If
                            End If
                        End If
                    Next

                    'dğumyeri
                    Dim Z As String = ""
                    ' The birth place is the text from the mother's name up to the date start,
                    ' with the name removed. For example, "Ayşe Ankara 12.05.1980" leaves
                    ' "Ankara", upper-cased. Both a mother name and a found date are required. The
                    ' search for y uses text comparison because y was upper-cased.
                    If y <> "" And v > 0 Then
                        Dim cx = InStr(1, bilgi.Trim, y, CompareMethod.Text)
                        If cx > 0 Then


                            Z = UpperText(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(bilgi.Trim, cx, v - cx), y, "").Trim, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim)


                            Z = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Z, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                            ' The place is saved only if it is non-empty, has no digit, and the
                            ' doğumyeri cell is blank.
                            If Z <> "" And IsContainNumber(Z) = False Then

                                If TarafList.ListObject.Rows(i).Cells("doğumyeri").Value.ToString.Trim = "" Then
                                    SaveDoğumYeri(Z, i + 1, False)
                                End If
                            End If

                        End If
                    End If

                Else


                    'baba
                    Dim x As String = ""

                    ' In the other layout the father is the phrase just before oğlu/kızı, bounded
                    ' by a comma, colon, closing parenthesis or tab. Unlike the joint case, the
                    ' scan keeps moving back past delimiters whose phrase is empty or has digits,
                    ' and it stops at the first usable phrase. When i1 is 0 no father is read.
                    For n As Integer = i1 - 1 To 1 Step -1
                        If Mid(bilgi.Trim, n, 1) = "," Or Mid(bilgi.Trim, n, 1) = ":" Or Mid(bilgi.Trim, n, 1) = ")" Or Mid(bilgi.Trim, n, 1) = vbTab Then
                            x = UpperText(ReplaceStr(ReplaceStr(Mid(bilgi.Trim, n + 1, (i1 - n - 1)), ",", ""), TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, ""), False)
                            x = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(x, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                            If x <> "" And IsContainNumber(x) = False Then
                                If TarafList.ListObject.Rows(i).Cells("baba").Value.ToString.Trim = "" Then
                                    SaveBaba(x, i + 1, False)
                                End If
                                ' Leaves after the first accepted name even if the baba cell was
                                ' already filled.
                                Exit For
                            End If
                        End If

                    Next


                    'ana
                    Dim y As String = ""
                    ' The mother lies between the relation word and " olma". Scanning back from
                    ' ib, the first four characters that upper-case to "OĞLU" or "KIZI" set k. The
                    ' name starts at k + 5, after the word and one space. Example: "Ali oğlu Ayşe
                    ' olma" gives "Ayşe", upper-cased by UpperText.
                    For k As Integer = ib - 1 To 1 Step -1
                        If UpperText(Mid(bilgi.Trim, k, 4), False) = "OĞLU" Or UpperText(Mid(bilgi.Trim, k, 4), False) = "KIZI" Then
                            y = UpperText(ReplaceStr(ReplaceStr(Mid(bilgi.Trim, k + 5, (ib - (k + 5))), ",", ""), TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, ""), False)
                            y = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(y, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                            If y <> "" And IsContainNumber(y) = False Then
                                If TarafList.ListObject.Rows(i).Cells("ana").Value.ToString.Trim = "" Then
                                    SaveAna(y, i + 1, False)
                                End If
                                ' Stops at the first valid mother name; a phrase that is empty or
                                ' has digits makes the scan continue further back.
                                Exit For
                            End If
                        End If
                    Next

                    'dogum tarihi
                    Dim v As Integer = 0
                    Dim chr As String = ""
                    Dim _L = Len(bilgi.Trim)
                    ' Uses the same date-window search as the joint layout, and v again marks
                    ' where the place text ends.
                    For p As Integer = 1 To _L - 9
                        If InStr(1, Rakamlar, Mid(bilgi.Trim, p, 1)) > 0 Then
                            If (InStr(1, Rakamlar, Mid(bilgi.Trim, p + 1, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 2, 1)) <= 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 3, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 4, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 5, 1)) <= 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 6, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 7, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 8, 1)) > 0 And InStr(1, Rakamlar, Mid(bilgi.Trim, p + 9, 1)) > 0) Then

                                chr = Mid(bilgi.Trim, p, 1) & Mid(bilgi.Trim, p + 1, 1) & Mid(bilgi.Trim, p + 2, 1) & Mid(bilgi.Trim, p + 3, 1) & Mid(bilgi.Trim, p + 4, 1) & Mid(bilgi.Trim, p + 5, 1) & Mid(bilgi.Trim, p + 6, 1) & Mid(bilgi.Trim, p + 7, 1) & Mid(bilgi.Trim, p + 8, 1) & Mid(bilgi.Trim, p + 9, 1)
                                chr = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(chr, "  ", " "), ":", ""), "/", "."), "-", "."), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                If chr <> "" And IsContainChar(chr) = False Then
                                    If TarafList.ListObject.Rows(i).Cells("doğumtarihi").Value.ToString.Trim = "" Then
                                        SaveDoğumTarihi(chr, i + 1, False)
                                    End If

                                    v = p
                                    Exit For
                                End If
                            End If
                        End If
                    Next


                    'dğumyeri
                    Dim Z As String = ""
                    ' Uses the same place extraction as the joint layout, taking the text between
                    ' the mother's name and the date start.
                    If y <> "" And v > 0 Then
                        Dim cx = InStr(1, bilgi.Trim, y, CompareMethod.Text)
                        If cx > 0 Then
                            Z = UpperText(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(bilgi.Trim, cx, v - cx), y, "").Trim, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim)
                            Z = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Z, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                            If Z <> "" And IsContainNumber(Z) = False Then

                                If TarafList.ListObject.Rows(i).Cells("doğumyeri").Value.ToString.Trim = "" Then
                                    SaveDoğumYeri(Z, i + 1, False)
                                End If
                            End If

                        End If
                    End If

                End If
            End If
            ' Redisplays the row by calling TarafList_SelectionChange with the one-based row
            ' number. This runs only when the text matched the row's name, and it is skipped when
            ' rowrefresh is False.
            If rowrefresh Then

                TarafList_SelectionChange(0, i + 1)

            End If
        End If

    End Sub
End Class
