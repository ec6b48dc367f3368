' Renders a paragraph markup string into page images for ImgFrm and, when the text in Sicil is
' found on a page, positions a signature image from the SQLite TC table over it. CreateTIF first
' rewrites each <paragraph> line into a header holding alignment, indents and tab stops, converted
' to 144 dpi pixels, followed by the content with each styled word tagged as <~>flags</~>word. It
' then walks those lines and lays words out one by one on a single reused bitmap with a shared x/y
' cursor. When the cursor passes the bottom margin, the bitmap is copied into ImgFrm.ImgPages(Sx),
' cleared, and Sx moves to the next page. Alignment 0 draws words as they come; 1 and 2 measure
' each line in a first pass and draw centered or right-aligned in a second; 3 stores lines first
' and then justifies them. The last Sicil match is kept in RS, which after layout drives the
' database lookup and the signature placement.
Imports System.Data.SQLite
Imports System.IO
Imports System.Globalization

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the page images from FormattedMetin, makes sure the folder of uFile exists, and hands
    ''' uFile and uEsas to ImgFrm.TxtPath. The pages are not saved to uFile here. All layout state
    ''' lives in locals. The results it leaves behind are the page images, the signature data in
    ''' ImgFrm and ImgFrm.Tag.
    ''' </summary>
    Private Sub CreateTIF(uFile As String, FormattedMetin As String, uEsas As String)

        ' Any runtime error from here on jumps to Hatali, which shows a message box, logs and
        ' closes the reader. A malformed paragraph therefore stops rendering for the whole
        ' document: for example an attribute without '=', an unparsable number or an unclosed
        ' <structure>. Pages already copied to ImgFrm stay as they are.
        On Error GoTo Hatali

        ' Most working values are Object, so arithmetic and comparisons on them are late-bound; y,
        ' for example, holds an Integer after the CInt in the justify branch and becomes a Double
        ' once 0.5 is added to it. RS starts empty, and its zero Left, Top and Width are what the
        ' signature step at the end reads as no match found.
        Dim x As Object, z As Object, t As Object, t2 As Object, l As Object, r As Object, o As Object, p As Object, s As Object, v As Object, m As Object, oBlok As Object, u As Object, y As Object, bStil As Object, Mx As Integer, Gx As Object, Gy As Object, Egy As Object, oSonuc As Object, K As Object, m2 As Object, Sx As Object, nKATMAN As Object, sicilWidth As Object, harfHeight As Object, j2() As String, w As String, RS As System.Drawing.Rectangle = New Rectangle(0, 0, 0, 0)
        ' All four margins use the same conversion as the paragraph attributes: scale by PtoP,
        ' round, multiply by 144/96 (the bitmap is set to 144 dpi below) and round again. If
        ' 70.875 * PtoP rounds to 71, the margin is CInt(10224 / 96) = CInt(106.5) = 106, because
        ' CInt rounds halves to even.
        Dim leftmargin As Double = CInt(144 * CInt(70.875 * PtoP) / 96)
        Dim rightmargin As Double = CInt(144 * CInt(70.875 * PtoP) / 96)
        Dim topmargin As Double = CInt(144 * CInt(70.875 * PtoP) / 96)
        Dim bottommargin As Double = CInt(144 * CInt(70.875 * PtoP) / 96)
        ' yGidenx and yGideny are the drawing cursor in bitmap pixels. They start at the top-left
        ' margin corner and are carried across paragraphs and pages, with yGideny reset to
        ' topmargin on every page break.
        Dim yGidenx As Double = leftmargin
        Dim yGideny As Double = topmargin


        Dim yKelime As String = ""
        Dim yStil As String = ""
        Dim aralik As Integer = 0

        Dim ident As Double = 0
        Dim leftident As Double = 0
        Dim rightident As Double = 0
        Dim tabsets As String = ""
        Dim ayracTABsets() As String = Nothing
        Dim firstlineindent As Double = 0
        Dim akykListe() As String = {}
        Dim yor As String = ""

        ' Removes runs of up to 100 spaces between a '>' and the next '<', so gaps between tags
        ' never become words later. The longest run is tried first, because a pattern with fewer
        ' spaces cannot match inside a longer run: the spaces must touch both the '>' and the '<'.
        ' Runs longer than 100 spaces are left as they are.
        For i As Integer = 100 To 1 Step -1
            t = ">" & Space(i) & "<"
            Do While InStr(1, FormattedMetin, t) > 0
                FormattedMetin = ReplaceStr(FormattedMetin, t, "><", 1, -1, CompareMethod.Text)
            Loop
        Next
        ' Creates the folder part of uFile, including any missing parents, before anything is
        ' rendered; nothing happens if the folder already exists.
        My.Computer.FileSystem.CreateDirectory(Path.GetDirectoryName(uFile))

        ' AkAkparagrafs collects one rewritten line per input line, each preceded by a newline, in
        ' the form 'alignment;firstIndent;leftIndent;rightIndent;tabs;hanging<~split~>content'.
        ' Empty input lines stay empty, so they later produce blank lines.
        Dim AkAkparagrafs As String = ""


        v = "<paragraph Alignment=" & Chr(34) & "3" & Chr(34) & ">"
        l = Nothing
        ' Each line of FormattedMetin is expected to hold one whole paragraph element: opening
        ' tag, content and closing tag.
        l = Split(FormattedMetin, vbNewLine)
        For Each s In l
            yStil = ""

            ' An empty line skips parsing; yStil stays empty and is still appended below, which
            ' gives a blank line in the output.
            If s <> "" Then
                s = ReplaceStr(s, "</paragraph>", "", 1, -1, CompareMethod.Text)
                ' Takes the opening tag up to the first '>' and drops '<paragraph', leaving only
                ' the attribute list. A line with no '>' makes Mid receive a negative length and
                ' goes to the error handler.
                v = ReplaceStr(Mid(s, 1, InStr(1, s, ">") - 1).Trim(), "<paragraph", "", 1, -1, CompareMethod.Text).Trim()
                ' Collapses double spaces and spaces around '=' until none remain, so that
                ' splitting on single spaces yields key=value tokens such as Alignment="1". A
                ' quoted value that itself contains a space is still split into two tokens.
                While InStr(1, v, "  ") > 0 Or InStr(1, v, "= ") > 0 Or InStr(1, v, " =") > 0
                    v = ReplaceStr(ReplaceStr(ReplaceStr(v, "  ", " ", 1, -1, CompareMethod.Text), " =", "=", 1, -1, CompareMethod.Text), "= ", "=", 1, -1, CompareMethod.Text)
                End While

                ' Attribute values are reset for every paragraph, so a missing attribute means 0
                ' or no tab stops rather than the previous paragraph's value.
                aralik = 0
                ident = 0
                leftident = 0
                rightident = 0
                tabsets = ""
                firstlineindent = 0
                ' akykListe first holds the attribute tokens; the layout branches below reuse it
                ' for per-line data.
                akykListe = Split(v, " ")

                For Each yor In akykListe
                    Dim yAnahtar As String = Split(yor, "=")(0).Trim.ToLower(CultureInfo.GetCultureInfo("EN"))
                    ' The value is everything after the first '=', with all double quotes removed;
                    ' a token without '=' has no index 1 and raises an error.
                    o = ReplaceStr(Split(yor, "=")(1).Trim, Chr(34), "", 1, -1, CompareMethod.Text).Trim()

                    Select Case yAnahtar
                        Case "alignment"
                            ' Every numeric conversion here first turns '.' into ',', so parsing
                            ' follows a culture that uses the comma as decimal separator. The
                            ' alignment number picks the layout branch later: 0 left, 1 centered,
                            ' 2 right, 3 justified. Any other value draws nothing for the
                            ' paragraph and does not move the cursor.
                            aralik = CInt(ReplaceStr(o, ".", ",", 1, -1, CompareMethod.Text))
                        Case "firstlineindent"
                            ' FirstLineIndent is stored in ident, which the layout adds only to
                            ' the first line of the paragraph (z = 0). For a value v the pixel
                            ' amount is CInt(144 * CInt(v * PtoP) / 96); if v * PtoP is 48, that
                            ' is 144 * 48 / 96 = 72.
                            ident = CInt(144 * CInt(CDbl(ReplaceStr(o, ".", ",", 1, -1, CompareMethod.Text)) * PtoP) / 96)
                        Case "leftindent"
                            leftident = CInt(144 * CInt(CDbl(ReplaceStr(o, ".", ",", 1, -1, CompareMethod.Text)) * PtoP) / 96)
                        Case "rightindent"
                            rightident = CInt(144 * CInt(CDbl(ReplaceStr(o, ".", ",", 1, -1, CompareMethod.Text)) * PtoP) / 96)
                        ' A tab set like "a:b,c:d" is rebuilt with the same ',' and ':'
                        ' separators, each number converted to pixels. If the four values times
                        ' PtoP are 20, 30, 40 and 50, the result is "30:45,60:75". Only the part
                        ' before the first ':' of each stop is used when tabs are laid out.
                        Case "tabset"
                            tabsets = ""
                            For Each tabItem As String In Split(o, ",")
                                p = ""
                                For Each tabDeger As String In Split(tabItem, ":")
                                    p = p & IIf(p <> "", ":", "") & CInt(144 * CInt(CDbl(ReplaceStr(tabDeger, ".", ",", 1, -1, CompareMethod.Text)) * PtoP) / 96)
                                Next
                                tabsets = tabsets & IIf(tabsets <> "", ",", "") & p
                            Next
                        ' Hanging is kept in firstlineindent, which despite its name is added only
                        ' to the wrapped lines after the first (z > 0). When positive, it also
                        ' serves as the target of every tab that has a stop.
                        Case "hanging"
                            firstlineindent = CInt(144 * CInt(CDbl(ReplaceStr(o, ".", ",", 1, -1, CompareMethod.Text)) * PtoP) / 96)
                    End Select
                Next


                ' yStil now holds the paragraph content after the opening tag; the closing tag was
                ' removed earlier.
                yStil = Mid(s, InStr(1, s, ">") + 1)

                ' Rewrites each <structure> block into plain words, each prefixed with a style
                ' marker. A block is read as <structure>words<...flags...></structure>. The text
                ' before the first '<' after the opening tag is the words; the rest, up to
                ' </structure>, holds the bold, italic, underline and strikethrough flags.
                If InStr(1, yStil, "<structure>", CompareMethod.Text) > 0 Then
                    t = InStr(1, yStil, "<structure>", CompareMethod.Text)
                    While t > 0
                        ' oBlok is the whole block including both tags and is the search text for
                        ' the replacement below. A block without </structure> gives Mid a negative
                        ' length and raises an error.
                        oBlok = Mid(yStil, t, (InStr(t, yStil, "</structure>", CompareMethod.Text) + Len("</structure>")) - t)
                        t2 = InStr(t + 1, yStil, "<", CompareMethod.Text)

                        yKelime = Mid(yStil, t2, InStr(t2, yStil, "</structure>", CompareMethod.Text) - t2)
                        bStil = ""
                        ' Each flag set to "true" adds one letter to bStil in the fixed order b,
                        ' i, u, s, so a bold italic block yields "bi". These letters are what
                        ' GetFont later receives as the style.
                        bStil = bStil & IIf(InStr(1, yKelime, "bold=" & Chr(34) & "true" & Chr(34), CompareMethod.Text) > 0, "b", "")
                        bStil = bStil & IIf(InStr(1, yKelime, "italic=" & Chr(34) & "true" & Chr(34), CompareMethod.Text) > 0, "i", "")
                        bStil = bStil & IIf(InStr(1, yKelime, "underline=" & Chr(34) & "true" & Chr(34), CompareMethod.Text) > 0, "u", "")
                        bStil = bStil & IIf(InStr(1, yKelime, "strikethrough=" & Chr(34) & "true" & Chr(34), CompareMethod.Text) > 0, "s", "")

                        w = Mid(yStil, t + Len("<structure>"), t2 - t - Len("<structure>"))
                        m = ""
                        ' Every word of the block gets its own marker, so the styling survives
                        ' when the line is later split into words. For the words "Ad Soyad" with
                        ' bold, m becomes "<~>b</~>Ad <~>b</~>Soyad"; an empty token from a double
                        ' space adds one extra space instead.
                        For Each yor In Split(w, " ")
                            If yor.Trim <> "" Then
                                m = m & IIf(m <> "", " ", "") & "<~>" & bStil & "</~>" & yor.Trim
                            Else
                                m = m & " "
                            End If
                        Next

                        ' All identical copies of the block are replaced at once, and the search
                        ' then restarts from the beginning, so the loop ends once no <structure>
                        ' tag is left. Text outside any block carries no marker and is drawn in
                        ' the regular font.
                        yStil = ReplaceStr(yStil, oBlok, m, 1, -1, CompareMethod.Text)

                        t = InStr(1, yStil, "<structure>", CompareMethod.Text)
                    End While

                End If

                ' Packs the paragraph settings in front of the content. With alignment 3, a
                ' first-line indent of 72, no side indents, no tabs and no hanging indent, the
                ' line begins "3;72;0;0;;0<~split~>". ';' can separate the fields because tab sets
                ' use only ',' and ':'.
                yStil = CStr(aralik) & ";" & CStr(ident) & ";" & CStr(leftident) & ";" & CStr(rightident) & ";" & tabsets & ";" & CStr(firstlineindent) & "<~split~>" & yStil
            End If
            AkAkparagrafs = AkAkparagrafs & vbNewLine & yStil
        Next
        ' One bitmap and one Graphics are reused for every page: a finished page is copied out and
        ' the bitmap cleared, so only the current page exists here at any time. The same Graphics
        ' also serves every text measurement.
        Using bmp As New Bitmap(1190, 1684, Imaging.PixelFormat.Format24bppRgb)
            bmp.SetResolution(144, 144)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                g.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit

                g.Clear(Color.White)
                ' ImgFrm is sized to the page width plus some room and to the screen's working
                ' height before any page is added.
                ImgFrm.Width = bmp.Width + 120
                ImgFrm.Height = Screen.PrimaryScreen.WorkingArea.Height
                ImgFrm.StartPosition = FormStartPosition.CenterScreen


                ' Sx is the zero-based index of the page being drawn; NewImg is called with the
                ' bitmap and that index each time a page begins.
                Sx = 0
                NewImg(bmp, Sx)



                ' Everything that draws and shows ImgFrm runs only if some paragraph produced
                ' content; otherwise RS stays empty and the signature step is skipped as well.
                If AkAkparagrafs.Trim <> "" Then
                    ' Removes the newline that the collecting loop put before the first line.
                    If Strings.Left(AkAkparagrafs, 2) = vbNewLine Then AkAkparagrafs = Mid(AkAkparagrafs, 3)
                    Dim uz As Integer = Len(AkAkparagrafs)
                    ' Inserts a space before every <~> marker that is not already preceded by a
                    ' space, a tab or the end of the <~split~> header. This makes each styled word
                    ' its own space-separated word even when a block followed text without a gap.
                    ' The scan runs from the end, so an insertion never shifts characters not yet
                    ' visited.
                    For i As Integer = uz To 1 Step -1

                        If Mid(AkAkparagrafs, i, 3) = "<~>" Then
                            If Mid(AkAkparagrafs, i - 1, 1) <> " " And Mid(AkAkparagrafs, i - 1, 1) <> vbTab And Mid(AkAkparagrafs, i - 9, 9) <> "<~split~>" Then
                                AkAkparagrafs = Mid(AkAkparagrafs, 1, i - 1) & " " & Mid(AkAkparagrafs, i)
                            End If
                        End If
                    Next

                    l = Nothing
                    l = Split(AkAkparagrafs, vbNewLine)


                    ' fnt is disposed and recreated for every word, so it always holds the font of
                    ' the word last measured or drawn. Blank lines and line advances use that
                    ' font's height.
                    Dim fnt As Font = New Font("Times New Roman", 12, FontStyle.Regular), brush As SolidBrush = New SolidBrush(Color.Black)
                    For Each s In l
                        If s <> "" Then
                            y = 0
                            z = 0
                            ' Every non-empty line has the header, because the collecting loop
                            ' adds it to each non-empty input line.
                            yKelime = Split(s, "<~split~>")(0)
                            s = Split(s, "<~split~>")(1)


                            ' The header fields are read back in the order they were packed. The
                            ' indents are already pixels, so they only pass through CDbl and CInt
                            ' again.
                            aralik = CInt(Split(yKelime, ";")(0).Trim())
                            ident = CInt(CDbl(Split(yKelime, ";")(1).Trim()))
                            leftident = CInt(CDbl(Split(yKelime, ";")(2).Trim()))
                            rightident = CInt(CDbl(Split(yKelime, ";")(3).Trim()))
                            ' An empty tab set still splits into one empty element, so
                            ' ayracTABsets always has at least index 0.
                            tabsets = Split(yKelime, ";")(4).Trim
                            ayracTABsets = Split(tabsets, ",")
                            firstlineindent = CInt(CDbl(Split(yKelime, ";")(5).Trim()))

                            ' z counts wrapped lines within the paragraph, with 0 as the first
                            ' line, and x counts the tabs met so far. x is not reset when a line
                            ' wraps, so the n-th tab of the paragraph always uses the n-th stop.
                            z = 0
                            x = 0
                            ' r is the x limit of every line: a word whose right end would pass it
                            ' starts a new line.
                            r = CInt(bmp.Width - (rightmargin + rightident))
                            Select Case aralik
                                Case 0
                                    ' Left alignment draws each word as soon as it is read,
                                    ' starting at the left margin plus the left indent plus the
                                    ' first-line indent.
                                    yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                    x = 0
                                    u = 1
                                    y = 0
                                    For oSira As Integer = 1 To Len(s)
                                        yKelime = ""
                                        w = ""
                                        ' A word ends at a space or tab, or at the last character,
                                        ' which is then kept in the word. A line with neither
                                        ' spaces nor tabs is taken whole as one word, and the loop
                                        ' is pushed past its end. u marks where the next word
                                        ' starts.
                                        If Mid(s, oSira, 1) = " " Or Mid(s, oSira, 1) = vbTab Or oSira >= Len(s) Or (InStr(1, s, " ") <= 0 And InStr(1, s, vbTab) <= 0) Then
                                            If (InStr(1, s, " ") <= 0 And InStr(1, s, vbTab) <= 0) Then
                                                w = s
                                                oSira = Len(s) + 1
                                            Else
                                                w = Mid(s, u, oSira - u + IIf(oSira >= Len(s), 1, 0))
                                                u = oSira + 1
                                            End If
                                            w = w.ToString.Trim
                                            If w <> "" Then


                                                K = CInt(bmp.Width - (leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + rightmargin + rightident))


                                                ' A marked word like "<~>bi</~>Ad" yields the style
                                                ' "bi" and the text "Ad"; an unmarked word is set in
                                                ' the regular font.
                                                If Strings.Left(w, 3) = "<~>" Then
                                                    yKelime = ReplaceStr(ReplaceStr(Mid(Split(w, "</~>")(0).Trim(), 4), "<~>", "", 1, -1, CompareMethod.Text), "</~>", "", 1, -1, CompareMethod.Text).Trim()
                                                    w = Split(w, "</~>")(1).Trim()
                                                    fnt.Dispose() : fnt = GetFont("Times New Roman", 12, yKelime)
                                                Else
                                                    fnt.Dispose() : fnt = GetFont("Times New Roman", 12, "")
                                                End If
                                                ' If a marker still appears inside the word, only
                                                ' the text after the first </~> is kept.
                                                If InStr(1, w, "</~>") > 0 Then
                                                    w = Split(w, "</~>")(1).Trim()
                                                End If


                                                ' The word gap is the width of "." in the font of
                                                ' the first word of each line. It is measured again
                                                ' on every wrap.
                                                If y <= 0 Then
                                                    y = GetTextWidth(g, bmp, ".", fnt, True)
                                                End If

                                                If w <> "" And w <> vbTab Then
                                                    m2 = GetTextWidth(g, bmp, w, fnt, True)
                                                    ' Wrapping happens before drawing: z moves to the
                                                    ' next line, and x returns to the left edge with the
                                                    ' hanging indent now applied. A single word wider
                                                    ' than the line is still drawn and runs past r.
                                                    If yGidenx + GetTextWidth(g, bmp, w, fnt, True) > r Then
                                                        z = z + 1

                                                        yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                                        y = GetTextWidth(g, bmp, ".", fnt, True)
                                                        ' Page break: if one more line the height of "A"
                                                        ' would pass the bottom margin, the bitmap is copied
                                                        ' into ImgFrm.ImgPages(Sx) as its background and
                                                        ' cleared to white, and drawing continues at the top
                                                        ' of page Sx + 1. The same step closes each
                                                        ' paragraph and each blank line.
                                                        If yGideny + GetTextHeight(g, bmp, "A", fnt, True) > bmp.Height - bottommargin Then
                                                            ImgFrm.ImgPages(Sx).BackgroundImage = CType(bmp.Clone(), Image)
                                                            g.Clear(Color.White)
                                                            ImgFrm.ImgPages(Sx).Refresh()
                                                            Sx = Sx + 1
                                                            NewImg(bmp, Sx)
                                                            yGideny = topmargin
                                                        Else

                                                            yGideny = yGideny + GetTextHeight(g, bmp, "A", fnt, True)
                                                        End If
                                                    End If

                                                    ' A word containing Sicil, compared without regard
                                                    ' to case, records its top-left point in RS, with
                                                    ' the one-based page number in Width, so Width is
                                                    ' above zero even on the first page. A later match
                                                    ' overwrites an earlier one.
                                                    If InStr(1, w, Sicil, CompareMethod.Text) > 0 Then
                                                        RS = New Rectangle(CInt(yGidenx), CInt(yGideny), Sx + 1, 1)
                                                    End If
                                                    ' GenericTypographic drops the default padding
                                                    ' around the string, so the word is placed at the
                                                    ' cursor itself.
                                                    g.DrawString(w, fnt, brush, New Point(yGidenx, yGideny), StringFormat.GenericTypographic)
                                                    ' The cursor advances by the word's width plus one
                                                    ' gap, so a gap also follows the last word of a
                                                    ' line.
                                                    yGidenx = yGidenx + y + GetTextWidth(g, bmp, w, fnt, True)
                                                End If
                                            End If

                                            If Mid(s, oSira, 1) = vbTab And (Mid(s, oSira, 1) <> vbCr And Mid(s, oSira, 1) <> vbLf) Then

                                                If x > ayracTABsets.GetUpperBound(0) OrElse (firstlineindent <= 0 AndAlso ayracTABsets(x).Trim = "") Then
                                                    yGidenx = yGidenx + (y * 4)
                                                Else
                                                    If firstlineindent > 0 Then
                                                        If leftmargin + leftident + IIf(z = 0, ident, 0) + firstlineindent >= yGidenx Then
                                                            yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + firstlineindent
                                                        Else
                                                            yGidenx = yGidenx + (y * 4)
                                                        End If
                                                    Else
                                                        If leftmargin + leftident + IIf(z = 0, ident, 0) + CDbl(ReplaceStr(Split(ayracTABsets(x), ":")(0), ".", ",", 1, -1, CompareMethod.Text)) >= yGidenx Then
                                                            yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + CDbl(ReplaceStr(Split(ayracTABsets(x), ":")(0), ".", ",", 1, -1, CompareMethod.Text))
                                                        Else
                                                            yGidenx = yGidenx + (y * 4)
                                                        End If
                                                    End If
                                                End If
                                                x = x + 1
                                            End If
                                        End If
                                    Next

                                    ' After the last word the cursor goes down one line or to a
                                    ' new page, so the next paragraph starts on its own line.
                                    If yGideny + GetTextHeight(g, bmp, "A", fnt, True) > bmp.Height - bottommargin Then
                                        ImgFrm.ImgPages(Sx).BackgroundImage = CType(bmp.Clone(), Image)
                                        g.Clear(Color.White)
                                        ImgFrm.ImgPages(Sx).Refresh()
                                        Sx = Sx + 1
                                        NewImg(bmp, Sx)
                                        yGideny = topmargin
                                    Else
                                        yGideny = yGideny + GetTextHeight(g, bmp, "A", fnt, True)
                                    End If

                                ' Centered lines need their width before drawing, so the paragraph
                                ' is laid out twice. Pass Mx = 0 only measures and records one
                                ' entry per line in akykListe; pass Mx = 1 draws. Page breaks and
                                ' line advances happen only in pass 1, so measuring never moves
                                ' yGideny.
                                Case 1
                                    akykListe = Nothing
                                    ' z is 0 here, so akykListe starts with one slot; each wrap in
                                    ' pass 0 appends one more.
                                    ReDim akykListe(CInt(z))
                                    Mx = 0
                                    Do
                                        Gx = 0
                                        Gy = 0
                                        Egy = 0
                                        z = 0

                                        If Mx = 0 Then
                                            ' Pass 0 lays each line out from the plain left edge;
                                            ' the centering offset is applied only in pass 1, once
                                            ' the widths are known.
                                            yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                        Else
                                            K = CInt(bmp.Width - (leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + rightmargin + rightident))
                                            ' In pass 1 a line starts half of its spare width to
                                            ' the right of its left edge, taking the width from
                                            ' the entry "Egy;width;count". With K = 900 and a
                                            ' recorded width of 600, the line starts 150 pixels
                                            ' in.
                                            yGidenx = CInt(leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + ((K - CDbl(Split(akykListe(z), ";")(1).Trim())) / 2))
                                        End If
                                        y = 0
                                        u = 1
                                        x = 0
                                        For oSira As Integer = 1 To Len(s)
                                            yKelime = ""
                                            w = ""
                                            If Mid(s, oSira, 1) = " " Or Mid(s, oSira, 1) = vbTab Or oSira >= Len(s) Or (InStr(1, s, " ") <= 0 And InStr(1, s, vbTab) <= 0) Then
                                                If (InStr(1, s, " ") <= 0 And InStr(1, s, vbTab) <= 0) Then
                                                    w = s
                                                    oSira = Len(s) + 1
                                                Else
                                                    w = Mid(s, u, oSira - u + IIf(oSira >= Len(s), 1, 0))
                                                    u = oSira + 1
                                                End If
                                                w = w.ToString.Trim
                                                If w <> "" Then


                                                    K = CInt(bmp.Width - (leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + rightmargin + rightident))

                                                    If Strings.Left(w, 3) = "<~>" Then
                                                        yKelime = ReplaceStr(ReplaceStr(Mid(Split(w, "</~>")(0).Trim(), 4), "<~>", "", 1, -1, CompareMethod.Text), "</~>", "", 1, -1, CompareMethod.Text).Trim()
                                                        w = Split(w, "</~>")(1).Trim()
                                                        fnt.Dispose() : fnt = GetFont("Times New Roman", 12, yKelime)
                                                    Else
                                                        fnt.Dispose() : fnt = GetFont("Times New Roman", 12, "")
                                                    End If

                                                    If InStr(1, w, "</~>") > 0 Then
                                                        w = Split(w, "</~>")(1).Trim()
                                                    End If

                                                    If w <> "" And w <> vbTab Then

                                                        ' Pass 1 reads akykListe(z) for every line it
                                                        ' reaches, so its wraps have to fall at the same
                                                        ' words as in pass 0. In pass 0, each wrap stores
                                                        ' the finished line's entry before z moves on.
                                                        If yGidenx + GetTextWidth(g, bmp, w, fnt, True) > r Then
                                                            If Mx = 0 Then
                                                                ' Gx adds a gap for every word, so one gap is
                                                                ' removed to get the width from the first word's
                                                                ' left edge to the last word's right edge.
                                                                akykListe(z) = Egy & ";" & (Gx - y) & ";" & Gy
                                                            End If

                                                            z = z + 1
                                                            yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                                            Egy = 0
                                                            Gx = 0
                                                            Gy = 0
                                                            If Mx = 0 Then ReDim Preserve akykListe(CInt(z))
                                                            y = 0
                                                            If Mx = 0 Then
                                                                yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                                            Else
                                                                K = CInt(bmp.Width - (leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + rightmargin + rightident))
                                                                yGidenx = CInt(leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + ((K - CDbl(Split(akykListe(z), ";")(1).Trim())) / 2))
                                                            End If

                                                            If Mx = 1 And yGideny + GetTextHeight(g, bmp, "A", fnt, True) > bmp.Height - bottommargin Then
                                                                ImgFrm.ImgPages(Sx).BackgroundImage = CType(bmp.Clone(), Image)
                                                                g.Clear(Color.White)
                                                                ImgFrm.ImgPages(Sx).Refresh()
                                                                Sx = Sx + 1
                                                                NewImg(bmp, Sx)
                                                                yGideny = topmargin
                                                            ElseIf Mx = 1 Then
                                                                yGideny = yGideny + GetTextHeight(g, bmp, "A", fnt, True)

                                                            End If

                                                        End If

                                                        If InStr(1, w, Sicil, CompareMethod.Text) > 0 Then
                                                            RS = New Rectangle(CInt(yGidenx), CInt(yGideny), Sx + 1, 1)

                                                        End If


                                                        If y <= 0 Then
                                                            y = GetTextWidth(g, bmp, ".", fnt, True)
                                                        End If
                                                        ' Pass 0 accumulates Gy (the count of words not
                                                        ' followed by a tab), Gx (widths plus gaps) and Egy
                                                        ' (widths alone). Only the drawing is limited to
                                                        ' pass 1; the cursor moves in both passes so the
                                                        ' wrap tests see the same positions.
                                                        If (Mx = 0) Then
                                                            If (Mid(s, oSira, 1) <> vbTab) Then Gy = Gy + 1
                                                        End If
                                                        If Mx = 1 Then g.DrawString(w, fnt, brush, New Point(yGidenx, yGideny), StringFormat.GenericTypographic)
                                                        yGidenx = yGidenx + y + GetTextWidth(g, bmp, w, fnt, True)
                                                        If Mx = 0 Then Gx = Gx + (y + GetTextWidth(g, bmp, w, fnt, True))
                                                        If Mx = 0 Then Egy = Egy + GetTextWidth(g, bmp, w, fnt, True)

                                                    End If

                                                End If

                                                If Mid(s, oSira, 1) = vbTab And (Mid(s, oSira, 1) <> vbCr And Mid(s, oSira, 1) <> vbLf) Then

                                                    If x > ayracTABsets.GetUpperBound(0) OrElse (firstlineindent <= 0 AndAlso ayracTABsets(x).Trim = "") Then
                                                        yGidenx = yGidenx + (y * 4)
                                                    Else
                                                        If firstlineindent > 0 Then
                                                            If leftmargin + leftident + IIf(z = 0, ident, 0) + firstlineindent >= yGidenx Then
                                                                yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + firstlineindent
                                                            Else
                                                                yGidenx = yGidenx + (y * 4)
                                                            End If
                                                        Else
                                                            If leftmargin + leftident + IIf(z = 0, ident, 0) + CDbl(ReplaceStr(Split(ayracTABsets(x), ":")(0), ".", ",", 1, -1, CompareMethod.Text)) >= yGidenx Then
                                                                yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + CDbl(ReplaceStr(Split(ayracTABsets(x), ":")(0), ".", ",", 1, -1, CompareMethod.Text))
                                                            Else
                                                                yGidenx = yGidenx + (y * 4)
                                                            End If
                                                        End If
                                                    End If
                                                    x = x + 1
                                                End If
                                            End If
                                        Next

                                        ' The last line of the paragraph never triggers a wrap, so
                                        ' its entry is stored here after the word loop.
                                        If Mx = 0 Then akykListe(z) = Egy & ";" & (Gx - y) & ";" & Gy
                                        Egy = 0
                                        Gx = 0
                                        Gy = 0
                                        If Mx = 0 Then
                                            yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                        Else
                                            K = CInt(bmp.Width - (leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + rightmargin + rightident))
                                            yGidenx = CInt(leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + ((K - CDbl(Split(akykListe(z), ";")(1).Trim())) / 2))
                                        End If
                                        ' Only pass 1 moves yGideny down after the paragraph's
                                        ' final line or starts a new page; pass 0 leaves the
                                        ' vertical position untouched.
                                        If Mx = 1 And yGideny + GetTextHeight(g, bmp, "A", fnt, True) > bmp.Height - bottommargin Then
                                            ImgFrm.ImgPages(Sx).BackgroundImage = CType(bmp.Clone(), Image)
                                            g.Clear(Color.White)
                                            ImgFrm.ImgPages(Sx).Refresh()
                                            Sx = Sx + 1
                                            NewImg(bmp, Sx)
                                            yGideny = topmargin
                                        ElseIf Mx = 1 Then
                                            yGideny = yGideny + GetTextHeight(g, bmp, "A", fnt, True)

                                        End If
                                        ' The loop body runs exactly twice, with Mx = 0 and then
                                        ' Mx = 1.
                                        Mx = Mx + 1
                                    Loop While Mx <= 1

                                ' Right alignment uses the same two passes as centering; only the
                                ' start of each line differs.
                                Case 2
                                    akykListe = Nothing
                                    ReDim akykListe(CInt(z))
                                    Mx = 0
                                    Do
                                        Gx = 0
                                        Gy = 0
                                        Egy = 0

                                        z = 0
                                        yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                        ' In pass 1 a line starts at r minus its recorded width,
                                        ' so its last word ends at r: a 400-pixel line with r =
                                        ' 1084 starts at 684.
                                        If Mx = 1 Then yGidenx = r - CInt(CDbl(Split(akykListe(z), ";")(1).Trim()))
                                        y = 0
                                        u = 1
                                        x = 0
                                        For oSira As Integer = 1 To Len(s)
                                            yKelime = ""
                                            w = ""
                                            If Mid(s, oSira, 1) = " " Or Mid(s, oSira, 1) = vbTab Or oSira >= Len(s) Or (InStr(1, s, " ") <= 0 And InStr(1, s, vbTab) <= 0) Then
                                                If (InStr(1, s, " ") <= 0 And InStr(1, s, vbTab) <= 0) Then
                                                    w = s
                                                    oSira = Len(s) + 1
                                                Else
                                                    w = Mid(s, u, oSira - u + IIf(oSira >= Len(s), 1, 0))
                                                    u = oSira + 1
                                                End If
                                                w = w.ToString.Trim
                                                If w <> "" Then

                                                    If Strings.Left(w, 3) = "<~>" Then
                                                        yKelime = ReplaceStr(ReplaceStr(Mid(Split(w, "</~>")(0).Trim(), 4), "<~>", "", 1, -1, CompareMethod.Text), "</~>", "", 1, -1, CompareMethod.Text).Trim()
                                                        w = Split(w, "</~>")(1).Trim()
                                                        fnt.Dispose() : fnt = GetFont("Times New Roman", 12, yKelime)
                                                    Else
                                                        fnt.Dispose() : fnt = GetFont("Times New Roman", 12, "")
                                                    End If

                                                    If InStr(1, w, "</~>") > 0 Then
                                                        w = Split(w, "</~>")(1).Trim()
                                                    End If

                                                    If w <> "" And w <> vbTab Then
                                                        If yGidenx + GetTextWidth(g, bmp, w, fnt, True) > r Then
                                                            If Mx = 0 Then akykListe(z) = Egy & ";" & (Gx - y) & ";" & Gy
                                                            z = z + 1
                                                            yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                                            Egy = 0
                                                            Gx = 0
                                                            Gy = 0
                                                            If Mx = 0 Then ReDim Preserve akykListe(CInt(z))
                                                            y = 0
                                                            If Mx = 1 Then yGidenx = r - CInt(CDbl(Split(akykListe(z), ";")(1).Trim()))


                                                            If Mx = 1 And yGideny + GetTextHeight(g, bmp, "A", fnt, True) > bmp.Height - bottommargin Then
                                                                ImgFrm.ImgPages(Sx).BackgroundImage = CType(bmp.Clone(), Image)
                                                                g.Clear(Color.White)
                                                                ImgFrm.ImgPages(Sx).Refresh()
                                                                Sx = Sx + 1
                                                                NewImg(bmp, Sx)
                                                                yGideny = topmargin
                                                            ElseIf Mx = 1 Then
                                                                yGideny = yGideny + GetTextHeight(g, bmp, "A", fnt, True)
                                                            End If

                                                        End If

                                                        If InStr(1, w, Sicil, CompareMethod.Text) > 0 Then
                                                            RS = New Rectangle(CInt(yGidenx), CInt(yGideny), Sx + 1, 1)
                                                        End If

                                                        If y <= 0 Then
                                                            y = GetTextWidth(g, bmp, ".", fnt, True)
                                                        End If
                                                        If Mx = 0 Then
                                                            If (Mid(s, oSira, 1) <> vbTab) Then Gy = Gy + 1

                                                        End If
                                                        If Mx = 1 Then g.DrawString(w, fnt, brush, New Point(yGidenx, yGideny), StringFormat.GenericTypographic)
                                                        yGidenx = yGidenx + y + GetTextWidth(g, bmp, w, fnt, True)
                                                        If Mx = 0 Then Gx = Gx + (y + GetTextWidth(g, bmp, w, fnt, True))
                                                        If Mx = 0 Then Egy = Egy + GetTextWidth(g, bmp, w, fnt, True)

                                                    End If

                                                End If

                                                If Mid(s, oSira, 1) = vbTab And (Mid(s, oSira, 1) <> vbCr And Mid(s, oSira, 1) <> vbLf) Then

                                                    If x > ayracTABsets.GetUpperBound(0) OrElse (firstlineindent <= 0 AndAlso ayracTABsets(x).Trim = "") Then
                                                        yGidenx = yGidenx + (y * 4)
                                                    Else
                                                        If firstlineindent > 0 Then
                                                            If leftmargin + leftident + IIf(z = 0, ident, 0) + firstlineindent >= yGidenx Then
                                                                yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + firstlineindent
                                                            Else
                                                                yGidenx = yGidenx + (y * 4)
                                                            End If
                                                        Else
                                                            If leftmargin + leftident + IIf(z = 0, ident, 0) + CDbl(ReplaceStr(Split(ayracTABsets(x), ":")(0), ".", ",", 1, -1, CompareMethod.Text)) >= yGidenx Then
                                                                yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + CDbl(ReplaceStr(Split(ayracTABsets(x), ":")(0), ".", ",", 1, -1, CompareMethod.Text))
                                                            Else
                                                                yGidenx = yGidenx + (y * 4)
                                                            End If
                                                        End If
                                                    End If
                                                    x = x + 1
                                                End If
                                            End If
                                        Next

                                        If Mx = 0 Then akykListe(z) = Egy & ";" & (Gx - y) & ";" & Gy
                                        Egy = 0
                                        Gx = 0
                                        Gy = 0

                                        If Mx = 1 Then yGidenx = r - CInt(CDbl(Split(akykListe(z), ";")(1).Trim()))
                                        If Mx = 1 And yGideny + GetTextHeight(g, bmp, "A", fnt, True) > bmp.Height - bottommargin Then
                                            ImgFrm.ImgPages(Sx).BackgroundImage = CType(bmp.Clone(), Image)
                                            g.Clear(Color.White)
                                            ImgFrm.ImgPages(Sx).Refresh()
                                            Sx = Sx + 1
                                            NewImg(bmp, Sx)
                                            yGideny = topmargin
                                        ElseIf Mx = 1 Then
                                            yGideny = yGideny + GetTextHeight(g, bmp, "A", fnt, True)
                                        End If
                                        Mx = Mx + 1
                                    Loop While Mx <= 1

                                ' Justified paragraphs are first broken into lines and stored;
                                ' then each stored line is drawn with a gap chosen to fill it.
                                Case 3
                                    akykListe = Nothing
                                    ReDim akykListe(CInt(z))
                                    z = 0
                                    u = 1
                                    oSonuc = ""
                                    y = 0
                                    yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                    For oSira As Integer = 1 To Len(s)
                                        yKelime = ""
                                        w = ""
                                        If Mid(s, oSira, 1) = " " Or Mid(s, oSira, 1) = vbTab Or oSira >= Len(s) Or (InStr(1, s, " ") <= 0 And InStr(1, s, vbTab) <= 0) Then
                                            If (InStr(1, s, " ") <= 0 And InStr(1, s, vbTab) <= 0) Then
                                                w = s
                                                oSira = Len(s) + 1
                                            Else
                                                w = Mid(s, u, oSira - u + IIf(oSira >= Len(s), 1, 0))
                                                u = oSira + 1
                                            End If
                                            ' Tabs act only as word separators here; no tab stop
                                            ' is applied to justified text.
                                            If Mid(s, oSira, 1) = vbTab Then w = ReplaceStr(w, vbTab, " ", 1, -1, CompareMethod.Text)
                                            w = w.ToString.Trim
                                            If w <> "" Then


                                                K = CInt(bmp.Width - (leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + rightmargin + rightident))

                                                If Strings.Left(w, 3) = "<~>" Then
                                                    yKelime = ReplaceStr(ReplaceStr(Mid(Split(w, "</~>")(0).Trim(), 4), "<~>", "", 1, -1, CompareMethod.Text), "</~>", "", 1, -1, CompareMethod.Text).Trim()
                                                Else
                                                    yKelime = ""
                                                End If
                                                fnt.Dispose() : fnt = GetFont("Times New Roman", 12, yKelime)
                                                If InStr(1, w, "</~>") > 0 Then
                                                    w = Split(w, "</~>")(1).Trim()
                                                End If

                                                If w <> "" And w <> vbTab Then
                                                    ' The wrap test includes the gap before the word and
                                                    ' uses >=, so a word that would end exactly at r
                                                    ' moves to the next line.
                                                    If yGidenx + y + GetTextWidth(g, bmp, w, fnt, True) >= r Then

                                                        ' The finished line's entries are stored, and a new
                                                        ' empty slot is opened for the next line.
                                                        akykListe(z) = oSonuc
                                                        z = z + 1
                                                        yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                                        ReDim Preserve akykListe(CInt(z))
                                                        akykListe(z) = ""
                                                        oSonuc = ""
                                                        y = 0
                                                    End If

                                                    ' Each word is stored as
                                                    ' 'name~size~bold~italic~underline~strikeout~text'
                                                    ' from the font just built, and the words of a line
                                                    ' are joined by <#>. This lets the word be redrawn
                                                    ' later without calling GetFont again.
                                                    oSonuc = oSonuc & IIf(oSonuc <> "", "<#>", "") & fnt.Name & "~" & fnt.Size.ToString & "~" & fnt.Bold.ToString & "~" & fnt.Italic.ToString & "~" & fnt.Underline.ToString & "~" & fnt.Strikeout.ToString & "~" & w

                                                    yGidenx = yGidenx + (y + GetTextWidth(g, bmp, w, fnt, True))
                                                    ' Here y is measured once per line, after the first
                                                    ' word, and serves only the wrap test; the drawing
                                                    ' gap is worked out again per line below.
                                                    If y <= 0 Then y = GetTextWidth(g, bmp, ".", fnt, True)

                                                End If
                                            End If
                                        End If
                                    Next
                                    ' The last line is stored after the loop, since no wrap stores
                                    ' it.
                                    akykListe(z) = oSonuc

                                    ' For each stored line, Egy becomes the sum of the word widths
                                    ' and Gx the widths plus gaps.
                                    For z = akykListe.GetLowerBound(0) To akykListe.GetUpperBound(0)
                                        K = CInt(bmp.Width - (leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0) + rightmargin + rightident))
                                        j2 = Split(akykListe(z), "<#>")
                                        Egy = 0
                                        Gx = 0
                                        y = 0
                                        For Each w In j2
                                            If Split(w, "~")(6).Trim <> "" Then
                                                Dim e As FontStyle = FontStyle.Regular
                                                If Split(w, "~")(2) = "True" Then e = e Or FontStyle.Bold
                                                If Split(w, "~")(3) = "True" Then e = e Or FontStyle.Italic
                                                If Split(w, "~")(4) = "True" Then e = e Or FontStyle.Underline
                                                If Split(w, "~")(5) = "True" Then e = e Or FontStyle.Strikeout

                                                fnt.Dispose() : fnt = New Font(Split(w, "~")(0).Trim(), CSng(Split(w, "~")(1)), e)

                                                m2 = GetTextWidth(g, bmp, Split(w, "~")(6).Trim, fnt, True)
                                                Egy = Egy + m2
                                                ' The first word adds no gap, because y stays 0
                                                ' until after that word is measured.
                                                Gx = Gx + y + m2
                                                If y <= 0 Then y = GetTextWidth(g, bmp, ".", fnt, True)

                                            End If
                                        Next
                                        If j2.Count > 1 Then
                                            Gx = Gx - y
                                        End If
                                        If (Gx > (K / 100) * 90 Or z < akykListe.GetUpperBound(0)) = False Then
                                            ' Natural drawing uses one gap, measured with the font
                                            ' left over from the measuring loop, which is the last
                                            ' word's font.
                                            y = GetTextWidth(g, bmp, ".", fnt, True)
                                            yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                            For Each w In j2
                                                If Split(w, "~")(6).Trim <> "" Then
                                                    Dim e As FontStyle = FontStyle.Regular
                                                    If Split(w, "~")(2) = "True" Then e = e Or FontStyle.Bold
                                                    If Split(w, "~")(3) = "True" Then e = e Or FontStyle.Italic
                                                    If Split(w, "~")(4) = "True" Then e = e Or FontStyle.Underline
                                                    If Split(w, "~")(5) = "True" Then e = e Or FontStyle.Strikeout

                                                    fnt.Dispose() : fnt = New Font(Split(w, "~")(0).Trim(), CSng(Split(w, "~")(1)), e)

                                                    If InStr(1, Split(w, "~")(6).Trim, Sicil, CompareMethod.Text) > 0 Then
                                                        RS = New Rectangle(CInt(yGidenx), CInt(yGideny), Sx + 1, 1)
                                                    End If
                                                    g.DrawString(Split(w, "~")(6).Trim, fnt, brush, CSng(yGidenx), CSng(yGideny), StringFormat.GenericTypographic)
                                                    yGidenx = yGidenx + (y + GetTextWidth(g, bmp, Split(w, "~")(6).Trim, fnt, True))
                                                End If
                                            Next
                                        Else
                                            ' The justify gap starts as the spare width divided by
                                            ' the number of gaps: K = 900, Egy = 780 and five
                                            ' words give 120 / 4 = 30. Math.Max keeps a one-word
                                            ' line from dividing by zero.
                                            y = CInt((K - Egy) / Math.Max(j2.GetUpperBound(0), 1))

                                            ' The gap then grows in steps of 0.5 until a trial
                                            ' layout, which adds the gap before every word,
                                            ' reaches r. The trial uses a temporary font per word
                                            ' and leaves fnt untouched.
                                            Do
                                                yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                                For Each w In j2
                                                    If Split(w, "~")(6).Trim <> "" Then
                                                        Dim e As FontStyle = FontStyle.Regular
                                                        If Split(w, "~")(2) = "True" Then e = e Or FontStyle.Bold
                                                        If Split(w, "~")(3) = "True" Then e = e Or FontStyle.Italic
                                                        If Split(w, "~")(4) = "True" Then e = e Or FontStyle.Underline
                                                        If Split(w, "~")(5) = "True" Then e = e Or FontStyle.Strikeout

                                                        Using fntOlcu As New Font(Split(w, "~")(0).Trim(), CSng(Split(w, "~")(1)), e)
                                                            yGidenx = yGidenx + (y + GetTextWidth(g, bmp, Split(w, "~")(6).Trim, fntOlcu, True))
                                                        End Using
                                                    End If
                                                Next
                                                If yGidenx >= r Then Exit Do

                                                y = y + 0.5
                                            Loop Until yGidenx >= r

                                            ' If the trial overshoots r by more than the width of
                                            ' ".", the gap is cut back by one pixel.
                                            If yGidenx - r > GetTextWidth(g, bmp, ".", fnt, True) Then y = y - 1

                                            yGidenx = leftmargin + leftident + IIf(z = 0, ident, 0) + IIf(z > 0, firstlineindent, 0)
                                            For iK As Integer = j2.GetLowerBound(0) To j2.GetUpperBound(0)
                                                w = j2(iK)
                                                If Split(w, "~")(6).Trim <> "" Then
                                                    Dim e As FontStyle = FontStyle.Regular
                                                    If Split(w, "~")(2) = "True" Then e = e Or FontStyle.Bold
                                                    If Split(w, "~")(3) = "True" Then e = e Or FontStyle.Italic
                                                    If Split(w, "~")(4) = "True" Then e = e Or FontStyle.Underline
                                                    If Split(w, "~")(5) = "True" Then e = e Or FontStyle.Strikeout

                                                    fnt.Dispose() : fnt = New Font(Split(w, "~")(0).Trim(), CSng(Split(w, "~")(1)), e)
                                                    If InStr(1, Split(w, "~")(6).Trim, Sicil, CompareMethod.Text) > 0 Then
                                                        RS = New Rectangle(CInt(yGidenx), CInt(yGideny), Sx + 1, 1)
                                                    End If
                                                    ' The last word is drawn flush against r, one pixel
                                                    ' inside, whatever the gap. Rounding in y therefore
                                                    ' only changes the space before that word, and the
                                                    ' right edge lines up.
                                                    If iK = j2.GetUpperBound(0) Then
                                                        g.DrawString(Split(w, "~")(6).Trim, fnt, brush, CSng(r - (GetTextWidth(g, bmp, Split(w, "~")(6).Trim, fnt, True) + 1)), CSng(yGideny), StringFormat.GenericTypographic)
                                                    Else
                                                        g.DrawString(Split(w, "~")(6).Trim, fnt, brush, CSng(yGidenx), CSng(yGideny), StringFormat.GenericTypographic)
                                                        yGidenx = yGidenx + (y + GetTextWidth(g, bmp, Split(w, "~")(6).Trim, fnt, True))
                                                    End If
                                                End If
                                            Next

                                        End If
                                        ' Each justified line, whether spread or natural, is
                                        ' followed by a line advance or a page break.
                                        If yGideny + GetTextHeight(g, bmp, "A", fnt, True) > bmp.Height - bottommargin Then
                                            ImgFrm.ImgPages(Sx).BackgroundImage = CType(bmp.Clone(), Image)
                                            g.Clear(Color.White)
                                            ImgFrm.ImgPages(Sx).Refresh()
                                            Sx = Sx + 1
                                            NewImg(bmp, Sx)
                                            yGideny = topmargin
                                        Else
                                            yGideny = yGideny + GetTextHeight(g, bmp, "A", fnt, True)
                                        End If

                                    Next

                            End Select

                        Else
                            ' An empty paragraph advances one line using the height of the last
                            ' font used, or starts a new page.
                            yGidenx = leftmargin
                            If yGideny + GetTextHeight(g, bmp, "A", fnt, True) > bmp.Height - bottommargin Then
                                ImgFrm.ImgPages(Sx).BackgroundImage = CType(bmp.Clone(), Image)
                                g.Clear(Color.White)
                                ImgFrm.ImgPages(Sx).Refresh()
                                Sx = Sx + 1
                                NewImg(bmp, Sx)
                                yGideny = topmargin
                            Else
                                yGideny = yGideny + GetTextHeight(g, bmp, "A", fnt, True)
                            End If
                        End If
                    Next
                    If fnt IsNot Nothing Then fnt.Dispose()

                    ' The final page is never copied by a page break, so it is copied here into
                    ' ImgPages(Sx) as a fresh Bitmap. That copy does not depend on bmp, which is
                    ' cleared next.
                    Using x2 As Bitmap = New Bitmap(CType(bmp.Clone(), Image))
                        ImgFrm.ImgPages(Sx).BackgroundImage = New Bitmap(x2)
                    End Using

                    ' nKATMAN is set to an empty string, so the label passed to WriteLog is just
                    ' the method's name, "CreateTIF".
                    If Err.Number <> 0 Then nKATMAN = "" : WriteLog(Err, nKATMAN & IIf(nKATMAN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(nKATMAN <> "", ")", ""), "")


                    ' bmp is cleared after its copy; g and bmp stay in use for the text
                    ' measurements in the signature step.
                    g.Clear(Color.White)

                    ImgFrm.TxtPath.Text = uFile
                    ImgFrm.TxtPath.Tag = uEsas


                    ImgFrm.ImgPages(Sx).Refresh()

                    ' ImgFrm is shown modeless, with this form as its owner.
                    ImgFrm.Show(Me)
                End If

                ' The signature step runs only when a Sicil match was recorded away from the top
                ' and left edges. RS.Width, the one-based page number, is at least 1 for any
                ' match.
                If RS.Left > 0 And RS.Top > 0 And RS.Width > 0 Then
                    ' The signature image and the sicil text are read from TC for the row whose
                    ' tcMe equals txtTC.Text, which is passed as a parameter.
                    Command = New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "select imza,sicil from TC where tcMe=@tcMe"}
                    Command.Parameters.AddWithValue("@tcMe", txtTC.Text)
                    ' A reader still open from an earlier query is closed first, since rd is not
                    ' local to this method.
                    If rd IsNot Nothing AndAlso Not rd.IsClosed Then rd.Close()
                    rd = Command.ExecuteReader()
                    If rd.HasRows Then
                        While rd.Read()
                            Dim imza() As Byte = Nothing
                            ' A NULL imza comes back as DBNull and leaves imza Nothing: the page goes
                            ' on without a signature.
                            imza = TryCast(rd("imza"), Byte())
                            If imza IsNot Nothing Then
                                ' The sicil width and the height of "A" position the image. It is
                                ' centered horizontally on the match's left plus half the sicil
                                ' width, with its middle one letter height above the match's top.
                                ' With RS.Left 500, sicilWidth 80 and an image 200 wide, Left is
                                ' 500 + 40 - 100 = 440; with RS.Top 1200, a letter height of 30
                                ' and an image 100 high, Top is 1200 - 30 - 50 = 1120.
                                sicilWidth = GetTextWidth(g, bmp, CStr(rd("sicil")), Nothing, True)
                                harfHeight = GetTextHeight(g, bmp, "A", Nothing, True)
                                Using ms As New MemoryStream(imza)
                                    ' ImzaBitmap gets one slot per page up to Sx, keeping existing
                                    ' entries. The signature data goes into slot RS.Width - 1, the
                                    ' zero-based page of the match.
                                    ReDim Preserve ImgFrm.ImzaBitmap(CInt(Sx))
                                    ' The decoded image is cloned before the MemoryStream is
                                    ' released at End Using.
                                    ImgFrm.ImzaOriginalBitmap = CType(Image.FromStream(ms).Clone(), Bitmap)
                                    ' The colour of pixel (1, 1) is made transparent across the
                                    ' whole image, so that colour disappears wherever it occurs.
                                    ' An image smaller than 2 by 2 pixels raises an error here.
                                    ImgFrm.ImzaOriginalBitmap.MakeTransparent(ImgFrm.ImzaOriginalBitmap.GetPixel(1, 1))
                                    ImgFrm.ImzaBitmap(RS.Width - 1).Width = ImgFrm.ImzaOriginalBitmap.Width
                                    ImgFrm.ImzaBitmap(RS.Width - 1).Height = ImgFrm.ImzaOriginalBitmap.Height
                                    ImgFrm.ImzaBitmap(RS.Width - 1).PageIndex = RS.Width - 1
                                    ImgFrm.ImzaBitmap(RS.Width - 1).Left = RS.Left + sicilWidth / 2 - ImgFrm.ImzaBitmap(RS.Width - 1).Width / 2
                                    ImgFrm.ImzaBitmap(RS.Width - 1).Top = RS.Top - harfHeight - ImgFrm.ImzaBitmap(RS.Width - 1).Height / 2
                                End Using
                                If Err.Number <> 0 Then nKATMAN = "" : WriteLog(Err, nKATMAN & IIf(nKATMAN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(nKATMAN <> "", ")", ""), "")

                                If ImgFrm.ImzaOriginalBitmap IsNot Nothing Then
                                    ImgFrm.Tag = ""
                                    ' Draws the signature straight onto the matching page control
                                    ' with CreateGraphics. This drawing is not part of the
                                    ' BackgroundImage, so a later repaint of the control removes
                                    ' it. For every page, ImgFrm.Tag gains a record
                                    ' "page;left;top;width;height" from ImzaBitmap, with records
                                    ' separated by '~'.
                                    For iP As Integer = ImgFrm.ImgPages.GetLowerBound(0) To ImgFrm.ImgPages.GetUpperBound(0)
                                        Using gr As Graphics = ImgFrm.ImgPages(iP).CreateGraphics()
                                            gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                                            gr.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                                            gr.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                                            If iP = RS.Width - 1 Then gr.DrawImage(ImgFrm.ImzaOriginalBitmap, ImgFrm.ImzaBitmap(iP).Left, ImgFrm.ImzaBitmap(iP).Top)
                                        End Using
                                        If Err.Number <> 0 Then nKATMAN = "" : WriteLog(Err, nKATMAN & IIf(nKATMAN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(nKATMAN <> "", ")", ""), "")
                                        ImgFrm.Tag = ImgFrm.Tag & IIf(ImgFrm.Tag <> "", "~", "") & ImgFrm.ImzaBitmap(iP).PageIndex & ";" & ImgFrm.ImzaBitmap(iP).Left & ";" & ImgFrm.ImzaBitmap(iP).Top & ";" & ImgFrm.ImzaBitmap(iP).Width & ";" & ImgFrm.ImzaBitmap(iP).Height
                                    Next
                                End If
                            End If
                        End While
                    End If
                    ' The reader is closed and the command disposed on the normal path; the
                    ' handler below does the same if an error interrupts while the reader is open.
                    rd.Close()
                    Command.Dispose()
                End If

            End Using
        End Using
        If Err.Number = 0 Then Exit Sub
        nKATMAN = "" : WriteLog(Err, nKATMAN & IIf(nKATMAN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(nKATMAN <> "", ")", ""), "")
        Exit Sub

Hatali:


        ' The handler shows the error number and description in a message box and logs them under
        ' the method name. It closes rd and disposes Command only when rd is still open.
        MsgBox("HATA:" & vbNewLine & vbNewLine & Err.Number & vbNewLine & vbNewLine & Err.Description)
        nKATMAN = "" : WriteLog(Err, nKATMAN & IIf(nKATMAN <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(nKATMAN <> "", ")", ""), "")
        If rd IsNot Nothing AndAlso Not rd.IsClosed Then
            rd.Close()
            If Command IsNot Nothing Then Command.Dispose()
        End If
    End Sub
End Class
