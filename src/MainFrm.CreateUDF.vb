' Converts line-based tagged text into an XML template and writes it as the only entry,
' content.xml, of a zip archive at the target path. CreateUDF first reduces the text to plain
' content, then writes paragraph and content elements that point into that content by character
' offset and length. It then zips the temporary XML, removes it, and opens the result through the
' shell or passes the text to CreateTIF. NewImg adds one blank page panel to ImgFrm and wires it
' to ImgFrm's page handlers.
Imports System.IO
Imports System
Imports System.Text
Imports System.Text.Encoding
Imports Spire.Pdf
Imports Spire.Pdf.Annotations
Imports System.Xml
Imports System.ComponentModel
Imports Microsoft.Win32

Imports System.IO.Compression

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "Functions"

    ''' <summary>
    ''' Adds a white panel at NewImageIndex in ImgFrm.ImgPages, parents it to ImgFrm.Panel1, and
    ''' sizes it to the bitmap; the bitmap itself is only used for its dimensions here.
    ''' </summary>
    Private Sub NewImg(ByVal bM As Bitmap, ByVal NewImageIndex As Integer)
        ' Any failing step is skipped silently, so a partly set up panel can remain in the array.
        On Error Resume Next


        ' ReDim Preserve keeps earlier pages, but the array's upper bound becomes NewImageIndex,
        ' so passing a smaller index than the current upper bound drops the later panels from the
        ' array.
        ReDim Preserve ImgFrm.ImgPages(NewImageIndex)
        ImgFrm.ImgPages(NewImageIndex) = New Panel With {
            .BackgroundImageLayout = ImageLayout.None,
            .Parent = ImgFrm.Panel1,
            .BorderStyle = BorderStyle.None,
            .BackColor = Color.White,
            .Visible = True
        }
        ' Sending the new panel to the back keeps panels added earlier in front of it in the
        ' z-order.
        ImgFrm.ImgPages(NewImageIndex).SendToBack()
        ImgFrm.ImgPages(NewImageIndex).BackColor = Color.White
        ' Each new panel gets its own set of handlers, all routed to the shared ImgFrm methods,
        ' which must tell panels apart by their sender.
        AddHandler ImgFrm.ImgPages(NewImageIndex).Resize, AddressOf ImgFrm.Page_Resize
        AddHandler ImgFrm.ImgPages(NewImageIndex).Click, AddressOf ImgFrm.Page_Click
        AddHandler ImgFrm.ImgPages(NewImageIndex).DoubleClick, AddressOf ImgFrm.Page_DoubleClick
        AddHandler ImgFrm.ImgPages(NewImageIndex).MouseDown, AddressOf ImgFrm.Page_MouseDown
        AddHandler ImgFrm.ImgPages(NewImageIndex).MouseMove, AddressOf ImgFrm.Page_MouseMove
        AddHandler ImgFrm.ImgPages(NewImageIndex).MouseUp, AddressOf ImgFrm.Page_MouseUp
        AddHandler ImgFrm.ImgPages(NewImageIndex).MouseClick, AddressOf ImgFrm.Page_MouseClick
        AddHandler ImgFrm.ImgPages(NewImageIndex).MouseDoubleClick, AddressOf ImgFrm.Page_MouseDoubleClick
        AddHandler ImgFrm.ImgPages(NewImageIndex).Paint, AddressOf ImgFrm.Page_Paint
        AddHandler ImgFrm.ImgPages(NewImageIndex).PreviewKeyDown, AddressOf ImgFrm.Page_PreviewKeyDown
        ImgFrm.ImgPages(NewImageIndex).Width = bM.Width
        ImgFrm.ImgPages(NewImageIndex).Height = bM.Height
    End Sub


    ''' <summary>
    ''' Builds the zipped document from FormattedMetin, one tagged paragraph per CRLF-separated
    ''' line, and then opens or converts it; uEsas is only passed on to CreateTIF.
    ''' </summary>
    Public Sub CreateUDF(ByVal uFile As String, ByVal FormattedMetin As String, ByVal uEsas As String)
        ' Errors do not stop the method, so the file existence checks further down are what detect
        ' a failed write or zip step.
        On Error Resume Next

        Dim i As Integer

        ' Removes whitespace between adjacent tags, longest runs first, so "a>   <b" becomes
        ' "a><b"; a run longer than 100 spaces is only shortened by 100 per pass.
        For i = 100 To 1 Step -1
            Dim bS As Object = ">" & Space(i) & "<"
            Do While InStr(1, FormattedMetin, bS, CompareMethod.Binary) > 0
                FormattedMetin = ReplaceStr(FormattedMetin, bS, "><", 1, -1, CompareMethod.Text)
            Loop
        Next i

        ' Each line becomes one paragraph or one table tag below, and the first line may instead
        ' carry the page format.
        Dim sFormatted() As String = Split(FormattedMetin, vbCrLf, , CompareMethod.Binary)


        Dim ntext As Object = ""
        For i = sFormatted.GetLowerBound(0) To sFormatted.GetUpperBound(0)

            sFormatted(i) = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(sFormatted(i), vbCrLf, "", 1, -1, CompareMethod.Text), vbCrLf, "", 1, -1, CompareMethod.Text), vbCr, "", 1, -1, CompareMethod.Text), vbLf, "", 1, -1, CompareMethod.Text)
            ' Lines with table, row or cell tags or with pageFormat add nothing to the plain text,
            ' matching the element loop, which writes them without advancing lPos.
            If InStr(1, sFormatted(i), "<table", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "<row", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "<cell", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "</table", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "</row", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "</cell", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "<pageFormat", CompareMethod.Text) > 0 Then
            Else
                ' Paragraph lines are joined by one space, and that separator is the extra
                ' character counted as +1 in each paragraph's last content length below.
                ntext = ntext & sFormatted(i) & IIf(i < sFormatted.GetUpperBound(0), " ", "")
            End If
        Next i

        Dim X, Y

        ' Strips every tag: each pass removes the first "<...>" found, together with all identical
        ' copies, and restarts; e.g. "<p a>Hi</p>" loses "<p a>" and then "</p>", leaving "Hi". It
        ' stops when a "<" has no later ">".
        Do
            X = False
            For i = 1 To Len(ntext) 'Str ne kadar kapanış sembolü bulursa onu siler
                If Mid(ntext, i, 1) = "<" Then
                    If InStr(i, ntext, ">", CompareMethod.Binary) = 0 Then Exit For
                    Y = Mid(ntext, i, InStr(i, ntext, ">", CompareMethod.Binary) - i + 1)
                    ntext = ReplaceStr(ntext, Y, "", 1, -1, CompareMethod.Text)
                    X = True : Exit For
                End If
            Next i
        Loop Until X = False


        My.Computer.FileSystem.CreateDirectory(Path.GetDirectoryName(uFile))

        ' The temporary XML is written as content.xml in the target's folder, by replacing the
        ' file name inside the full path.
        Dim uF = ReplaceStr(uFile, Path.GetFileName(uFile), "content.xml", 1, -1, CompareMethod.Text)

        If My.Computer.FileSystem.FileExists(uF) = True Then My.Computer.FileSystem.DeleteFile(uF)

        '' metin ekle
        Dim sWriter As New StreamWriter(uF, False, New UTF8Encoding(False))

        ' Default page format, used unless the first line mentions pageFormat, in which case that
        ' line is written instead with its tabs removed and is skipped by the element loop.
        Dim bFirstLine = False, pageFormat = "<pageFormat mediaSizeName=""1"" leftMargin=""56.69291305541992"" rightMargin=""56.69291305541992"" topMargin=""34.17322826385498"" bottomMargin=""14.17322826385498"" paperOrientation=""1"" headerFOffset=""20.0"" footerFOffset=""20.0""" & " />"

        If InStr(1, sFormatted(0).ToString, "pageFormat", CompareMethod.Text) > 0 Then
            pageFormat = ReplaceStr(sFormatted(0).ToString.Trim, vbTab, "", 1, -1, CompareMethod.Text).Trim
            bFirstLine = True
        End If

        sWriter.Write("<?xml version=""1.0"" encoding=""UTF-8"" ?>" & vbLf)
        sWriter.Write("<template format_id=""1.7"" >" & vbLf)
        ' The plain text sits in CDATA; every startOffset and length written later is an index
        ' into this string.
        sWriter.Write(vbTab & "<content><![CDATA[" & ntext & "]]>" & vbLf)
        sWriter.Write(vbTab & "</content>" & vbLf)
        sWriter.Write(vbTab & "<properties>" & vbLf)
        sWriter.Write(vbTab & vbTab & pageFormat & vbLf)
        sWriter.Write(vbTab & "</properties>" & vbLf)

        sWriter.Write(vbTab & "<elements resolver=""hvl-default"" >" & vbLf)
        ' P and cStyle carry over between lines, so an empty line repeats the previous paragraph
        ' tag and a paragraph without a size keeps the last size seen.
        Dim P As String = "<paragraph Alignment=""3"">"
        Dim cStyle As String = "size=""12"""
        ' Running character offset into the plain text; it must grow by exactly the characters
        ' each paragraph contributed to ntext.
        Dim lPos As Object = 0

        For i = IIf(bFirstLine = False, sFormatted.GetLowerBound(0), sFormatted.GetLowerBound(0) + 1) To sFormatted.GetUpperBound(0)
            Dim pT = "", pE As String = "", pC As String = ""
            If sFormatted(i) <> "" Then

                If InStr(1, sFormatted(i), "<table", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "<row", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "<cell", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "</table", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "</row", CompareMethod.Text) > 0 Or InStr(1, sFormatted(i), "</cell", CompareMethod.Text) > 0 Then

                    sWriter.Write(vbTab & vbTab & sFormatted(i) & vbLf)

                Else
                    sFormatted(i) = ReplaceStr(sFormatted(i), "</paragraph>", "", 1, -1, CompareMethod.Text)
                    ' P becomes the opening tag, up to the first ">", after any closing paragraph
                    ' tag has been removed.
                    P = Mid(sFormatted(i), 1, InStr(1, sFormatted(i), ">", CompareMethod.Binary)).Trim

                    ' Moves a size attribute from the paragraph tag into cStyle: for P =
                    ' <paragraph Alignment="3" size="14" >, pT is size="14", cStyle becomes
                    ' size="14" and the attribute is removed from P. When no space follows size=,
                    ' cStyle keeps its earlier value.
                    Dim nP As Object = InStr(1, P, "size=", CompareMethod.Text)
                    If nP > 0 Then
                        Dim nPx As Object = InStr(nP, P, " ", CompareMethod.Text)
                        If nPx > 0 Then
                            pT = Mid(P, nP, nPx - nP)
                            cStyle = "size=""" & ReplaceStr(ReplaceStr(Mid(P, nP, nPx - nP).Trim, "size=", "", 1, -1, CompareMethod.Text), """", "", 1, -1, CompareMethod.Text).Trim & """"
                        End If
                        If pT <> "" Then P = ReplaceStr(P, pT, "", 1, -1, CompareMethod.Text)
                    End If

                    sWriter.Write(vbTab & vbTab & P & vbLf)

                    pC = ""
                    ' Everything after the opening tag is the paragraph's tagged text.
                    pC = Mid(sFormatted(i), InStr(1, sFormatted(i), ">", CompareMethod.Binary) + 1)


                    ' Paragraphs with structure runs are split into plain runs and styled runs;
                    ' pe2 is the tag-free text, used to spot the run that ends the paragraph.
                    If InStr(1, pC, "</structure>", CompareMethod.Binary) > 0 Then
                        Dim pe2 = pC
                        Do
                            X = False
                            For s = 1 To Len(pe2) 'Str ne kadar kapanış sembolü bulursa onu siler
                                If Mid(pe2, s, 1) = "<" Then
                                    If InStr(s, pe2, ">", CompareMethod.Binary) = 0 Then Exit For
                                    Y = Mid(pe2, s, InStr(s, pe2, ">", CompareMethod.Binary) - s + 1)
                                    pe2 = ReplaceStr(pe2, Y, "", 1, -1, CompareMethod.Text)
                                    X = True : Exit For
                                End If
                            Next s
                        Loop Until X = False
                        Dim L As Object = Nothing
                        ' Each piece split at "</structure>" holds optional plain text, then
                        ' "<structure>", then the styled text up to its next "<" followed by that
                        ' run's attribute tag.
                        L = Split(pC, "</structure>", , CompareMethod.Binary)
                        For l1 = L.GetLowerBound(0) To L.GetUpperBound(0)
                            Dim m1 As Object = ""
                            m1 = Split(L(l1), "<structure>", , CompareMethod.Binary)(0)
                            If m1 <> "" Then
                                pE = pE & m1
                                ' pE accumulates the text written so far, so pE = pe2 marks the
                                ' paragraph's last run, which also covers the separator character.
                                Dim mm As Object = Len(m1) + IIf(pE = pe2, 1, 0) 'eğer tüm elemanı kapsıyorsa 1 karakteri kapattığı için +1 ekleniyor.
                                sWriter.Write(vbTab & vbTab & vbTab & "<content " & cStyle & " startOffset=""" & lPos & """ length=""" & mm & """ />" & vbLf)
                                lPos = lPos + Len(m1) + IIf(pE = pe2, 1, 0)
                            End If

                            Dim m2 As Object = ""
                            m2 = Split(L(l1), "<structure>", , CompareMethod.Binary)(1)
                            m1 = ""
                            m1 = Mid(m2, 1, InStr(1, m2, "<", CompareMethod.Binary) - 1)


                            If m1 <> "" Then
                                pE = pE & m1
                                Dim mm As Object = Len(m1) + IIf(pE = pe2, 1, 0) 'eğer tüm elemanı kapsıyorsa 1 karakteri kapattığı için +1 ekleniyor.

                                Dim pEx As Object = ""
                                ' The run's own attributes are the rest of the piece with angle
                                ' brackets removed; cStyle is added only when they lack a size.
                                pEx = ReplaceStr(ReplaceStr(Mid(m2, InStr(1, m2, "<", CompareMethod.Binary) + 1), "<", "", 1, -1, CompareMethod.Text), ">", "", 1, -1, CompareMethod.Text)
                                sWriter.Write(vbTab & vbTab & vbTab & "<content " & IIf(InStr(1, pEx, "size=", CompareMethod.Text) <= 0, cStyle & " ", "") & pEx & IIf(pEx <> "", " ", "") & "startOffset=""" & lPos & """ length=""" & mm & """ />" & vbLf)

                                lPos = lPos + Len(m1) + IIf(pE = pe2, 1, 0)
                            End If
                        Next l1
                    Else
                        Dim m1 As Object = ""
                        m1 = pC
                        pE = pE & m1
                        ' A paragraph without structure runs is one content run; e.g. "Hello" at
                        ' lPos 0 gets startOffset 0, length 6, and the next paragraph starts at 6.
                        sWriter.Write(vbTab & vbTab & vbTab & "<content " & cStyle & " startOffset=""" & lPos & """ length=""" & Len(m1) + 1 & """ />" & vbLf)
                        lPos = lPos + Len(m1) + 1
                    End If
                    sWriter.Write(vbTab & vbTab & "</paragraph>" & vbLf)
                End If
            Else
                ' An empty line still takes one character in ntext, the join space, so it gets a
                ' length 1 run under the previous paragraph tag.
                sWriter.Write(vbTab & vbTab & P & vbLf)
                pC = ""
                Dim m1 As Object = ""
                m1 = pC
                pE = pE & m1
                sWriter.Write(vbTab & vbTab & vbTab & "<content " & cStyle & " startOffset=""" & lPos & """ length=""" & Len(m1) + 1 & """ />" & vbLf)
                lPos = lPos + Len(m1) + 1
                sWriter.Write(vbTab & vbTab & "</paragraph>" & vbLf)
            End If
        Next i

        sWriter.Write(vbTab & "</elements>" & vbLf)
        sWriter.Write(vbTab & "<styles>" & vbLf)
        sWriter.Write(vbTab & vbTab & "<style name=""default"" description=""Geçerli"" family=""Dialog"" size=""12"" bold=""false"" italic=""false"" FONT_ATTRIBUTE_KEY=""javax.swing.plaf.FontUIResource[family=Dialog,name=Dialog,style=plain,size=12]"" foreground=""-13421773"" />" & vbLf)
        sWriter.Write(vbTab & vbTab & "<style name=""hvl-default"" family=""Times New Roman"" size=""12"" description=""Gövde"" />" & vbLf)
        sWriter.Write(vbTab & "</styles>" & vbLf)
        sWriter.Write("</template>")
        ' The writer must be closed before the file is read back into the archive.
        sWriter.Close() : sWriter = Nothing

        If My.Computer.FileSystem.FileExists(uFile) = True Then My.Computer.FileSystem.DeleteFile(uFile)
        ' A file that cannot be replaced, e.g. still open in the editor, is reported instead of
        ' being opened as if it were the new one.
        If My.Computer.FileSystem.FileExists(uFile) = True Then
            ' Removes the temporary XML so that no partial output is left beside the locked file.
            My.Computer.FileSystem.DeleteFile(uF)
            MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            Exit Sub
        End If

        Dim fs As New IO.FileStream(uFile, FileMode.Create, FileAccess.ReadWrite)

        ' leaveOpen is False, so disposing the archive also closes fs.
        Dim zip = New ZipArchive(fs, ZipArchiveMode.Create, False, UTF8)

        Dim zipEntry As ZipArchiveEntry = zip.CreateEntry("content.xml", CompressionLevel.Optimal)

        Using writer As StreamWriter = New StreamWriter(zipEntry.Open())

            ' The temporary XML is copied as text into the archive's only entry.
            writer.Write(File.ReadAllText(uF, UTF8))

        End Using

        zip.Dispose()
        fs.Close()

        ' uFile is missing here only if creating or writing the archive failed; the plain XML is
        ' then moved into its place instead.
        If My.Computer.FileSystem.FileExists(uFile) = False Then File.Move(uF, uFile)

        If My.Computer.FileSystem.FileExists(uF) = True Then My.Computer.FileSystem.DeleteFile(uF)
        ' Reports the failure and stops when neither the archive nor the moved XML exists.
        If My.Computer.FileSystem.FileExists(uFile) = False Then MsgBox("Belge hazırlanırken bir hata oluştu.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması") : Exit Sub

        ' When IsUYAPInstalled returns True, the document is opened through its shell file
        ' association; otherwise CreateTIF receives FormattedMetin with the whitespace between
        ' tags already collapsed.
        If IsUYAPInstalled() = True Then
            Dim si As New ProcessStartInfo
            si.WorkingDirectory = AppPath
            si.UseShellExecute = True
            si.FileName = uFile
            System.Diagnostics.Process.Start(si)
        Else
            CreateTIF(uFile, FormattedMetin, uEsas)
        End If

    End Sub

#End Region

End Class
