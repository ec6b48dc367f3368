' Prints a one-page summary of the case row selected in DosyaList and of every party row in
' TarafList onto the page graphics. Header fields are drawn as label and value pairs, with all
' values aligned in one column. Each party then gets a separator rule, a numbered name line, a
' parents and birth line, optional guardian and prison blocks, and side-by-side phone and address
' columns. The taller of those two columns decides where the next party starts. Timers are stopped
' first and restored at the end from the saved state, and y is never checked against the page
' bottom or continued onto another page.
Imports System.Data.SQLite
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports OpenQA.Selenium
Imports System.Random
Imports System.Web.HttpUtility
Imports Microsoft.Win32
Imports System.Data.Common

Imports winsock = Microsoft.VisualBasic

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles a PrintPage event, drawing everything through e.Graphics with the current row
    ''' selections of DosyaList and TarafList.
    ''' </summary>
    Private Sub PrintPageHandler(sender As Object, _
                             e As System.Drawing.Printing.PrintPageEventArgs)

        Dim g As Graphics = e.Graphics
        ' Mono's printer graphics (libgdiplus) have an empty VisibleClipBounds: the page stands for it.
        Dim clip As RectangleF = g.VisibleClipBounds : If clip.IsEmpty Then clip = e.PageBounds
        Dim lineText As String = ""
        ' StopTimers returns the prior timer state, which must be handed back unchanged to
        ' StartTimers at the end of the method.
        Dim tmr_state = StopTimers()

        ' All three fonts are one point smaller than TarafList's font. LNheight is the
        ' TextRenderer height of "A" plus 1 and serves as the step for every line below.
        Dim fnt As New Font(TarafList.Font.Name, TarafList.Font.Size - 1, FontStyle.Regular)
        Dim fnt_bold As New Font(TarafList.Font.Name, TarafList.Font.Size - 1, FontStyle.Bold)
        Dim fnt_underline As New Font(TarafList.Font.Name, TarafList.Font.Size - 1, FontStyle.Underline)
        Dim brsh As New SolidBrush(Color.Black)
        Dim LNheight As Integer = TextRenderer.MeasureText("A", fnt).Height + 1
        ' x and y start as 50-unit left and top margins, and y only grows as rows are drawn.
        Dim x As Integer = 50
        Dim y As Integer = 50

        g.DrawString("UZLAŞTIRMACI", fnt, brsh, x, y)
        ' The value column begins 10 units past the measured width of "UZLAŞTIRMA SAVCISI", the
        ' longest label here, so every header value lines up.
        g.DrawString(": " & MainModule.Isim & " (" & Sicil & ")", fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        y += LNheight

        g.DrawString("UZLAŞTIRMA NO", fnt, brsh, x, y)
        ' SelectedRow is 1-based, hence the -1. Each label is always drawn, but its value only
        ' when the trimmed cell is non-empty.
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString.Trim <> "" Then g.DrawString(": " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString.Trim, fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        y += LNheight

        g.DrawString("UZLAŞTIRMA SAVCISI", fnt, brsh, x, y)
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("savcı").Value.ToString.Trim <> "" Then g.DrawString(": " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("savcı").Value.ToString.Trim, fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        y += LNheight

        g.DrawString("GÖNDEREN SAVCI", fnt, brsh, x, y)
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("gönderensavcı").Value.ToString.Trim <> "" Then g.DrawString(": " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("gönderensavcı").Value.ToString.Trim, fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        y += LNheight

        g.DrawString("SORUŞTURMA", fnt, brsh, x, y)
        ' Gated on sorusturmaNo alone, although sorusturmaBirim is printed in front of it.
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("sorusturmaNo").Value.ToString.Trim <> "" Then g.DrawString(": " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("sorusturmaBirim").Value.ToString.Trim & " - " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("sorusturmaNo").Value.ToString.Trim, fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        y += LNheight

        g.DrawString("MAHKEME", fnt, brsh, x, y)
        ' No y step follows this row; the step for it happens after the date text is prepared
        ' below.
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("mahkeme").Value.ToString.Trim <> "" Then g.DrawString(": " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("mahkeme").Value.ToString.Trim & " (" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("mahkemeNo").Value.ToString.Trim & " Esas)", fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)

        ' Turns "/" into "." and then strips ".", ":" and spaces so the date can be compared with
        ' compact sentinels, e.g. "31/12/3000 23:59:59" becomes "31123000235959".
        lineText = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("gorevlendirmeTarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim
        ' If the result is empty or one of the two sentinels, the date prints as blank. Otherwise
        ' the original text is used with only "/" changed to ".".
        lineText = IIf(lineText = "" Or lineText = "31123000" Or lineText = "31123000235959", "", ReplaceStr(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("gorevlendirmeTarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text))

        y += LNheight
        g.DrawString("GÖREVLENDİRME", fnt, brsh, x, y)
        ' The gate tests the raw cell, so a sentinel date still prints ": " with nothing after it.
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("gorevlendirmeTarihi").Value.ToString.Trim <> "" Then g.DrawString(": " & lineText, fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        y += LNheight

        g.DrawString("SUÇ", fnt, brsh, x, y)
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("suç").Value.ToString.Trim <> "" Then g.DrawString(": " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("suç").Value.ToString.Trim, fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        y += LNheight

        g.DrawString("SUÇ TARİHİ", fnt, brsh, x, y)
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("suçtarihi").Value.ToString.Trim <> "" Then g.DrawString(": " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("suçtarihi").Value.ToString.Trim, fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        y += LNheight

        g.DrawString("SUÇ YERİ", fnt, brsh, x, y)
        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("suçyeri").Value.ToString.Trim <> "" Then g.DrawString(": " & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("suçyeri").Value.ToString.Trim, fnt_bold, brsh, x + TextRenderer.MeasureText("UZLAŞTIRMA SAVCISI", fnt).Width + 10, y)
        ' Two line steps leave a blank line between the header block and the party list.
        y += LNheight * 2

        For a As Integer = 0 To TarafList.ListObject.Rows.Count - 1
            ' The rule runs from x to clip.Right - x, giving the same margin on both sides.
            g.DrawLine(New Pen(Color.Black), x, y, (clip.Right) - x, y)
            y += 6
            ' The party number is right-aligned into the left margin, ending 5 units before x.
            g.DrawString((a + 1).ToString, fnt_bold, brsh, x - TextRenderer.MeasureText((a + 1).ToString, fnt_bold).Width - 5, y)
            g.DrawString(TarafList.ListObject.Rows(a).Cells("kisiKurumAdi").Value.ToString.Trim & " (" & TarafList.ListObject.Rows(a).Cells("tcNo").Value.ToString.Trim & ") - " & TarafList.ListObject.Rows(a).Cells("tarafSifati").Value.ToString.Trim, fnt_bold, brsh, x, y)
            y += LNheight

            ' A birth date starting with "31.12.3000" is printed as blank.
            g.DrawString("(" & TarafList.ListObject.Rows(a).Cells("baba").Value.ToString.Trim & " - " & TarafList.ListObject.Rows(a).Cells("ana").Value.ToString.Trim & ") - (" & TarafList.ListObject.Rows(a).Cells("doğumyeri").Value.ToString.Trim & " - " & IIf(Strings.Left(TarafList.ListObject.Rows(a).Cells("doğumtarihi").Value.ToString, 10).Trim = "31.12.3000", "", TarafList.ListObject.Rows(a).Cells("doğumtarihi").Value.ToString.Trim) & ")", fnt, brsh, x, y)
            y += LNheight

            If TarafList.ListObject.Rows(a).Cells("vasi").Value.ToString.Trim <> "" Then
                y += LNheight
                g.DrawString("VASİ : ", fnt_bold, brsh, x, y)

                lineText = TarafList.ListObject.Rows(a).Cells("vasi").Value.ToString.Trim
                ' The vasi cell must split on "<#>" into at least nine parts, because parts 2 to 8
                ' are read; fewer parts throws an index error.
                lineText = Split(lineText, "<#>")(4) & " (" & Split(lineText, "<#>")(5) & "), MAHKEME: " & Split(lineText, "<#>")(2) & " " & Split(lineText, "<#>")(3) & " Esas, KARAR NO/TARİH: " & Split(lineText, "<#>")(6) & " / " & Split(lineText, "<#>")(7) & ", VESAYET TARİHİ: " & Split(lineText, "<#>")(8)

                ' Text wraps inside a box 100 units narrower than the space right of the label and
                ' up to 10 lines tall.
                g.DrawString(lineText, fnt, brsh, New RectangleF(x + TextRenderer.MeasureText("VASİ : ", fnt).Width, y, clip.Width - TextRenderer.MeasureText("VASİ : ", fnt).Width - 100, LNheight * 10))

                ' Estimates wrapped lines as floor(text width / box width) + 1, e.g. 1500 / 600
                ' gives 2 + 1 = 3, so y moves 3 lines plus 5. Word breaks are not counted.
                Dim cnt_adresSatir As Single = Int(TextRenderer.MeasureText(lineText, fnt).Width / Int(clip.Width - TextRenderer.MeasureText("VASİ : ", fnt).Width - 100)) + 1
                y += LNheight * cnt_adresSatir + 5
            End If

            If TarafList.ListObject.Rows(a).Cells("cezaevi").Value.ToString.Trim <> "" Then
                y += LNheight
                g.DrawString("CEZAEVİ : ", fnt_bold, brsh, x, y)

                lineText = TarafList.ListObject.Rows(a).Cells("cezaevi").Value.ToString.Trim
                ' The cezaevi cell needs at least three "<#>"-separated parts.
                lineText = Split(lineText, "<#>")(0) & ", GİRİŞ : " & Split(lineText, "<#>")(1) & ", DURUMU : " & Split(lineText, "<#>")(2)

                g.DrawString(lineText, fnt, brsh, New RectangleF(x + TextRenderer.MeasureText("CEZAEVİ : ", fnt).Width, y, clip.Width - TextRenderer.MeasureText("CEZAEVİ : ", fnt).Width - 100, LNheight * 10))

                Dim cnt_adresSatir As Single = Int(TextRenderer.MeasureText(lineText, fnt).Width / Int(clip.Width - TextRenderer.MeasureText("CEZAEVİ : ", fnt).Width - 100)) + 1
                y += LNheight * cnt_adresSatir + 5
            End If

            ' mySize is the shared top of the phone and address columns, 10 units under the
            ' party's last block.
            Dim mySize As Integer = y + 10

            ' Widened only by drawn phone lines, not by the "TELEFONLAR" header, and it places the
            ' address column.
            Dim phoneColumnRight As Integer = 0

            Dim mysize1 As Integer = mySize

            g.DrawString("TELEFONLAR", fnt_underline, brsh, x, mysize1)
            mysize1 += LNheight
            Dim telefonYeni As String = ""
            telefonYeni = TarafList.ListObject.Rows(a).Cells("telefonyeni").Value.ToString.Trim
            Dim eskitelefonYeni As String = ""
            eskitelefonYeni = TarafList.ListObject.Rows(a).Cells("telefon").Value.ToString.Trim
            Dim ph As Object = Nothing
            ' New phones come first, then old ones, all joined on "<~>". Empty pieces are skipped
            ' below.
            ph = Split(IIf(telefonYeni <> "", telefonYeni & "<~>", "") & eskitelefonYeni.ToString, "<~>")

            Dim phoneNote As String = ""
            Dim phone As String = ""
            For b As Object = ph.getlowerbound(0) To ph.getupperbound(0)

                If ph(b).ToString.Trim <> "" Then
                    ' The known tags are shortened to " (D)" and " (E)" first, so they stay with
                    ' the number instead of being split off as a note.
                    ph(b) = ReplaceStr(ReplaceStr(ph(b).ToString, " [Dosyada]", " (D)", 1, -1, CompareMethod.Text), " [Eklenen]", " (E)", 1, -1, CompareMethod.Text)
                    If InStr(1, ph(b), "[") > 0 Then
                        ' Whatever follows the first "[" becomes the note, with brackets removed,
                        ' and whatever precedes it becomes the phone.
                        phoneNote = ReplaceStr(ReplaceStr(Split(ph(b), "[")(1), "]", "", 1, -1, CompareMethod.Text), "[", "", 1, -1, CompareMethod.Text).Trim
                        phone = Split(ph(b), "[")(0).ToString.Trim
                    Else
                        phoneNote = ""
                        phone = ph(b).ToString.Trim
                    End If

                    lineText = ""
                    ' Keeps only the digits of the phone.
                    For c As Integer = 1 To Len(phone.ToString)
                        If Mid(phone, c, 1) = "0" Or Mid(phone, c, 1) = "1" Or Mid(phone, c, 1) = "2" Or Mid(phone, c, 1) = "3" Or Mid(phone, c, 1) = "4" Or Mid(phone, c, 1) = "5" Or Mid(phone, c, 1) = "6" Or Mid(phone, c, 1) = "7" Or Mid(phone, c, 1) = "8" Or Mid(phone, c, 1) = "9" Then
                            lineText = lineText & Mid(phone, c, 1)
                        End If
                    Next

                    ' 7 digits give 3-4, e.g. "555 1234". 8 to 10 digits give 3-3-4, e.g. "532 123
                    ' 4567", and 8 digits give "123 456 78". Fewer than 7 digits stay ungrouped.
                    If Len(lineText) = 7 Then
                        lineText = Mid(lineText, 1, 3) & " " & Mid(lineText, 4, 4)
                    ElseIf Len(lineText) > 7 And Len(lineText) <= 10 Then
                        lineText = Mid(lineText, 1, 3) & " " & Mid(lineText, 4, 3) & " " & Mid(lineText, 7, 4)
                    ElseIf Len(lineText) > 10 Then
                        ' Keeps only the last 10 digits, e.g. "905321234567" (12 digits) starts at
                        ' position 3 and gives "532 123 4567".
                        lineText = Mid(lineText, Len(lineText) - 9, 3) & " " & Mid(lineText, Len(lineText) - 9 + 3, 3) & " " & Mid(lineText, Len(lineText) - 9 + 6, 4)
                    End If

                    lineText = lineText & IIf(phoneNote <> "", " [" & phoneNote & "]", "")
                    g.DrawString(lineText, fnt, brsh, x, mysize1)
                    mysize1 += LNheight
                    ' Records the widest phone line's right edge so the addresses clear it.
                    If x + TextRenderer.MeasureText(lineText, fnt).Width > phoneColumnRight Then
                        phoneColumnRight = x + TextRenderer.MeasureText(lineText, fnt).Width
                    End If
                End If

            Next

            Dim mysize2 As Integer = mySize

            ' The address column starts 10 units right of the widest phone line.
            g.DrawString("ADRESLER", fnt_underline, brsh, phoneColumnRight + 10, mysize2)
            mysize2 += LNheight
            Dim ADRES As Object
            Dim ADRESyeni As String = ""
            ADRESyeni = TarafList.ListObject.Rows(a).Cells("adresyeni").Value.ToString.Trim
            Dim ADRESeski As String = ""
            ADRESeski = TarafList.ListObject.Rows(a).Cells("adres").Value.ToString.Trim

            ' Same order as phones: new addresses first, then old ones, separated by "<~>".
            ADRES = Split(IIf(ADRESyeni <> "", ADRESyeni & "<~>", "") & ADRESeski.ToString, "<~>")

            For d As Object = ADRES.getlowerbound(0) To ADRES.getupperbound(0)
                If ADRES(d).ToString <> "" Then
                    ' Inner "<#>" separators in an address print as " = ".
                    g.DrawString(ReplaceStr(ADRES(d).ToString, "<#>", " = ", 1, -1, CompareMethod.Text), fnt, brsh, phoneColumnRight + 10, mysize2)
                    mysize2 += LNheight
                End If
            Next
            ' The next party starts 10 units below whichever column ended lower.
            y = IIf(mysize1 > mysize2, mysize1, mysize2) + 10
        Next

        If DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("notlar").Value.ToString.Trim <> "" Then
            y += LNheight
            g.DrawString("NOTLAR : ", fnt_bold, brsh, x, y)
            y += LNheight
            ' Notes wrap within the page width minus 100, in a box up to 50 lines tall.
            g.DrawString(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("notlar").Value.ToString.Trim, fnt, brsh, New RectangleF(x, y, clip.Width - 100, LNheight * 50))
        End If

        Dim aa As Single = clip.Width
        ' Restores the timers to the state saved at the start.
        StartTimers(tmr_state)

    End Sub

End Class
