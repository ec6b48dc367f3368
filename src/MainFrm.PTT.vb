' Finds the PTT shipment tracking number for the document selected in EvrakTree and opens it on
' the PTT tracking site in the embedded Chrome panel. The menu handler first reads the number from
' the node's tooltip, then from the local ptt table. Failing both, it looks for the document's
' file on disk, downloading it through EvrakSaveProcess when absent, and reads the number from the
' first page of a PDF with GetTakipNo. A number read from disk is stored in ptt, and
' EvrakTree_AfterSelect is rerun for the node before PTT drives the site through Chrome_Navigate
' and Chrome_Element. GetPixelFromHwnd reads one screen pixel through Win32 device contexts.
Imports System.Runtime.InteropServices
Imports System.Data.SQLite
Imports System
Imports System.IO.Compression.ZipFile
Imports System.IO
Imports System.Media
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Resolves a tracking number for the selected document by tooltip, database, then files on
    ''' disk, and hands the first one found to PTT.
    ''' </summary>
    Private Sub Mn_PTTtakip_Click(sender As Object, e As EventArgs) Handles Mn_PTTtakip.Click
        ' Under On Error Resume Next a failing statement is skipped and the handler goes on with
        ' whatever values were set before it.
        On Error Resume Next
        Dim RefNode
        Dim NodeNamesPath As String = ""
        Dim EvrakPath As String = ""
        Dim EvrakID As String = ""
        Dim TakipNo As String = ""

        ' Nothing is attempted unless IsInternet reports the host reachable; IsI is not local, so
        ' this result stays visible to other code.
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")
        If IsI = False Then Exit Sub
        Dim Lines() As String = Nothing
        ' Each tooltip line is checked for the two label prefixes, and the value is the text
        ' between the first colon and any second one, e.g. "Evrak ID: 12345" gives "12345". A
        ' later matching line overwrites an earlier one.
        Lines = Split(EvrakTree.SelectedNode.ToolTipText, vbNewLine)
        For Each Line In Lines
            System.Windows.Forms.Application.DoEvents()
            ' DoEvents keeps the form responsive, and bCancel set meanwhile stops the scan.
            If bCancel Then Exit Sub
            If Strings.Left(Line.Trim, Len("Evrak ID:")) = "Evrak ID:" Then
                EvrakID = Split(Line.Trim, ":")(1).Trim
            End If
            If Strings.Left(Line.Trim, Len("PTT Gönderi No:")) = "PTT Gönderi No:" Then
                TakipNo = Split(Line.Trim, ":")(1).Trim
            End If
        Next
        ' Without a document ID there is nothing to look up, so onEvrakDownload is cleared before
        ' leaving.
        If EvrakID = "" Then
            onEvrakDownload = False
            Exit Sub
        End If
        If EvrakID <> "" And TakipNo.Trim = "" Then
            Dim cmd3 As New SQLiteCommand
            cmd3.Connection = Connection
            cmd3.CommandType = CommandType.Text
            cmd3.CommandText = "select takipno from ptt where eid=@eid limit 1"
            cmd3.Parameters.AddWithValue("@eid", EvrakID)
            ' ExecuteScalar returns Nothing when no row matches, so ToString fails and, under On
            ' Error Resume Next, TakipNo stays empty.
            TakipNo = cmd3.ExecuteScalar.ToString.Trim
            If TakipNo.Trim <> "" Then
                ' A stored number found here makes the handler rerun EvrakTree_AfterSelect for the
                ' same node before tracking it.
                Dim args As New TreeViewEventArgs(EvrakTree.SelectedNode)
                EvrakTree_AfterSelect(Nothing, args)
            End If
        End If
        If TakipNo.Trim <> "" Then
            PTT(TakipNo)
            Exit Sub
        Else
            ' The folder path is built from the selected node's ancestors, not the node itself:
            ' each parent's text passes through FixPath and is prefixed, stopping at the node
            ' keyed "root" or at the top. For a node under root > A > B the result is "A\B".
            RefNode = EvrakTree.SelectedNode.Parent
            NodeNamesPath = FixPath(RefNode.Text)
            Do
                RefNode = RefNode.Parent
                If RefNode Is EvrakTree.Nodes("root") Or RefNode Is Nothing Then Exit Do
                NodeNamesPath = FixPath(RefNode.Text) & "\" & NodeNamesPath
            Loop
            EvrakPath = ""
            ' Searches the node's folder, under the first "|"-separated part of
            ' EvrakTree.AccessibleDescription, for a file whose name contains the ID. EvrakPath
            ' ends at the first non-blank name, or empty when none matches, because the body
            ' clears it before each next pass.
            For Each EvrakPath In Directory.GetFiles(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & NodeNamesPath, "*" & EvrakID & "*.*", SearchOption.TopDirectoryOnly)
                If EvrakPath.Trim <> "" Then Exit For
                EvrakPath = ""
            Next
            If EvrakPath.Trim = "" Then
                EvrakPath = ""
                ' Path.GetDirectoryName drops the last folder, so this repeats the search one
                ' level up.
                For Each EvrakPath In Directory.GetFiles(Path.GetDirectoryName(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & NodeNamesPath), "*" & EvrakID & "*.*", SearchOption.TopDirectoryOnly)
                    If EvrakPath.Trim <> "" Then Exit For
                    EvrakPath = ""
                Next
                If EvrakPath.Trim = "" Then
                    ' With no file in either place, EvrakPath is set to the folder itself; being
                    ' non-blank, it lets the searches below still run after the download attempt.
                    EvrakPath = MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & NodeNamesPath
                    If TakipNo = "" Then

                        ' Downloading needs a connection and a running Chrome; timers are paused
                        ' around the download and restarted with the value StopTimers returned.
                        If isConnected = True And CheckChrome(False, False) = True Then
                            Dim pauseMainTimer As Object
                            pauseMainTimer = StopTimers()

                            ' DownloadNodes is emptied and recreated with one slot and the
                            ' counters reset, so EvrakSaveProcess starts from a clean download
                            ' state; DownloadWillCount comes from GetSubNodesCount for the
                            ' selected node.
                            For i As Integer = DownloadNodes.GetLowerBound(0) To DownloadNodes.GetUpperBound(0)
                                DownloadNodes(i) = Nothing
                            Next

                            DownloadNodes = Nothing

                            ReDim DownloadNodes(0)
                            DownloadedCount = 0
                            DownloadWillCount = GetSubNodesCount(EvrakTree.SelectedNode, False, 0, "")
                            Downloading = ""
                            ' RealEvrakIDPublic is cleared before the download; the first two
                            ' searches below act only when something has set it non-blank again.
                            RealEvrakIDPublic = ""
                            EvrakSaveProcess(False)
                            EvrakMenu.Tag = ""
                            StartTimers(pauseMainTimer)
                        End If
                    End If
                End If
            End If
        End If

        ' Four searches follow in order: folder and parent folder by RealEvrakIDPublic, then
        ' folder and parent folder by EvrakID. Each reads PDF files only and stops at the first
        ' file that yields a number.
        If EvrakPath.Trim <> "" Then
            EvrakPath = ""
            For Each EvrakPath In Directory.GetFiles(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & NodeNamesPath, "*" & RealEvrakIDPublic & "*.*", SearchOption.TopDirectoryOnly)
                ' With RealEvrakIDPublic blank the pattern is "**.*", which lists every file, so
                ' this test keeps the search from acting on unrelated files.
                If EvrakPath.Trim <> "" And RealEvrakIDPublic.Trim <> "" Then

                    ' The extension is compared without its dot and ignoring case, so ".PDF" and
                    ' ".pdf" both pass; other files are skipped.
                    If TakipNo = "" And StrComp(ReplaceStr(IO.Path.GetExtension(EvrakPath), ".", "", 1, -1, CompareMethod.Text).Trim, "pdf", CompareMethod.Text) = 0 Then
                        TakipNo = GetTakipNo(EvrakPath)
                    End If
                    ' A found number is inserted into ptt under EvrakID, where the lookup at the
                    ' top of the handler finds it on a later run; the node is then refreshed
                    ' through EvrakTree_AfterSelect and the number is tracked.
                    If TakipNo.Trim <> "" Then
                        Dim cmd3 As New SQLiteCommand
                        cmd3.Connection = Connection
                        cmd3.CommandType = CommandType.Text
                        cmd3.CommandText = "insert into ptt (eid,takipno) values (@eid,@takipno)"
                        cmd3.Parameters.AddWithValue("@eid", EvrakID)
                        cmd3.Parameters.AddWithValue("@takipno", TakipNo.Trim)
                        Dim result As Object = cmd3.ExecuteNonQuery()
                        Dim args As New TreeViewEventArgs(EvrakTree.SelectedNode)
                        EvrakTree_AfterSelect(Nothing, args)
                        PTT(TakipNo)
                    End If
                    ' The first file that holds a number ends the handler; when no file here holds
                    ' one, the later searches still run.
                    If TakipNo.Trim <> "" Then Exit Sub
                End If
                EvrakPath = ""
            Next
            EvrakPath = ""
            ' Same steps as the previous loop, one folder level up.
            For Each EvrakPath In Directory.GetFiles(Path.GetDirectoryName(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & NodeNamesPath), "*" & RealEvrakIDPublic & "*.*", SearchOption.TopDirectoryOnly)
                If EvrakPath.Trim <> "" And RealEvrakIDPublic.Trim <> "" Then
                    If TakipNo = "" And StrComp(ReplaceStr(IO.Path.GetExtension(EvrakPath), ".", "", 1, -1, CompareMethod.Text).Trim, "pdf", CompareMethod.Text) = 0 Then
                        TakipNo = GetTakipNo(EvrakPath)
                    End If
                    If TakipNo.Trim <> "" Then
                        Dim cmd3 As New SQLiteCommand
                        cmd3.Connection = Connection
                        cmd3.CommandType = CommandType.Text
                        cmd3.CommandText = "insert into ptt (eid,takipno) values (@eid,@takipno)"
                        cmd3.Parameters.AddWithValue("@eid", EvrakID)
                        cmd3.Parameters.AddWithValue("@takipno", TakipNo.Trim)
                        Dim result As Object = cmd3.ExecuteNonQuery()
                        Dim args As New TreeViewEventArgs(EvrakTree.SelectedNode)
                        EvrakTree_AfterSelect(Nothing, args)
                        PTT(TakipNo)
                    End If
                    If TakipNo.Trim <> "" Then Exit Sub
                End If
                EvrakPath = ""
            Next
            EvrakPath = ""
            ' Falls back to the document's own ID; no extra guard is needed because EvrakID is
            ' known to be non-blank here.
            For Each EvrakPath In Directory.GetFiles(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & NodeNamesPath, "*" & EvrakID & "*.*", SearchOption.TopDirectoryOnly)
                If EvrakPath.Trim <> "" Then
                    If TakipNo = "" And StrComp(ReplaceStr(IO.Path.GetExtension(EvrakPath), ".", "", 1, -1, CompareMethod.Text).Trim, "pdf", CompareMethod.Text) = 0 Then
                        TakipNo = GetTakipNo(EvrakPath)
                    End If
                    If TakipNo.Trim <> "" Then
                        Dim cmd3 As New SQLiteCommand
                        cmd3.Connection = Connection
                        cmd3.CommandType = CommandType.Text
                        cmd3.CommandText = "insert into ptt (eid,takipno) values (@eid,@takipno)"
                        cmd3.Parameters.AddWithValue("@eid", EvrakID)
                        cmd3.Parameters.AddWithValue("@takipno", TakipNo.Trim)
                        Dim result As Object = cmd3.ExecuteNonQuery()
                        Dim args As New TreeViewEventArgs(EvrakTree.SelectedNode)
                        EvrakTree_AfterSelect(Nothing, args)
                        PTT(TakipNo)
                    End If
                    If TakipNo.Trim <> "" Then Exit Sub
                End If
                EvrakPath = ""
            Next
            EvrakPath = ""
            ' Last search, one level up; it ends with Exit For rather than Exit Sub, which reaches
            ' the same end of the handler.
            For Each EvrakPath In Directory.GetFiles(Path.GetDirectoryName(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & NodeNamesPath), "*" & EvrakID & "*.*", SearchOption.TopDirectoryOnly)
                If EvrakPath.Trim <> "" Then
                    If TakipNo = "" And StrComp(ReplaceStr(IO.Path.GetExtension(EvrakPath), ".", "", 1, -1, CompareMethod.Text).Trim, "pdf", CompareMethod.Text) = 0 Then
                        TakipNo = GetTakipNo(EvrakPath)
                    End If
                    If TakipNo.Trim <> "" Then
                        Dim cmd3 As New SQLiteCommand
                        cmd3.Connection = Connection
                        cmd3.CommandType = CommandType.Text
                        cmd3.CommandText = "insert into ptt (eid,takipno) values (@eid,@takipno)"
                        cmd3.Parameters.AddWithValue("@eid", EvrakID)
                        cmd3.Parameters.AddWithValue("@takipno", TakipNo.Trim)
                        Dim result As Object = cmd3.ExecuteNonQuery()
                        Dim args As New TreeViewEventArgs(EvrakTree.SelectedNode)
                        EvrakTree_AfterSelect(Nothing, args)
                        PTT(TakipNo)
                    End If
                    If TakipNo.Trim <> "" Then Exit For
                End If
                EvrakPath = ""
            Next
        End If
    End Sub
    ''' <summary>
    ''' Reads the text of the PDF's first page and returns the first 13-digit number found after an
    ''' asterisk, or an empty string when there is none.
    ''' </summary>
    Private Function GetTakipNo(pdfFile As String) As String
        On Error Resume Next
        Dim pdfDoc As New Spire.Pdf.PdfDocument()
        pdfDoc.LoadFromFile(pdfFile)
        ' Only page 0 is read, and the document is closed before the text is scanned.
        Dim page = pdfDoc.Pages(0)
        Dim extractor = New Spire.Pdf.Texts.PdfTextExtractor(page)
        Dim extractOptions = New Spire.Pdf.Texts.PdfTextExtractOptions()
        extractOptions.IsExtractAllText = True
        Dim content As [String] = extractor.ExtractText(extractOptions)
        pdfDoc.Close()
        GetTakipNo = ""
        Dim ptt3 As String = ""
        If content.Trim <> "" Then
            If content.Trim <> "" Then
                ' Each asterisk starts a 15-character window, room for a 13-digit number between
                ' two asterisks. The ReplaceStr chain is given line breaks, tabs, spaces and
                ' asterisks to remove, e.g. "*1234567890123*" leaves "1234567890123".
                For i As Int32 = 1 To Len(content)
                    ptt3 = ""
                    If Mid(content, i, 1) = ChrW(42) Then

                        ptt3 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(content, i, 15), vbCrLf, " ", 1, -1, CompareMethod.Text), vbNewLine, " ", 1, -1, CompareMethod.Text), vbCr, "", 1, -1, CompareMethod.Text), vbLf, "", 1, -1, CompareMethod.Text), vbTab, "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text), "*", "", 1, -1, CompareMethod.Text)

                        ' Exactly 13 characters must remain and all 13 must be digits (ChrW 48 to
                        ' 57 are "0" to "9"); otherwise the result is cleared and the scan goes on
                        ' at the next character. For "*12345ABC90123*" only 10 digits survive, so
                        ' it is rejected.
                        If Len(ptt3) = 13 Then
                            GetTakipNo = ""
                            For j As Int32 = 1 To Len(ptt3)
                                Select Case Mid(ptt3, j, 1)
                                    Case ChrW(48), ChrW(49), ChrW(50), ChrW(51), ChrW(52), ChrW(53), ChrW(54), ChrW(55), ChrW(56), ChrW(57)
                                        GetTakipNo = GetTakipNo & Mid(ptt3, j, 1)
                                End Select
                            Next
                            If Len(GetTakipNo) = 13 Then
                                Exit For
                            Else
                                GetTakipNo = ""
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' The button opens the tracking page without a number through PTTMain.
    ''' </summary>
    Private Sub BtnPTT_Click(sender As Object, e As EventArgs) Handles BtnPTT.Click
        On Error Resume Next
        PTTMain()
    End Sub

    ''' <summary>
    ''' Runs the same preparation as PTT: internet check, Chrome opened if it is not running and
    ''' then verified, the Chrome tab shown, then the tracking page loaded. A "CANCEL" result from
    ''' Chrome_Navigate ends it.
    ''' </summary>
    Private Sub PTTMain()
        On Error Resume Next
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")
        If IsI = False Then Exit Sub
        If CheckChrome(False, False) = False Then OpenChrome(False)
        If CheckChrome(True, True) = False Then Exit Sub
        TabMain.SelectTab("PanelChrome")
        TabMain.Refresh()
        PanelChrome.Refresh()
        IHtml = Chrome_Navigate("https://gonderitakip.ptt.gov.tr/Track/Index", True)
        If IHtml.ToString = "CANCEL" Then Exit Sub : If CancelConnect = True Then Exit Sub
        If InStr(1, IHtml, "Takip Numaranızı Giriniz", vbBinaryCompare) <= 0 And InStr(1, IHtml, "Sorgula - PTT Gönderi Takip", vbBinaryCompare) <= 0 And InStr(1, IHtml, "Bu sayfada görüntülenecek sonuçlar bilgi amaçlıdır", vbBinaryCompare) <= 0 Then
        End If
    End Sub

    ''' <summary>
    ''' Types PTTNO into the tracking page's search box and submits it; a blank number does nothing.
    ''' </summary>
    Private Sub PTT(Optional ByVal PTTNO As String = "")
        On Error Resume Next
        If PTTNO.Trim = "" Then Exit Sub
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")
        If IsI = False Then Exit Sub
        ' Chrome is opened only when the first check fails, and the second check must then pass
        ' before anything is shown.
        If CheckChrome(False, False) = False Then OpenChrome(False)
        If CheckChrome(True, True) = False Then Exit Sub
        TabMain.SelectTab("PanelChrome")
        TabMain.Refresh()
        PanelChrome.Refresh()
        If PTTNO.Trim <> "" Then
            IHtml = Chrome_Navigate("https://gonderitakip.ptt.gov.tr/Track/Index", True)
            If IHtml.ToString = "CANCEL" Then Exit Sub
            If CancelConnect = True Then Exit Sub
            ' The page is accepted only if it shows one of three known texts of the tracking page;
            ' otherwise the number is not typed.
            If InStr(1, IHtml, "Takip Numaranızı Giriniz", vbBinaryCompare) <= 0 And InStr(1, IHtml, "Sorgula - PTT Gönderi Takip", vbBinaryCompare) <= 0 And InStr(1, IHtml, "Bu sayfada görüntülenecek sonuçlar bilgi amaçlıdır", vbBinaryCompare) <= 0 Then Exit Sub
            ' Chrome_Element takes a "~"-separated command: locate by Id "search-area", then the
            ' action and its argument. The box is cleared, the number typed, then Enter sent to
            ' submit, and each step stops on "CANCEL" or CancelConnect.
            IHtml = Chrome_Element("Id~" & "search-area" & "~~ACTION~Clear~", False)
            If IHtml.ToString = "CANCEL" Then Exit Sub
            If CancelConnect = True Then Exit Sub
            IHtml = Chrome_Element("Id~" & "search-area" & "~" & "" & "~ACTION~SendKeys~" & PTTNO, False)
            If IHtml.ToString = "CANCEL" Then Exit Sub
            If CancelConnect = True Then Exit Sub
            IHtml = Chrome_Element("Id~" & "search-area" & "~" & "" & "~ACTION~SendKeys~" & OpenQA.Selenium.Keys.Enter, False)
            If IHtml.ToString = "CANCEL" Then Exit Sub
            If CancelConnect = True Then Exit Sub
            If InStr(1, IHtml, "TAKİP NO :", vbBinaryCompare) <= 0 And InStr(1, IHtml, "ÇIKIŞ", vbBinaryCompare) <= 0 And InStr(1, IHtml, "VARIŞ", vbBinaryCompare) <= 0 Then
            End If
        Else
            IHtml = Chrome_Navigate("https://gonderitakip.ptt.gov.tr/Track/Index", True)
            If IHtml.ToString = "CANCEL" Then Exit Sub : If CancelConnect = True Then Exit Sub
            If InStr(1, IHtml, "Takip Numaranızı Giriniz", vbBinaryCompare) <= 0 And InStr(1, IHtml, "Sorgula - PTT Gönderi Takip", vbBinaryCompare) <= 0 And InStr(1, IHtml, "Bu sayfada görüntülenecek sonuçlar bilgi amaçlıdır", vbBinaryCompare) <= 0 Then
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the colour of one pixel of a window, with x and y measured from the window's
    ''' top-left corner, title bar and borders included, since GetWindowDC covers the whole window.
    ''' </summary>
    Function GetPixelFromHwnd(ByVal Hwnd As Long, ByVal x As Long, ByVal y As Long) _
    As System.Drawing.Color
        On Error Resume Next
        Dim hDC As IntPtr, PixColor As UInteger
        ' The device context from GetWindowDC is released right after the single read so it is not
        ' held.
        hDC = GetWindowDC(Hwnd)
        PixColor = GetPixel(hDC, x, y)
        ReleaseDC(Hwnd, hDC)
        ' GetPixel packs red in the low byte, green in the next and blue in the third; masking and
        ' integer division unpack them. E.g. &H00FF8000 gives red 0, green 128, blue 255.
        GetPixelFromHwnd = System.Drawing.Color.FromArgb(Int(PixColor And 255), Int(PixColor And 65280) \ 256, Int(PixColor And 16711680) \ 65536)
    End Function

End Class
