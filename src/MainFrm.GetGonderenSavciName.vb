' Pulls case details out of a decision document attached to an EvrakTree node and saves them to
' the grids and the SQLite database. It uses the text cached in the file's göndermekararı cell
' when there is one. Otherwise it reads the evrak IDs from the node's tooltip, downloads the
' document, unzips the .udf file and reads its content.xml. It then scans that text for the suç
' tarihi and suç labels and for the line above "Cumhuriyet Savcısı". For each TarafList row it
' takes the first content line that names that party and draws baba, ana, birth date and birth
' place from it. Timers are stopped on entry, and every early exit jumps to the shared cik label,
' which restarts them and clears the status bar.
Imports System.IO
Imports System.IO.Compression

Partial Public Class MainFrm
    Inherits Form

    Private Sub GetGönderenSavcıName(gTC As String, gDosyaId As String, dNode As TreeNode)
        ' A failing statement is skipped and execution goes on with the next one, so later steps
        ' can run with values that an earlier step did not set.
        On Error Resume Next
        Dim AnaEvrakID As Object = ""
        Dim EvrakID As Object = ""
        Dim cachedDocText As Object = ""
        Dim gönderensavcı1 As Object = ""
        Dim doc_text As Object = ""
        Dim gelensayfa As Object = ""
        Dim dIndex As Object = -1
        ' Keeps what StopTimers returns so that StartTimers at cik gets it back on every path out.
        Dim sttt As Object = StopTimers()
        ' The currently selected grid row (SelectedRow is 1-based, hence the -1) must have both
        ' esasNo and evrakQueryId, because both are needed later to build the download request and
        ' the save folder.
        If Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString.Trim = "" Or Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("evrakQueryId").Value.ToString.Trim = "" Then GoTo cik
        ' Only decision nodes are processed; the title is matched case-insensitively in three
        ' spellings, with and without Turkish characters.
        If InStr(1, dNode.Text, "Uzlaştırma Bürosuna Gönderme Kararı", vbTextCompare) > 0 Or InStr(1, dNode.Text, "Uzlastirma Burosuna Gonderme Karari", vbTextCompare) > 0 Or InStr(1, dNode.Text, "Uzlastirma Bürosuna Gönderme Karari", vbTextCompare) > 0 Then
            ' Finds the DosyaList row that belongs to gTC and gDosyaId. When CancelSelectedIndex
            ' is set, the first row is taken, and the later check then leaves at once.
            For i As Integer = 0 To Me.DosyaList.ListObject.Rows.Count - 1
                ' Lets pending UI messages run, so the bCancel check just below can see a change
                ' made in the meantime; the same pattern repeats in every long loop here.
                Application.DoEvents()
                If bCancel Then GoTo cik
                If (Convert.ToString(Me.DosyaList.ListObject.Rows(i).Cells("tcme").Value) = gTC And _
                        Convert.ToString(Me.DosyaList.ListObject.Rows(i).Cells("dosyaId").Value) = gDosyaId) Or _
                        CancelSelectedIndex Then
                    dIndex = i
                    Exit For
                End If
            Next
            ' isOK becomes True as soon as any party row already has a non-empty bilgi value.
            Dim isOK As Object = False
            For i As Integer = 0 To Me.TarafList.ListObject.Rows.Count - 1
                If Me.TarafList.ListObject.Rows(i).Cells("bilgi").Value.ToString.Trim <> "" Then
                    isOK = True
                    Exit For
                End If
            Next


            ' The work is skipped only when gönderensavcı, suçtarihi and suç are all filled in and
            ' at least one party already has bilgi; a single missing piece makes the whole parse
            ' run again.
            If (((Me.DosyaList.ListObject.Rows(dIndex).Cells("gönderensavcı").Value.ToString.Trim <> "") And _
                        (Me.DosyaList.ListObject.Rows(dIndex).Cells("suçtarihi").Value.ToString.Trim <> "") And _
                        (Me.DosyaList.ListObject.Rows(dIndex).Cells("suç").Value.ToString.Trim <> "")) And _
                        isOK = True) Or CancelSelectedIndex Then GoTo cik
            gelensayfa = ""
            ' A non-empty göndermekararı cell holds document text saved by an earlier run (see the
            ' else branch near the end), so no download is needed.
            gelensayfa = Me.DosyaList.ListObject.Rows(dIndex).Cells("göndermekararı").Value.ToString.Trim
            StatusLabel2.Image = PicLoading.Image
            StatusLabel2.AccessibleDescription = Now
            TimerCounter.Enabled = True
            StatusLabel2.Text = "Savcı ve Taraf bilgileri alınıyor..."
            ' With cached text, cachedDocText takes the same value, and the flow goes straight to
            ' parsing.
            If gelensayfa <> "" Then
                doc_text = gelensayfa
                cachedDocText = doc_text
            Else
                ' Downloading requires IsI and isConnected to be True.
                If IsI = False Or isConnected = False Or CancelSelectedIndex Then GoTo cik
                Dim adres() As String
                ' The node tooltip carries one "label: value" pair per line. Split(":")(1) keeps
                ' only the text between the first and second colon, so "Evrak ID: 123" gives
                ' "123".
                adres = Split(dNode.ToolTipText, vbNewLine)

                For Each bol As String In adres
                    Application.DoEvents()
                    If bCancel Or CancelSelectedIndex Then GoTo cik
                    ' A line starting with "Ana Evrak ID:" does not start with "Evrak ID:", so the
                    ' two checks never both match the same line.
                    If Microsoft.VisualBasic.Left(bol.Trim, Len("Ana Evrak ID:")) = "Ana Evrak ID:" Then
                        AnaEvrakID = Split(bol.Trim, ":")(1).Trim
                    End If
                    If Microsoft.VisualBasic.Left(bol.Trim, Len("Evrak ID:")) = "Evrak ID:" Then
                        EvrakID = Split(bol.Trim, ":")(1).Trim
                    End If
                Next

                ' Without an Evrak ID there is nothing to request.
                If EvrakID = "" Then
                    onEvrakDownload = False
                    GoTo cik
                End If
                Dim Node As Object = dNode
                ' Builds the relative save path from the node up to, but not including, the root.
                ' For example, node "K" with AnaEvrakID "1" and EvrakID "2" under parent "P" gives
                ' "P\K 1 2", with each part passed through FixPath.
                Dim Adres1 As Object = MainModule.FixPath(Node.Text) & IIf(AnaEvrakID <> "", " " & MainModule.FixPath(AnaEvrakID), "") & " " & MainModule.FixPath(EvrakID)
                While True
                    Node = Node.Parent

                    ' The walk stops at the root node or at a node with no parent, so a node
                    ' outside the "root" branch still ends the loop.
                    If Node Is EvrakTree.Nodes("root") Or Node Is Nothing Or CancelSelectedIndex Then Exit While
                    Adres1 = MainModule.FixPath(Node.Text) & "\" & Adres1
                End While
                ' Clears earlier downloads that contain this EvrakID, then waits up to 10 seconds
                ' for Dir to confirm that none remain. The wait also ends on bCancel or
                ' CancelSelectedIndex; only bCancel aborts the method.
                Kill(DownloadPath & "\*" & EvrakID & "*")
                Dim st As Object = Now
                Do
                    Application.DoEvents()
                Loop Until bCancel Or Dir(DownloadPath & "\*" & EvrakID & "*", vbNormal) = "" Or CancelSelectedIndex Or Math.Abs(DateDiff(DateInterval.Second, st, Now)) >= 10
                If bCancel Then GoTo cik
                ' These flags are set before the download starts.
                onEvrakDownload = True
                isDownloadBegin = False
                ' Also removes files named evrak_<EvrakID> with any extension.
                For Each foundFile As String In Directory.GetFiles(DownloadPath, "evrak_" & EvrakID & ".*", SearchOption.TopDirectoryOnly)
                    My.Computer.FileSystem.DeleteFile(foundFile)
                Next
                ' Stores "esasNo|evrakQueryId" on the tree. The part after the bar is read back as
                ' the dosyaId query value in both download calls, so "E1|Q7" sends Q7.
                EvrakTree.AccessibleDescription = Me.DosyaList.ListObject.Rows(dIndex).Cells("esasNo").Value.ToString.Trim & "|" & Me.DosyaList.ListObject.Rows(dIndex).Cells("evrakQueryId").Value.ToString.Trim
                Dim tDosyaid As Object = ""

                ' The first call's result is handed to Chrome_Download together with the same
                ' request and the target path under MyDocumentsPath.
                tDosyaid = Chrome_Download_GetEvrakID("https://uzlastirmaci.uyap.gov.tr/download_document_brd.uyap?evrakId=" & MainModule.ToUrl(EvrakID) & "&dosyaId=" & MainModule.ToUrl(Split(EvrakTree.AccessibleDescription, "|")(1)))

                doc_text = ""
                ' The target folder is the file's esasNo with "/" turned into "-", followed by
                ' Adres1.
                doc_text = Chrome_Download("https://uzlastirmaci.uyap.gov.tr/download_document_brd.uyap?evrakId=" & MainModule.ToUrl(EvrakID) & "&dosyaId=" & MainModule.ToUrl(Split(EvrakTree.AccessibleDescription, "|")(1)), tDosyaid, MyDocumentsPath & "\" & MainModule.ReplaceStr(Me.DosyaList.ListObject.Rows(dIndex).Cells("esasNo").Value.ToString.Trim, "/", "-") & "\" & Adres1, False)
                ' "CANCEL" ends the method before anything is saved. "EXIT" is checked only after
                ' SaveDownloadedFiles and SaveFileTypes have run, so those steps still happen in
                ' that case.
                If doc_text.ToString = "CANCEL" Or CancelSelectedIndex Then GoTo cik
                Dim kayneveri As Object = ""
                kayneveri = SaveDownloadedFiles()
                SaveFileTypes(kayneveri)
                If doc_text = "EXIT" Or CancelSelectedIndex Then GoTo cik
                ' Looks for the saved document under any extension; only a .udf file is read
                ' further.
                For Each filen As String In Directory.GetFiles(MyDocumentsPath & "\" & MainModule.ReplaceStr(Me.DosyaList.ListObject.Rows(dIndex).Cells("esasNo").Value.ToString.Trim, "/", "-"), Adres1 & ".*", SearchOption.TopDirectoryOnly)
                    Application.DoEvents()
                    If CancelSelectedIndex Then GoTo cik
                    ' The .udf file is opened as a zip archive. A temp folder named content.xml is
                    ' emptied first, because ExtractToDirectory refuses to overwrite files left
                    ' from an earlier extraction.
                    If LCase(Path.GetExtension(filen)) = ".udf" Then
                        If Not My.Computer.FileSystem.DirectoryExists(Path.GetTempPath & "\content.xml") Then
                            My.Computer.FileSystem.CreateDirectory(Path.GetTempPath & "\content.xml")
                        End If
                        For Each foundFile As String In Directory.GetFiles(Path.GetTempPath & "\content.xml", "*.*", SearchOption.TopDirectoryOnly)
                            Application.DoEvents()
                            If CancelSelectedIndex Then GoTo cik
                            My.Computer.FileSystem.DeleteFile(foundFile)
                        Next
                        ZipFile.ExtractToDirectory(filen, Path.GetTempPath & "\content.xml")
                        ' The archive's content.xml entry becomes doc_text and the flow jumps to
                        ' parsing. If no .udf file yields that entry, the GoTo cik after the loop
                        ' ends the method without saving anything.
                        If My.Computer.FileSystem.FileExists(Path.GetTempPath & "\content.xml\content.xml") Then
                            doc_text = System.IO.File.ReadAllText(Path.GetTempPath & "\content.xml\content.xml")
                            cachedDocText = doc_text
                            GoTo dev
                        End If
                    End If
                Next
                GoTo cik
dev:
            End If
            ' Both the cached path and the download path arrive here with doc_text set.
            Dim suçtarihi As String = ""
            Dim suçyeri1 As String = ""
            Dim suç As String = ""
            Dim i1 As Object = 0
            ' The value after the first "suç tarihi" label runs from the first colon after it up
            ' to the next line break or tab.
            i1 = InStr(1, doc_text, "suç tarihi", vbTextCompare)
            If i1 > 0 Then
                Dim i2 As Object = 0
                i2 = InStr(CInt(i1), doc_text, ":", vbTextCompare)
                If i2 > 0 Then
                    For i3 As Object = i2 + 1 To Len(doc_text)
                        Application.DoEvents()
                        If CancelSelectedIndex Then GoTo cik
                        If Mid(doc_text, i3, 2) = vbCrLf Or Mid(doc_text, i3, 2) = vbNewLine Or Mid(doc_text, i3, 1) = vbLf Or Mid(doc_text, i3, 1) = vbCr Or Mid(doc_text, i3, 1) = vbTab Then
                            ' Line breaks and tabs become spaces and hyphens become spaces. The
                            ' cleaned value is then split into a date and a place.
                            suçyeri1 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(doc_text, i2 + 1, i3 - i2).Trim, vbCrLf, ""), vbNewLine, ""), vbCr, " "), vbLf, " "), vbTab, " "), "-", " ").Trim
                            ' Digits, "/" and "." are gathered from anywhere in the value, up to
                            ' 10 characters, to form the date. That date text is then removed to
                            ' leave the place. For example, "Ankara 12.03.2020" gives suçtarihi
                            ' "12.03.2020" and suçyeri1 "Ankara".
                            For l As Integer = 1 To Len(suçyeri1)
                                Dim karakt As String = Mid(suçyeri1, l, 1)
                                Select Case karakt
                                    Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "/", "."
                                        If Len(suçtarihi) < 10 Then
                                            suçtarihi &= Mid(suçyeri1, l, 1)
                                        End If
                                End Select
                            Next
                            suçtarihi = suçtarihi.Trim
                            suçyeri1 = ReplaceStr(suçyeri1, suçtarihi, "").Trim
                            Exit For
                        End If
                    Next
                End If
            End If

            i1 = 0
            ' Only the first "suç" match in the text is checked; there is no search for a later
            ' one.
            i1 = InStr(1, doc_text, "suç", vbTextCompare)
            If i1 > 0 Then
                Dim i2 As Object = 0
                i2 = InStr(CInt(i1), doc_text, ":", vbTextCompare)
                If i2 > 0 Then
                    Dim suç_ As String = ""
                    ' The text from the match up to the next colon is reduced to its bare label:
                    ' double spaces, tabs, CR, LF and colons are removed, repeating until none are
                    ' left.
                    suç_ = Mid(doc_text, i1, CInt(i2 - i1))
                    Do While InStr(1, suç_, "  ") > 0 Or InStr(1, suç_, vbTab) > 0 Or InStr(1, suç_, ":") > 0 Or InStr(1, suç_, vbNewLine) > 0 Or InStr(1, suç_, vbCr) > 0 Or InStr(1, suç_, vbLf) > 0
                        Application.DoEvents()
                        If CancelSelectedIndex Then GoTo cik
                        suç_ = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(suç_, "  ", ""), vbTab, ""), vbCr, ""), vbLf, ""), ":", "").Trim
                    Loop
                    ' The label must be exactly "suç", case-insensitive, so a first match that
                    ' belongs to "suç tarihi" fails here and suç stays empty. For example, "Suç :
                    ' X" followed by a line break gives suç "X".
                    If StrComp(suç_.ToString.Trim, "suç", vbTextCompare) = 0 Then
                        For i3 As Object = i2 + 1 To Len(doc_text)
                            Application.DoEvents()
                            If CancelSelectedIndex Then GoTo cik
                            If Mid(doc_text, i3, 2) = vbCrLf Or Mid(doc_text, i3, 2) = vbNewLine Or Mid(doc_text, i3, 1) = vbLf Or Mid(doc_text, i3, 1) = vbCr Or Mid(doc_text, i3, 1) = vbTab Then
                                suç = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(doc_text, i2 + 1, i3 - i2).Trim, vbCrLf, ""), vbNewLine, ""), vbCr, " "), vbLf, " "), vbTab, " "), "-", " ").Trim
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If


            gönderensavcı1 = ""
            i1 = 0
            ' Text before the first "Cumhuriyet Savcısı" match is searched for the gönderensavcı
            ' name.
            i1 = InStr(1, doc_text, "Cumhuriyet Savcısı", vbTextCompare)
            If i1 > 0 Then
                ' Walks back to the nearest LF before the match. That LF marks the start of the
                ' match's line and becomes satirbas. If there is no LF, nothing is taken.
                For i3 As Object = i1 - 1 To 1 Step -1
                    Application.DoEvents()
                    If CancelSelectedIndex Then GoTo cik
                    If Mid(doc_text, i3, 1) = vbLf Then
                        Dim satirbas As Object = i3
                        For i4 As Object = i3 - 1 To 1 Step -1
                            Application.DoEvents()
                            If CancelSelectedIndex Then GoTo cik
                            ' Walks back line by line above the "Cumhuriyet Savcısı" line. It
                            ' skips lines whose third non-blank character is in Rakamlar, and the
                            ' line above a skipped one then ends where the skipped one begins. The
                            ' first line that passes becomes the prosecutor: upper-cased, with
                            ' digits and hyphens removed.
                            If Mid(doc_text, i4, 1) = vbLf And InStr(1, Rakamlar, Mid(Mid(doc_text, i4 + 1, satirbas - i4).Trim, 3, 1)) <= 0 Then
                                gönderensavcı1 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(UpperText(Mid(doc_text, i4 + 1, satirbas - i4).Trim, False), vbCrLf, ""), vbNewLine, ""), vbCr, " "), vbLf, " "), "-", "").Trim
                                gönderensavcı1 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(gönderensavcı1, "0", ""), "1", ""), "2", ""), "3", ""), "4", ""), "5", ""), "6", ""), "7", ""), "8", ""), "9", "")
                                ' Leaves both backward loops at once. If no line passes the test,
                                ' gönderensavcı1 stays empty.
                                GoTo devam
                            End If
                            If Mid(doc_text, i4, 1) = vbLf Then satirbas = i4
                        Next
                    End If
                Next
            End If
devam:
            ' Takes the text between <content> and </content>; the +9 skips the opening tag. If
            ' the tag starts at 100, the text begins at 109 and its length is the closing tag's
            ' position minus 109.
            Dim content As Object = Mid(doc_text, InStr(1, doc_text, "<content>", vbBinaryCompare) + 9, InStr(1, doc_text, "</content>", vbBinaryCompare) - (InStr(1, doc_text, "<content>", vbBinaryCompare) + 9))
            ' Each LF-separated content line is a candidate description of a party.
            Dim kişiler() As String = Split(content, vbLf, , vbBinaryCompare)
            For i As Integer = 0 To Me.TarafList.ListObject.Rows.Count - 1
                Application.DoEvents()
                If CancelSelectedIndex Then GoTo cik
                For j As Integer = kişiler.GetLowerBound(0) To kişiler.GetUpperBound(0)
                    Application.DoEvents()
                    If CancelSelectedIndex Then GoTo cik
                    ' A party matches the first content line that contains its kisikurumAdi,
                    ' compared case-insensitively. Later lines are not checked for that party.
                    If InStr(1, kişiler(j), Me.TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, vbTextCompare) > 0 Then
                        ' Normalizes the line in place: double spaces collapse, spaces around ":"
                        ' and "/" are tightened, apostrophes become "<apos>" and tabs become
                        ' spaces. This repeats until no pattern is left, so the stored bilgi text
                        ' is normalized as well.
                        Do While InStr(1, kişiler(j).Trim, "  ") > 0 Or _
                                InStr(1, kişiler(j).Trim, " : ") > 0 Or _
                                InStr(1, kişiler(j).Trim, " :") > 0 Or _
                                InStr(1, kişiler(j).Trim, " / ") > 0 Or _
                                InStr(1, kişiler(j).Trim, "/ ") > 0 Or _
                                InStr(1, kişiler(j).Trim, " /") > 0 Or _
                                InStr(1, kişiler(j).Trim, "'") > 0 Or _
                                InStr(1, kişiler(j).Trim, vbTab) > 0
                            Application.DoEvents()
                            If CancelSelectedIndex Then GoTo cik
                            kişiler(j) = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(kişiler(j).Trim, "  ", " "), " : ", ": "), " :", ": "), " / ", "/"), "/ ", "/"), " /", "/"), "'", "<apos>"), vbTab, " ")
                        Loop
                        ' Marker positions are taken in the trimmed line. The " kızı" marker is
                        ' used only when " oğlu" is absent.
                        Dim oğlu As Object = InStr(1, kişiler(j).Trim, " oğlu", vbTextCompare)
                        If oğlu <= 0 Then oğlu = InStr(1, kişiler(j).Trim, " kızı", vbTextCompare)
                        Dim olma As Object = InStr(1, kişiler(j).Trim, " olma", vbTextCompare)
                        Dim doğumlu As Object = InStr(1, kişiler(j).Trim, " doğumlu", vbTextCompare)
                        ' Family and birth details are parsed only when the line has an oğlu/kızı
                        ' or olma marker and also " doğumlu". Without them, only the bilgi text is
                        ' saved.
                        If (oğlu > 0 Or olma > 0) And doğumlu > 0 Then
                            Dim tespitbaba As Object = False
                            Dim baba As Object = ""
                            ' Scans back from the marker to the nearest comma, colon or tab. The
                            ' text in between, minus the party name, becomes baba. When oğlu is 0,
                            ' the loop runs from -1 down to 1 and so never runs.
                            For i4 As Object = oğlu - 1 To 1 Step -1
                                If Mid(kişiler(j).Trim, i4, 1) = "," Or Mid(kişiler(j).Trim, i4, 1) = ":" Or Mid(kişiler(j).Trim, i4, 1) = vbTab Then
                                    baba = ReplaceStr(ReplaceStr(Mid(kişiler(j).Trim, i4 + 1, oğlu - i4 - 1), ",", ""), Me.TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, "")
                                    baba = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(baba, "  ", " "), ":", ""), "/", ""), ",", ""), "(", ""), ")", ""), vbTab, " ").Trim
                                    ' " ve " inside that text means that both parents are named
                                    ' together before the marker.
                                    If InStr(1, baba, " ve ", vbTextCompare) > 0 Then
                                        tespitbaba = True
                                    End If
                                    Exit For
                                End If
                            Next
                            ' Splits the joined text at " ve ": "A ve B" gives baba1 from "A" and
                            ' ana from "B". Each is cleaned of punctuation and marker words.
                            If tespitbaba = True Then
                                Dim baba1 As Object = UpperText(Mid(baba, 1, InStr(1, baba, " ve ", vbTextCompare) - 1).Trim, False)
                                baba1 = ReplaceStr(ReplaceStr(baba1, ",", ""), Me.TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, "")
                                baba1 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(baba1, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                ' A name is saved only when it is non-empty and IsContainNumber
                                ' returns False. i + 1 is the 1-based TarafList row.
                                If baba1 <> "" And IsContainNumber(baba1) = False Then SaveBaba(baba1, i + 1, False)
                                Dim ana As Object = UpperText(Mid(baba, InStr(1, baba, " ve ", vbTextCompare) + 4).Trim, False)
                                ana = ReplaceStr(ReplaceStr(ana, ",", ""), Me.TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, "")
                                ana = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ana, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                If ana <> "" And IsContainNumber(ana) = False Then SaveAna(ana, i + 1, False)
                                Dim doğumtarihi As Object = 0
                                Dim doğumtarihi1 As Object = ""
                                ' Looks for a 10-character shape: two Rakamlar characters, a
                                ' separator, two more, a separator, then four more. The bound Len
                                ' - 9 keeps i4 + 9 inside the line, so a 10-character line tests
                                ' only i4 = 1.
                                For i4 As Integer = 1 To Len(kişiler(j).Trim) - 9
                                    If InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4, 1)) > 0 Then
                                        If InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 1, 1)) > 0 And InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 2, 1)) <= 0 And _
                                                InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 3, 1)) > 0 And InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 4, 1)) > 0 And _
                                                InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 5, 1)) <= 0 And InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 6, 1)) > 0 And _
                                                InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 7, 1)) > 0 And InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 8, 1)) > 0 And _
                                                InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 9, 1)) > 0 Then
                                            doğumtarihi1 = Mid(kişiler(j).Trim, i4, 1) & Mid(kişiler(j).Trim, i4 + 1, 1) & Mid(kişiler(j).Trim, i4 + 2, 1) & Mid(kişiler(j).Trim, i4 + 3, 1) & Mid(kişiler(j).Trim, i4 + 4, 1) & Mid(kişiler(j).Trim, i4 + 5, 1) & Mid(kişiler(j).Trim, i4 + 6, 1) & Mid(kişiler(j).Trim, i4 + 7, 1) & Mid(kişiler(j).Trim, i4 + 8, 1) & Mid(kişiler(j).Trim, i4 + 9, 1)
                                            ' Separators "/" and "-" become ".", so "05/11/1990"
                                            ' is stored as "05.11.1990". The value is saved only
                                            ' when IsContainChar returns False.
                                            doğumtarihi1 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(doğumtarihi1, "  ", " "), ":", ""), "/", "."), "-", "."), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                            If doğumtarihi1 <> "" And IsContainChar(doğumtarihi1) = False Then
                                                SaveDoğumTarihi(doğumtarihi1, i + 1, False)
                                                ' doğumtarihi records where the date starts. It
                                                ' stays 0 when no date is saved, and then the
                                                ' birth-place step is skipped.
                                                doğumtarihi = i4
                                            End If
                                            Exit For
                                        End If
                                    End If
                                Next
                                Dim doğumyeri As Object = ""
                                ' The birth place is the text from where ana appears in the line
                                ' up to the date, with ana and the marker words removed. For "B
                                ' olma X 01.02.1990", the cut "B olma X " is reduced to "X".
                                If ana <> "" And doğumtarihi > 0 Then
                                    Dim adres As Object = InStr(1, kişiler(j).Trim, ana, vbTextCompare)
                                    If adres > 0 Then
                                        doğumyeri = UpperText(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(kişiler(j).Trim, adres, doğumtarihi - adres), ana, "").Trim, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim, False)
                                        doğumyeri = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(doğumyeri, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                        If doğumyeri <> "" And IsContainNumber(doğumyeri) = False Then SaveDoğumYeri(doğumyeri, i + 1, False)
                                    End If
                                End If

                            Else

                                ' Separate parents: baba is the text before oğlu/kızı back to a
                                ' comma, colon, closing parenthesis or tab.
                                Dim baba1 As Object = ""
                                For i4 As Object = oğlu - 1 To 1 Step -1
                                    If Mid(kişiler(j).Trim, i4, 1) = "," Or Mid(kişiler(j).Trim, i4, 1) = ":" Or Mid(kişiler(j).Trim, i4, 1) = ")" Or Mid(kişiler(j).Trim, i4, 1) = vbTab Then
                                        baba1 = UpperText(ReplaceStr(ReplaceStr(Mid(kişiler(j).Trim, i4 + 1, oğlu - i4 - 1), ",", ""), Me.TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, ""), False)
                                        baba1 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(baba1, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                        If baba1 <> "" And IsContainNumber(baba1) = False Then SaveBaba(baba1, i + 1, False)
                                        Exit For
                                    End If
                                Next
                                Dim ana As Object = ""
                                ' ana is the text between an OĞLU/KIZI marker and olma. The i4 + 5
                                ' skips the four-letter marker and its following space, so "A oğlu
                                ' B olma" gives "B". When olma is 0, the loop never runs.
                                For i4 As Object = olma - 1 To 1 Step -1
                                    If UpperText(Mid(kişiler(j).Trim, i4, 4), False) = "OĞLU" Or UpperText(Mid(kişiler(j).Trim, i4, 4), False) = "KIZI" Then
                                        ana = UpperText(ReplaceStr(ReplaceStr(Mid(kişiler(j).Trim, i4 + 5, olma - (i4 + 5)), ",", ""), Me.TarafList.ListObject.Rows(i).Cells("kisikurumAdi").Value.ToString.Trim, ""), False)
                                        ana = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ana, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                        If ana <> "" And IsContainNumber(ana) = False Then SaveAna(ana, i + 1, False)
                                        Exit For
                                    End If
                                Next
                                ' Same date scan and birth-place logic as in the joined-parents
                                ' branch, using the ana found here.
                                Dim doğumtarihi As Object = 0
                                Dim doğumtarihi1 As Object = ""
                                For i4 As Integer = 1 To Len(kişiler(j).Trim) - 9
                                    If InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4, 1)) > 0 Then
                                        If InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 1, 1)) > 0 And InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 2, 1)) <= 0 And _
                                                InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 3, 1)) > 0 And InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 4, 1)) > 0 And _
                                                InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 5, 1)) <= 0 And InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 6, 1)) > 0 And _
                                                InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 7, 1)) > 0 And InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 8, 1)) > 0 And _
                                                InStr(1, Rakamlar, Mid(kişiler(j).Trim, i4 + 9, 1)) > 0 Then
                                            doğumtarihi1 = Mid(kişiler(j).Trim, i4, 1) & Mid(kişiler(j).Trim, i4 + 1, 1) & Mid(kişiler(j).Trim, i4 + 2, 1) & Mid(kişiler(j).Trim, i4 + 3, 1) & Mid(kişiler(j).Trim, i4 + 4, 1) & Mid(kişiler(j).Trim, i4 + 5, 1) & Mid(kişiler(j).Trim, i4 + 6, 1) & Mid(kişiler(j).Trim, i4 + 7, 1) & Mid(kişiler(j).Trim, i4 + 8, 1) & Mid(kişiler(j).Trim, i4 + 9, 1)
                                            doğumtarihi1 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(doğumtarihi1, "  ", " "), ":", ""), "/", "."), "-", "."), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                            If doğumtarihi1 <> "" And IsContainChar(doğumtarihi1) = False Then
                                                SaveDoğumTarihi(doğumtarihi1, i + 1, False)
                                                doğumtarihi = i4
                                            End If
                                            Exit For
                                        End If
                                    End If
                                Next
                                Dim doğumyeri As Object = ""
                                If ana <> "" And doğumtarihi > 0 Then
                                    Dim adres As Object = InStr(1, kişiler(j).Trim, ana, vbTextCompare)
                                    If adres > 0 Then
                                        doğumyeri = UpperText(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(kişiler(j).Trim, adres, doğumtarihi - adres), ana, "").Trim, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim, False)
                                        doğumyeri = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(doğumyeri, "  ", " "), ":", ""), "/", ""), "-", ""), ",", ""), "(", ""), ")", ""), vbTab, " "), "oğlu", ""), "kızı", ""), "olma", "").Trim
                                        If doğumyeri <> "" And IsContainNumber(doğumyeri) = False Then SaveDoğumYeri(doğumyeri, i + 1, False)
                                    End If
                                End If

                            End If
                        End If
                        ' The grid cell and the Taraf row receive the whole normalized line. The
                        ' row is keyed by tcme, dosyaId and guncelKisiKurumNo, so only this
                        ' party's record changes.
                        Me.TarafList.ListObject.Rows(i).Cells("bilgi").Value = kişiler(j).Trim
                        Dim Sqlt As New SQLite.SQLiteCommand
                        Sqlt.Connection = Connection
                        Sqlt.CommandType = CommandType.Text
                        Sqlt.CommandText = "update Taraf set bilgi=@bilgi where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kisiKurumNo"
                        Sqlt.Parameters.AddWithValue("@bilgi", kişiler(j).Trim)
                        Sqlt.Parameters.AddWithValue("@tcme", gTC)
                        Sqlt.Parameters.AddWithValue("@dosyaId", gDosyaId)
                        Sqlt.Parameters.AddWithValue("@kisiKurumNo", Me.TarafList.ListObject.Rows(i).Cells("guncelKisiKurumNo").Value.ToString.Trim)

                        Using cmd As SQLite.SQLiteCommand = Sqlt
                            cmd.ExecuteNonQuery()
                        End Using
                        ' Called with the 1-based row. Exit For then stops the line search for
                        ' this party after its first match.
                        TarafList_SelectionChange(0, i + 1)
                        Exit For
                    End If
                Next
            Next

            ' Collapses repeated spaces in the three values before they are stored.
            Do While InStr(1, suç, "  ") > 0
                Application.DoEvents()
                If CancelSelectedIndex Then GoTo cik
                suç = ReplaceStr(suç, "  ", " ")
            Loop

            Do While InStr(1, suçyeri1, "  ") > 0
                Application.DoEvents()
                If CancelSelectedIndex Then GoTo cik
                suçyeri1 = ReplaceStr(suçyeri1, "  ", " ")
            Loop

            Do While InStr(1, gönderensavcı1, "  ") > 0
                Application.DoEvents()
                If CancelSelectedIndex Then GoTo cik
                gönderensavcı1 = ReplaceStr(gönderensavcı1, "  ", " ")
            Loop
            ' After this line, gelensayfa holds the downloaded text only when no cached text was
            ' used at the start; otherwise it is empty. This decides whether the text is cached
            ' below.
            gelensayfa = IIf(gelensayfa = "", cachedDocText, "")
            ' A found suç is written to the grid and the Dosya table. The text box is updated only
            ' if the selected row is still this file, because the selection can change while
            ' DoEvents runs.
            If suç <> "" Then
                Me.DosyaList.ListObject.Rows(dIndex).Cells("suç").Value = suç
                Dim Sqlt As New SQLite.SQLiteCommand
                Sqlt.Connection = Connection
                Sqlt.CommandType = CommandType.Text
                Sqlt.CommandText = "update Dosya set suç=@suc where tcme=@tcme and dosyaId=@dosyaId"
                Sqlt.Parameters.AddWithValue("@suc", suç)
                Sqlt.Parameters.AddWithValue("@tcme", gTC)
                Sqlt.Parameters.AddWithValue("@dosyaId", gDosyaId)

                Using cmd As SQLite.SQLiteCommand = Sqlt
                    cmd.ExecuteNonQuery()
                End Using
                If Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("tcme").Value) = gTC And _
                        Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("dosyaId").Value) = gDosyaId Then
                    Me.txtSuç.Text = suç
                    Me.txtSuç.AccessibleDescription = Me.txtSuç.Text
                End If
            Else
                ' With nothing found, only the grid cell is cleared; the database value is left as
                ' it was.
                Me.DosyaList.ListObject.Rows(dIndex).Cells("suç").Value = suç
            End If

            If suçtarihi <> "" Then
                Me.DosyaList.ListObject.Rows(dIndex).Cells("suçtarihi").Value = suçtarihi
                Dim Sqlt As New SQLite.SQLiteCommand
                Sqlt.Connection = Connection
                Sqlt.CommandType = CommandType.Text
                Sqlt.CommandText = "update Dosya set suçtarihi=@suctarihi where tcme=@tcme and dosyaId=@dosyaId"
                Sqlt.Parameters.AddWithValue("@suctarihi", suçtarihi)
                Sqlt.Parameters.AddWithValue("@tcme", gTC)
                Sqlt.Parameters.AddWithValue("@dosyaId", gDosyaId)

                Using cmd As SQLite.SQLiteCommand = Sqlt
                    cmd.ExecuteNonQuery()
                End Using
                If Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("tcme").Value) = gTC And _
                        Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("dosyaId").Value) = gDosyaId Then
                    Me.txtSuçTarihi.Text = suçtarihi
                    Me.txtSuçTarihi.AccessibleDescription = Me.txtSuçTarihi.Text
                End If
            Else
                Me.DosyaList.ListObject.Rows(dIndex).Cells("suçtarihi").Value = suçtarihi
            End If

            ' suçyeri is saved the same way, but no text box is updated for it.
            If suçyeri1 <> "" Then
                Me.DosyaList.ListObject.Rows(dIndex).Cells("suçyeri").Value = suçyeri1
                Dim Sqlt As New SQLite.SQLiteCommand
                Sqlt.Connection = Connection
                Sqlt.CommandType = CommandType.Text
                Sqlt.CommandText = "update Dosya set suçyeri=@sucyeri where tcme=@tcme and dosyaId=@dosyaId"
                Sqlt.Parameters.AddWithValue("@sucyeri", suçyeri1)
                Sqlt.Parameters.AddWithValue("@tcme", gTC)
                Sqlt.Parameters.AddWithValue("@dosyaId", gDosyaId)

                Using cmd As SQLite.SQLiteCommand = Sqlt
                    cmd.ExecuteNonQuery()
                End Using
            Else
                Me.DosyaList.ListObject.Rows(dIndex).Cells("suçyeri").Value = suçyeri1
            End If

            ' Nothing is written when the gönderensavcı value is longer than 30 characters,
            ' including caching the document text.
            If (gönderensavcı1 <> "" Or gelensayfa <> "") And Len(gönderensavcı1) <= 30 Then
                If gönderensavcı1 <> "" Then
                    Me.DosyaList.ListObject.Rows(dIndex).Cells("gönderensavcı").Value = gönderensavcı1
                    Dim Sqlt As New SQLite.SQLiteCommand
                    Sqlt.Connection = Connection
                    Sqlt.CommandType = CommandType.Text
                    ' Saving gönderensavcı also clears göndermekararı, so the cached text is
                    ' dropped once a name has been stored.
                    Sqlt.CommandText = "update Dosya set gönderensavcı=@savci, göndermekararı='' where tcme=@tcme and dosyaId=@dosyaId"
                    Sqlt.Parameters.AddWithValue("@savci", gönderensavcı1)
                    Sqlt.Parameters.AddWithValue("@tcme", gTC)
                    Sqlt.Parameters.AddWithValue("@dosyaId", gDosyaId)

                    Using cmd As SQLite.SQLiteCommand = Sqlt
                        cmd.ExecuteNonQuery()
                    End Using
                    If Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("tcme").Value) = gTC And _
                            Convert.ToString(Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("dosyaId").Value) = gDosyaId Then
                        Me.txtGönderenSavcı.Text = gönderensavcı1
                        Me.txtGönderenSavcı.AccessibleDescription = Me.txtGönderenSavcı.Text
                    End If
                Else
                    ' With no name found but freshly downloaded text, the text is kept in
                    ' göndermekararı so that a later call can parse it without downloading again.
                    Me.DosyaList.ListObject.Rows(dIndex).Cells("gönderensavcı").Value = gönderensavcı1
                    Dim Sqlt As New SQLite.SQLiteCommand
                    Sqlt.Connection = Connection
                    Sqlt.CommandType = CommandType.Text
                    Sqlt.CommandText = "update Dosya set göndermekararı=" & IIf(gelensayfa <> "", "@karar", "göndermekararı") & " where tcme=@tcme and dosyaId=@dosyaId"
                    If gelensayfa <> "" Then Sqlt.Parameters.AddWithValue("@karar", gelensayfa)
                    Sqlt.Parameters.AddWithValue("@tcme", gTC)
                    Sqlt.Parameters.AddWithValue("@dosyaId", gDosyaId)

                    Using cmd As SQLite.SQLiteCommand = Sqlt
                        cmd.ExecuteNonQuery()
                    End Using
                End If

            End If
        End If
' Shared exit: clears the loading indicator, stops TimerCounter and restarts the timers that
' StopTimers returned.
cik:
        StatusLabel2.Image = Nothing
        StatusLabel2.AccessibleDescription = ""
        TimerCounter.Enabled = False
        StatusLabel2.Text = ""
        StartTimers(sttt)
    End Sub

End Class
