' Paints one row panel of the list as a card. Each panel in ListRow is matched to the data row one
' index below it in ListObject, and that row's cells are drawn in this order: a number box, a name
' line, a parents-and-birth line, two side-by-side columns of phones and addresses, then
' full-width cezaevi, vasi, temsilci and vekil lines. While drawing, it builds a '#'-separated
' list of text regions and stores it in the panel's Tag. The shared flags m_Suspend and NoLoad
' stop painting, and NoLoad is also raised while the method itself changes selection and colors.
' ForPrint turns every fill white and every text black, and ModeDemo masks the name, tcNo, parent,
' phone, address, vasi, temsilci and vekil values.
Partial Class TarafList
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Win32 ReleaseDC from user32. It is called once at the end of Row_Paint to hand back the
    ''' device context taken with GetDC for the same panel handle.
    ''' </summary>
    Private Declare Function ReleaseDC Lib "user32" (ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer

    ''' <summary>
    ''' Paint handler shared by the row panels. The sender is cast to Panel and located in ListRow.
    ''' </summary>
    Private Sub Row_Paint(sender As Object, e As PaintEventArgs)
        ' Any runtime error moves on to the next statement. A null cell value or a Split index
        ' past the last part therefore skips only that statement, and the rest of the card is
        ' still drawn.
        On Error Resume Next
        ' Either flag ends the paint before anything is drawn. NoLoad is also set further down by
        ' this method, so a paint raised while it changes the selection returns here.
        If m_Suspend Then Exit Sub
        If NoLoad Then Exit Sub

        Dim R As Panel = CType(sender, Panel)
        ' The panel's position in ListRow. The data row it shows is ListObject.Rows(i1 - 1), so
        ' ListRow numbering runs one above the grid's.
        Dim i1 As Integer = Array.IndexOf(ListRow, R)

        ' Index 0 is never painted, and -1 (sender not found in ListRow) is skipped too.
        If i1 > 0 Then
            Dim stInfo As String = ""
            Dim xx() As String = { }

            Dim g1 As Graphics = e.Graphics
            Dim Flags As TextFormatFlags = New TextFormatFlags
            ' The panel window's device context. GetPixel reads each field's second color from it,
            ' and ReleaseDC gives it back at the end of this block.
            Dim ConDC As Long = GetDC(ListRow(i1).Handle)

            ' Sets the UserControl's own BackColor, not the row's. Unselected rows are cleared to
            ' this color just below.
            If ForPrint Then
                BackColor = Color.White
            Else
                BackColor = SystemColors.Control
            End If

            ' While this is True, any Row_Paint entered because Selected or BackColor changed
            ' returns at the NoLoad check and does not draw over this pass.
            NoLoad = True
            ' m_SelectedRow uses the ListRow numbering, so the grid row one below it is marked
            ' selected. The panel is cleared to SelectedColor, or to white when printing.
            If i1 = m_SelectedRow Then
                ListObject.Rows(i1 - 1).Selected = True
                g1.Clear(IIf(ForPrint, Color.White, SelectedColor))
                ListRow(i1).BackColor = IIf(ForPrint, Color.White, SelectedColor)
            Else
                g1.Clear(BackColor)
                ListRow(i1).BackColor = BackColor
            End If
            NoLoad = False

            ' Collects one entry per drawn field, joined by '#'. Each entry holds left+3, top,
            ' left+text width-6, bottom, two flag numbers, the text color as R-G-B, the sampled
            ' pixel color as R-G-B, the field name, then '<TEXT>' and the drawn text.
            Dim fieldAreas As Object = ""

            'sira Numarası

            If i1 = SelectedRow Then
                ' The number box fill depends on selection. The box runs from x 3 to x 28 and
                ' leaves 3 px above and below.
                Using NoBrush As New SolidBrush(IIf(ForPrint, Color.White, ColorTranslator.FromOle(&H4FA8FF)))
                    g1.FillRectangle(NoBrush, New Rectangle(3, 3, 25, ListRow(i1).Height - 6)) ' ilk yuvarlak, sonra kare yapınca bozukluk oluyor.
                End Using
            Else
                Using NoBrush As New SolidBrush(IIf(ForPrint, Color.White, ColorTranslator.FromOle(&HCDCDCD)))
                    g1.FillRectangle(NoBrush, New Rectangle(3, 3, 25, ListRow(i1).Height - 6)) ' ilk yuvarlak, sonra kare yapınca bozukluk oluyor.
                End Using

            End If

            ' The number box outline is drawn after the fill so the fill does not cover it.
            Using BoxPen As New Pen(Color.LightGray)
                g1.DrawRectangle(BoxPen, New Rectangle(3, 3, 25, ListRow(i1).Height - 6))
            End Using
            'sıra numarasını çiz bitti

            'bilgi alanı
            Using BoxPen As New Pen(Color.LightGray)
                ' Outline of the info area, from x 32 to 3 px short of the panel's right edge.
                g1.DrawRectangle(BoxPen, New Rectangle(32, 3, ListRow(i1).Width - 35, ListRow(i1).Height - 6))
            End Using
            ' A 35 px band sits behind the first two text lines, which are drawn at y 6 and y 23.
            Using BandBrush As New SolidBrush(IIf(ForPrint, Color.White, Color.LightGreen))
                g1.FillRectangle(BandBrush, New Rectangle(33, 4, ListRow(i1).Width - 36, 35))
            End Using


            'i1 yazdır

            Dim MyFont As Object, Font1 As Object
            MyFont = New Font(ListRow(i1).Font.Name, ListRow(i1).Font.Size, FontStyle.Bold)
            ' The row number is right-aligned and vertically centered inside the number box. For
            ' i1 = 12 the box shows '12', one above the grid row index 11.
            Flags = System.Windows.Forms.TextFormatFlags.Right Or System.Windows.Forms.TextFormatFlags.ModifyString Or System.Windows.Forms.TextFormatFlags.VerticalCenter
            System.Windows.Forms.TextRenderer.DrawText(g1, i1.ToString.Trim, MyFont, New Rectangle(3, 6, 25, ListRow(i1).Height - 12), IIf(ForPrint, Color.Black, Color.DarkRed), Flags)
            'i1 yazdır bitti .
            MyFont.Dispose()

            ' Font1 (bold) is used only for the name line. MyFont (regular) is used for every
            ' other field. Both are disposed at the end of the block.
            Font1 = New Font(ListRow(i1).Font.Name, ListRow(i1).Font.Size, FontStyle.Bold)
            MyFont = New Font(ListRow(i1).Font.Name, ListRow(i1).Font.Size, FontStyle.Regular)
            Dim X As Object, adi As Object, soyadi As Object, xx1 As Object
            Dim y1 As Object, t As Object, j As Object, yeniDeger As Object
            Dim phoneNote As Object, phoneNumber As Object
            ' Every field from here on is single-line and ends in an ellipsis when wider than its
            ' box, whose width is W1, W2 or W3 for the three columns.
            Flags = TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis
            adi = ListObject.Rows(i1 - 1).Cells("adi").Value.ToString.Trim
            soyadi = ListObject.Rows(i1 - 1).Cells("soyadi").Value.ToString.Trim


            stInfo = ""

            ' In demo mode each name keeps its first letter and the rest becomes dashes of the
            ' same length, so 'Abc Defg' shows as 'A-- D---'.
            stInfo = IIf(ModeDemo, Strings.Left(adi, 1).PadRight(Len(adi), "-"c) & " " & Strings.Left(soyadi, 1).PadRight(Len(soyadi), "-"c), adi & " " & soyadi)
            If Not stInfo = "" Then
                ' The name box starts at x 35 with width W1 and the height of one bold line of
                ' text.
                xx1 = New Rectangle(35, 6, W1, TextRenderer.MeasureText("A", Font1).Height)
                ' Samples the window pixel at the field's start before this pass draws the text.
                ' That color becomes the second color of the entry.
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35, 6))
                TextRenderer.DrawText(g1, stInfo, Font1, xx1, IIf(ForPrint, Color.Black, Color.DarkRed), Flags)
                ' Example: a name 120 px wide at x 35 gives
                ' '38,6,149,<bottom>,1,1,...,adisoyadi<TEXT>name'. This is the only field whose
                ' entry carries 1,1; every other field carries 1,0.
                fieldAreas = _
                 fieldAreas & IIf(fieldAreas <> "", "#", "") & _
                (xx1.Left + 3) & "," & _
                xx1.Top & "," & _
                (xx1.Left + TextRenderer.MeasureText(stInfo, Font1).Width - 6) & "," & _
                xx1.Bottom & ",1,1," & _
                Color.DarkRed.R & "-" & Color.DarkRed.G & "-" & Color.DarkRed.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "adisoyadi" & "<TEXT>" & stInfo
            End If
            stInfo = ""

            stInfo = ListObject.Rows(i1 - 1).Cells("tarafSifati").Value.ToString.Trim
            If Not stInfo = "" Then
                ' tarafSifati goes in the second column, which starts at 35 + W1. Its pixel is
                ' sampled 10 px further in.
                xx1 = New Rectangle(W1 + 35 + 0, 6, W2, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, W1 + 35 + 10, 6))
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, Color.DarkRed), Flags)
                fieldAreas = _
                  fieldAreas & IIf(fieldAreas <> "", "#", "") & _
                (xx1.Left + 3) & "," & _
                xx1.Top & "," & _
                (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & _
                xx1.Bottom & ",1,0," & _
                Color.DarkRed.R & "-" & Color.DarkRed.G & "-" & Color.DarkRed.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "tarafSifati" & "<TEXT>" & stInfo
            End If
            stInfo = ""
            ' TC No Kısmı Başlangıç

            stInfo = IIf(ModeDemo, "00000000000", ListObject.Rows(i1 - 1).Cells("tcNo").Value.ToString.Trim)
            ' tcNo goes in the third column, at 35 + W1 + W2 with width W3. In demo mode a fixed
            ' run of zeros is shown instead of the real value.
            If Not stInfo = "" Then
                xx1 = New Rectangle(W1 + 35 + 0 + W2 + 0, 6, W3, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, W1 + 35 + 10 + W2 + 10, 6))
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, Color.DarkRed), Flags)
                fieldAreas = _
                  fieldAreas & IIf(fieldAreas <> "", "#", "") & _
                (xx1.Left + 3) & "," & _
                xx1.Top & "," & _
                (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & _
                xx1.Bottom & ",1,0," & _
                Color.DarkRed.R & "-" & Color.DarkRed.G & "-" & Color.DarkRed.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "tcNo" & "<TEXT>" & stInfo
            End If
            ' TC kısmı bitiş.
            Dim lineTop As Object
            ' X is the running left edge on the second text line (y 23). It moves right after the
            ' baba field.
            X = 35

            ' The cell text is passed through ReplaceStr with the label text, an empty replacement
            ' and CompareMethod.Text, then trimmed.
            Dim babaAdi As Object = MainModule.ReplaceStr(ListObject.Rows(i1 - 1).Cells("baba").Value.ToString, "baba adı", "", 1, -1, CompareMethod.Text).Trim

            stInfo = ""

            stInfo = IIf(ModeDemo, Strings.Left(babaAdi, 1).PadRight(Len(babaAdi), "-"c), babaAdi)
            ' An empty value falls back to the placeholder label, so the check below is always
            ' true and this field is always drawn.
            If stInfo = "" Then
                stInfo = "Baba Adı"
            End If
            If Not stInfo = "" Then
                xx1 = New Rectangle(X, 23, W1, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, X, 6))
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, Color.DimGray), Flags)
                fieldAreas = _
                  fieldAreas & IIf(fieldAreas <> "", "#", "") & _
                (xx1.Left + 3) & "," & _
                xx1.Top & "," & _
                (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & _
                xx1.Bottom & ",1,0," & _
                Color.DimGray.R & "-" & Color.DimGray.G & "-" & Color.DimGray.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "baba" & "<TEXT>" & stInfo
            End If
            ' A dash is drawn 3 px before the end of the measured text, then X moves by the width
            ' of text plus dash. Example: text 60 px and text-plus-dash 66 px put the dash at X+57
            ' and start ana at X+66.
            xx1 = New Rectangle(X + TextRenderer.MeasureText(stInfo, MyFont).Width - 3, 23, W1, TextRenderer.MeasureText("A", MyFont).Height)
            TextRenderer.DrawText(g1, "-", MyFont, xx1, IIf(ForPrint, Color.Black, Color.DimGray), Flags)
            X += TextRenderer.MeasureText(stInfo & "-", MyFont).Width

            Dim anaAdi As Object = MainModule.ReplaceStr(ListObject.Rows(i1 - 1).Cells("ana").Value.ToString, "ana adı", "", 1, -1, CompareMethod.Text).Trim
            stInfo = ""

            stInfo = IIf(ModeDemo, Strings.Left(anaAdi, 1).PadRight(Len(anaAdi), "-"c), anaAdi)
            ' Same fallback as for baba: an empty ana value becomes the placeholder label and is
            ' still drawn.
            If stInfo = "" Then
                stInfo = "Ana Adı"
            End If
            If Not stInfo = "" Then
                xx1 = New Rectangle(X, 23, W1, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, X, 6))
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, Color.DimGray), Flags)
                fieldAreas = _
                  fieldAreas & IIf(fieldAreas <> "", "#", "") & _
                (xx1.Left + 3) & "," & _
                xx1.Top & "," & _
                (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & _
                xx1.Bottom & ",1,0," & _
                Color.DimGray.R & "-" & Color.DimGray.G & "-" & Color.DimGray.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "ana" & "<TEXT>" & stInfo
            End If


            ' The birth fields restart at the second column (35 + W1) on the same y 23 line, in
            ' boxes W2 wide.
            X = W1 + 35
            stInfo = ""
            ' As with the parent fields, the label text is passed to ReplaceStr, and an empty
            ' result is replaced with the placeholder label. ModeDemo does not mask this value.
            stInfo = MainModule.ReplaceStr(ListObject.Rows(i1 - 1).Cells("doğumyeri").Value.ToString, "doğum yeri", "", 1, -1, CompareMethod.Text).Trim()
            If stInfo = "" Then
                stInfo = "Doğum Yeri"
            End If
            If Not stInfo = "" Then
                xx1 = New Rectangle(X, 23, W2, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, X, 6))
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, Color.DimGray), Flags)
                fieldAreas = _
                  fieldAreas & IIf(fieldAreas <> "", "#", "") & _
                (xx1.Left + 3) & "," & _
                xx1.Top & "," & _
                (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & _
                xx1.Bottom & ",1,0," & _
                Color.DimGray.R & "-" & Color.DimGray.G & "-" & Color.DimGray.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "doğumyeri" & "<TEXT>" & stInfo
            End If
            ' Same dash-and-advance step as after baba, so doğumtarihi starts right after the
            ' birthplace text and its dash.
            xx1 = New Rectangle(X + TextRenderer.MeasureText(stInfo, MyFont).Width - 3, 23, W2, TextRenderer.MeasureText("A", MyFont).Height)
            TextRenderer.DrawText(g1, "-", MyFont, xx1, IIf(ForPrint, Color.Black, Color.DimGray), Flags)
            X += TextRenderer.MeasureText(stInfo & "-", MyFont).Width


            stInfo = ""
            stInfo = MainModule.ReplaceStr(ListObject.Rows(i1 - 1).Cells("doğumtarihi").Value.ToString, "doğum tarihi", "", 1, -1, CompareMethod.Text).Trim()
            If stInfo = "" Then
                stInfo = "Doğum Tarihi"
            End If
            If Not stInfo = "" Then
                xx1 = New Rectangle(X, 23, W2, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, X, 6))
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, Color.DimGray), Flags)
                fieldAreas = _
                  fieldAreas & IIf(fieldAreas <> "", "#", "") & _
                (xx1.Left + 3) & "," & _
                xx1.Top & "," & _
                (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & _
                xx1.Bottom & ",1,0," & _
                Color.DimGray.R & "-" & Color.DimGray.G & "-" & Color.DimGray.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "doğumtarihi" & "<TEXT>" & stInfo
            End If

            ' Bottom y of the left (phone) and right (address) columns. A value of 0 means that
            ' column was not drawn.
            Dim leftBottom As Object, rightBottom As Object
            leftBottom = 0 : rightBottom = 0

            ' Phones are listed only when either phone cell is non-blank. They go down the first
            ' column from y 45.
            If ListObject.Rows(i1 - 1).Cells("telefon").Value.ToString.Trim <> "" Or ListObject.Rows(i1 - 1).Cells("telefonyeni").Value.ToString.Trim <> "" Then
                lineTop = 45


                yeniDeger = ""
                yeniDeger = ListObject.Rows(i1 - 1).Cells("telefonyeni").Value.ToString.Trim


                t = ""
                t = ListObject.Rows(i1 - 1).Cells("telefon").Value.ToString.Trim

                xx = Nothing
                ' New values come first. With telefonyeni 'A' and telefon 'B<~>C' the list is A,
                ' B, C. With telefonyeni empty, only telefon is split.
                xx = Split(IIf(yeniDeger <> "", yeniDeger & "<~>", "") & t, "<~>")

                For I As Integer = xx.GetLowerBound(0) To xx.GetUpperBound(0)
                    If Not xx(I).Trim = "" Then
                        ' An entry like '0532 123 45 67 [note]' splits at '[' into the number
                        ' '0532 123 45 67' and the note 'note'. Any brackets left in the note are
                        ' removed.
                        If InStr(1, xx(I), "[") > 0 Then
                            phoneNote = MainModule.ReplaceStr(MainModule.ReplaceStr(Split(xx(I), "[")(1), "]", "", 1, -1, CompareMethod.Text), "[", "", 1, -1, CompareMethod.Text).Trim
                            phoneNumber = Split(xx(I), "[")(0).Trim
                        Else
                            phoneNote = ""
                            phoneNumber = xx(I).Trim
                        End If

                        stInfo = ""
                        ' Keeps digits only, so spaces, dashes and parentheses are dropped before
                        ' grouping.
                        For q As Integer = 1 To Len(phoneNumber.ToString)
                            If Mid(phoneNumber, q, 1) = "0" Or Mid(phoneNumber, q, 1) = "1" Or Mid(phoneNumber, q, 1) = "2" Or Mid(phoneNumber, q, 1) = "3" Or Mid(phoneNumber, q, 1) = "4" Or Mid(phoneNumber, q, 1) = "5" Or Mid(phoneNumber, q, 1) = "6" Or Mid(phoneNumber, q, 1) = "7" Or Mid(phoneNumber, q, 1) = "8" Or Mid(phoneNumber, q, 1) = "9" Then
                                stInfo = stInfo & Mid(phoneNumber, q, 1)
                            End If
                        Next q
                        ' Grouping depends on the digit count. Seven digits '1234567' give '123
                        ' 4567'. Eight to ten give 3-3-rest, so '3121234567' gives '312 123 4567'.
                        ' Fewer than seven stay as they are.
                        If Len(stInfo) = 7 Then
                            stInfo = Mid(stInfo, 1, 3) & " " & Mid(stInfo, 4, 4)
                        ElseIf Len(stInfo) > 7 And Len(stInfo) <= 10 Then
                            stInfo = Mid(stInfo, 1, 3) & " " & Mid(stInfo, 4, 3) & " " & Mid(stInfo, 7, 4)
                        ElseIf Len(stInfo) > 10 Then
                            ' With more than ten digits only the last ten are kept. For
                            ' '05321234567' (11 digits) the start is position 2, giving '532 123
                            ' 4567'.
                            stInfo = Mid(stInfo, Len(stInfo) - 9, 3) & " " & Mid(stInfo, Len(stInfo) - 9 + 3, 3) & " " & Mid(stInfo, Len(stInfo) - 9 + 6, 4)
                        End If

                        ' The note is added back in brackets. Demo mode shows a fixed placeholder
                        ' instead of the number and note.
                        stInfo = IIf(ModeDemo, "Gizli Telefon Bilgisi", stInfo & IIf(phoneNote <> "", " [" & phoneNote & "]", ""))

                        xx1 = New Rectangle(35, lineTop, W1, TextRenderer.MeasureText("A", MyFont).Height)
                        y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35, lineTop))
                        ' Color alternates by position in the split list: even positions are
                        ' DarkBlue, odd ones DarkSlateBlue. Blank entries are skipped but still
                        ' use up a position.
                        j = IIf(I Mod 2 = 0, Color.DarkBlue, Color.DarkSlateBlue)
                        TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                        fieldAreas = fieldAreas & IIf(fieldAreas <> "", "#", "") & (xx1.Left + 3) & "," & xx1.Top & "," & (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & xx1.Bottom & ",1,0," & j.R & "-" & j.G & "-" & j.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "telefon" & "<TEXT>" & stInfo
                        ' Each next line goes one text height plus 3 px lower.
                        lineTop = lineTop + TextRenderer.MeasureText("A", MyFont).Height + 3
                    End If
                Next I
                ' Bottom of the phone column. The full-width lines below use it for placement.
                leftBottom = lineTop
            End If

            'adres kutucuğu olduğu yerden başlıyo

            If ListObject.Rows(i1 - 1).Cells("adres").Value.ToString.Trim <> "" Or ListObject.Rows(i1 - 1).Cells("adresyeni").Value.ToString.Trim <> "" Then
                lineTop = 45
                yeniDeger = ""
                yeniDeger = ListObject.Rows(i1 - 1).Cells("adresyeni").Value.ToString.Trim
                t = ""
                t = ListObject.Rows(i1 - 1).Cells("adres").Value.ToString.Trim

                xx = Nothing
                ' Same ordering as for phones: adresyeni entries come before adres entries.
                xx = Split(IIf(yeniDeger <> "", yeniDeger & "<~>", "") & t, "<~>")

                For I As Integer = xx.GetLowerBound(0) To xx.GetUpperBound(0)
                    If xx(I) <> "" Then

                        ' Each entry reads '<part 0><#><part 1>'. Part 0 goes in the second column
                        ' under the name adresTuru, and part 1 in the third column under adres, on
                        ' the same y.
                        stInfo = "" : stInfo = Split(xx(I), "<#>")(0)

                        xx1 = New Rectangle(W1 + 35 + 0, lineTop, W2, TextRenderer.MeasureText("A", MyFont).Height)
                        y1 = ColorTranslator.FromOle(GetPixel(ConDC, W1 + 35 + 10, lineTop))
                        j = IIf(I Mod 2 = 0, Color.DarkBlue, Color.DarkSlateBlue)
                        TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                        fieldAreas = fieldAreas & IIf(fieldAreas <> "", "#", "") & (xx1.Left + 3) & "," & xx1.Top & "," & (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & xx1.Bottom & ",1,0," & j.R & "-" & j.G & "-" & j.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "adresTuru" & "<TEXT>" & stInfo
                        stInfo = ""

                        ' If an entry has no '<#>', the index fails and is skipped, so stInfo
                        ' stays empty and that line's third column shows nothing.
                        stInfo = IIf(ModeDemo, "Gizli Adres Bilgisi", Split(xx(I), "<#>")(1))

                        xx1 = New Rectangle(W1 + 35 + 0 + W2 + 0, lineTop, W3, TextRenderer.MeasureText("A", MyFont).Height)
                        y1 = ColorTranslator.FromOle(GetPixel(ConDC, W1 + 35 + 10 + W2 + 10, lineTop))
                        j = IIf(I Mod 2 = 0, Color.DarkBlue, Color.DarkSlateBlue)
                        TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                        fieldAreas = fieldAreas & IIf(fieldAreas <> "", "#", "") & (xx1.Left + 3) & "," & xx1.Top & "," & (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & xx1.Bottom & ",1,0," & j.R & "-" & j.G & "-" & j.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "adres" & "<TEXT>" & stInfo
                        lineTop = lineTop + TextRenderer.MeasureText("A", MyFont).Height + 3
                    End If
                Next I
                ' Bottom of the address column. It can differ from leftBottom when the two lists
                ' have different lengths.
                rightBottom = lineTop
            End If

            'adres kutucuşu bitti
            If Not ListObject.Rows(i1 - 1).Cells("cezaevi").Value.ToString.Trim = "" Then
                ' Full-width lines start 4 px below whichever column ends further down. Example:
                ' leftBottom 77 and rightBottom 61 give 81. With neither column drawn, the line
                ' starts at 4.
                lineTop = IIf(leftBottom > 0 Or rightBottom > 0, IIf(leftBottom > rightBottom, leftBottom, rightBottom), 0) + 4


                stInfo = ListObject.Rows(i1 - 1).Cells("cezaevi").Value.ToString.Trim
                ' cezaevi holds three '<#>' parts, shown after their labels in the order 0, 1, 2.
                stInfo = "CEZAEVİ : " & Split(stInfo, "<#>")(0) & ", Giriş: " & Split(stInfo, "<#>")(1) & ", Durumu: " & Split(stInfo, "<#>")(2)
                ' The box spans from x 35 to the panel's right edge, over both columns.
                xx1 = New Rectangle(35, lineTop, ListRow(i1).ClientRectangle.Right - 35, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 10, lineTop))
                j = Color.DarkOrange
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                fieldAreas = fieldAreas & IIf(fieldAreas <> "", "#", "") & (xx1.Left + 3) & "," & xx1.Top & "," & (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & xx1.Bottom & ",1,0," & j.R & "-" & j.G & "-" & j.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "cezaevi" & "<TEXT>" & stInfo
                lineTop = lineTop + TextRenderer.MeasureText("A", MyFont).Height + 2


                ' lineTop is now below both columns, so setting only leftBottom is enough for the
                ' next full-width line to stack beneath this one.
                leftBottom = lineTop
            End If


            If Not ListObject.Rows(i1 - 1).Cells("vasi").Value.ToString.Trim = "" Then
                lineTop = IIf(leftBottom > 0 Or rightBottom > 0, IIf(leftBottom > rightBottom, leftBottom, rightBottom), 0) + 4
                stInfo = "VASİ"
                xx1 = New Rectangle(35, lineTop, ListRow(i1).ClientRectangle.Right - 35, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 10, lineTop))
                j = Color.Black
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)

                stInfo = ":"
                ' The label, the colon at x 92 and the value at x 98 share one line.
                xx1 = New Rectangle(35 + 57, lineTop, ListRow(i1).ClientRectangle.Right - 35, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 67, lineTop))
                j = Color.Black
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                ' In demo mode the value has no '<#>' parts, so the indexing below fails and that
                ' statement is skipped, and 'Gizli' is what gets drawn.
                stInfo = IIf(ModeDemo, "Gizli", ListObject.Rows(i1 - 1).Cells("vasi").Value.ToString.Trim)

                ' Needs at least nine '<#>' parts. It shows parts 4, 5, 2, 3, 6, 7 and 8 in that
                ' order; parts 0 and 1 are not shown.
                stInfo = Split(stInfo, "<#>")(4) & " (" & Split(stInfo, "<#>")(5) & "), Mahkeme: " & Split(stInfo, "<#>")(2) & " " & Split(stInfo, "<#>")(3) & " Esas, Karar No/Tarih: " & Split(stInfo, "<#>")(6) & " / " & Split(stInfo, "<#>")(7) & ", Vesayet Tarihi: " & Split(stInfo, "<#>")(8)

                ' The value box is ClientRectangle.Right - 98 wide, so it ends at the panel's
                ' right edge.
                xx1 = New Rectangle(35 + 63, lineTop, ListRow(i1).ClientRectangle.Right - 98, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 73, lineTop))
                j = Color.DarkRed
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                fieldAreas = fieldAreas & IIf(fieldAreas <> "", "#", "") & (xx1.Left + 3) & "," & xx1.Top & "," & (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & xx1.Bottom & ",1,0," & j.R & "-" & j.G & "-" & j.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "vasi" & "<TEXT>" & stInfo

                lineTop = lineTop + TextRenderer.MeasureText("A", MyFont).Height + 2
                leftBottom = lineTop
            End If


            'temsilci
            If Not ListObject.Rows(i1 - 1).Cells("temsilci").Value.ToString.Trim = "" Then
                lineTop = IIf(leftBottom > 0 Or rightBottom > 0, IIf(leftBottom > rightBottom, leftBottom, rightBottom), 0) + 4
                stInfo = "K.TEMSİLCİ"
                xx1 = New Rectangle(35, lineTop, ListRow(i1).ClientRectangle.Right - 35, TextRenderer.MeasureText("A", MyFont).Height)

                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 10, lineTop))
                j = Color.Black
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                stInfo = ":"
                xx1 = New Rectangle(35 + 57, lineTop, ListRow(i1).ClientRectangle.Right - 35, TextRenderer.MeasureText("A", MyFont).Height)

                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 67, lineTop))
                j = Color.Black
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                ' The same demo behavior as for vasi: 'Gizli' has no parts, so the split line is
                ' skipped and the placeholder is drawn.
                stInfo = IIf(ModeDemo, "Gizli", ListObject.Rows(i1 - 1).Cells("temsilci").Value.ToString.Trim)

                ' Needs at least four '<#>' parts, 0 to 3, shown as name, part 1 in parentheses,
                ' address and phone.
                stInfo = Split(stInfo, "<#>")(0) & " (" & Split(stInfo, "<#>")(1) & ") Adres: " & Split(stInfo, "<#>")(2) & " Tel: " & Split(stInfo, "<#>")(3)

                xx1 = New Rectangle(35 + 63, lineTop, ListRow(i1).ClientRectangle.Right - 98, TextRenderer.MeasureText("A", MyFont).Height)

                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 73, lineTop))
                j = Color.DarkGreen
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                fieldAreas = fieldAreas & IIf(fieldAreas <> "", "#", "") & (xx1.Left + 3) & "," & xx1.Top & "," & (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & xx1.Bottom & ",1,0," & j.R & "-" & j.G & "-" & j.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "temsilci" & "<TEXT>" & stInfo

                lineTop = lineTop + TextRenderer.MeasureText("A", MyFont).Height + 2
                leftBottom = lineTop

            End If


            'vekil
            If Not ListObject.Rows(i1 - 1).Cells("vekil").Value.ToString.Trim = "" Then
                ' vekil uses the temsilci layout and the same four-part value, drawn in DarkOrchid
                ' below any earlier full-width lines.
                lineTop = IIf(leftBottom > 0 Or rightBottom > 0, IIf(leftBottom > rightBottom, leftBottom, rightBottom), 0) + 4
                stInfo = "VEKİL"
                xx1 = New Rectangle(35, lineTop, ListRow(i1).ClientRectangle.Right - 35, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 10, lineTop))
                j = Color.Black
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                stInfo = ":"
                xx1 = New Rectangle(35 + 57, lineTop, ListRow(i1).ClientRectangle.Right - 35, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 67, lineTop))
                j = Color.Black
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                stInfo = IIf(ModeDemo, "Gizli", ListObject.Rows(i1 - 1).Cells("vekil").Value.ToString.Trim)

                stInfo = Split(stInfo, "<#>")(0) & " (" & Split(stInfo, "<#>")(1) & ") Adres: " & Split(stInfo, "<#>")(2) & " Tel: " & Split(stInfo, "<#>")(3)

                xx1 = New Rectangle(35 + 63, lineTop, ListRow(i1).ClientRectangle.Right - 98, TextRenderer.MeasureText("A", MyFont).Height)
                y1 = ColorTranslator.FromOle(GetPixel(ConDC, 35 + 73, lineTop))
                j = Color.DarkOrchid
                TextRenderer.DrawText(g1, stInfo, MyFont, xx1, IIf(ForPrint, Color.Black, j), Flags)
                fieldAreas = fieldAreas & IIf(fieldAreas <> "", "#", "") & (xx1.Left + 3) & "," & xx1.Top & "," & (xx1.Left + TextRenderer.MeasureText(stInfo, MyFont).Width - 6) & "," & xx1.Bottom & ",1,0," & j.R & "-" & j.G & "-" & j.B & "," & y1.R & "-" & y1.G & "-" & y1.B & "," & "vekil" & "<TEXT>" & stInfo

                lineTop = lineTop + TextRenderer.MeasureText("A", MyFont).Height + 2
                leftBottom = lineTop
            End If

            ' The panel's Tag gets this paint's field list, replacing the one from the previous
            ' paint.
            ListRow(i1).Tag = fieldAreas

            Flags = TextFormatFlags.Default
            ' Both fonts are created anew on every paint, so they are disposed here.
            MyFont.Dispose() : MyFont = Nothing
            Font1.Dispose() : Font1 = Nothing
            ' Hands back the device context from GetDC. ConDC was held as Long, so it is wrapped
            ' in an IntPtr for the call.
            ReleaseDC(ListRow(i1).Handle, New IntPtr(ConDC))
        End If
    End Sub


End Class
