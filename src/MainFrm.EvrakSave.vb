' Saves and opens documents from the document tree. Each node's tooltip supplies the document IDs,
' and the code looks for a saved copy under the user's documents folder before downloading
' anything. The click handlers refill the shared DownloadNodes array through GetSubNodesCount and
' set DownloadedCount, DownloadWillCount and Downloading. They then run EvrakSaveProcess between
' StopTimers and StartTimers. EvrakSaveProcess works through DownloadNodes in index order, clears
' stale copies in DownloadPath, and downloads each item into a folder path that mirrors the node's
' ancestors; it then hands off to SaveDownloadedFiles and SaveFileTypes.
' EvrakTree.AccessibleDescription holds "esasNo|evrakQueryId": the first field names the case
' folder and the second goes into download URLs.
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Looks for a saved copy of the selected document, first in its tree-derived folder and then
    ''' in that folder's parent, and opens the first match. Only when no copy exists and the
    ''' connection checks pass does it download the selected node on its own.
    ''' </summary>
    Private Sub EvrakSaveShow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EvrakSaveShow.Click
        On Error Resume Next
        Dim ANULNumber As Object
        Dim UNUL As Object
        Dim FoldeRPath As String = ""
        Dim FoundedPath As String = ""
        ANULNumber = ""
        UNUL = ""
        Dim sLines() As String = Nothing
        ' The value is the trimmed piece after the first colon: "Evrak ID: 12" gives "12". A line
        ' starting "Ana Evrak ID:" never matches the "Evrak ID:" test, so the two IDs stay
        ' separate.
        sLines = Split(EvrakTree.SelectedNode.ToolTipText, vbNewLine)
        For Each sLine As String In sLines
            Application.DoEvents()
            ' Cancelling jumps to the open-existing-file path instead of leaving the handler.
            If bCancel = True Then GoTo Show_File
            If Strings.Left(sLine.Trim, Len("Ana Evrak ID:")) = "Ana Evrak ID:" Then ANULNumber = Split(sLine.Trim, ":")(1).Trim
            If Strings.Left(sLine.Trim, Len("Evrak ID:")) = "Evrak ID:" Then UNUL = Split(sLine.Trim, ":")(1).Trim
        Next
        ' A node with neither ID is not a document, so the download flag is cleared and nothing
        ' happens.
        If UNUL = "" And ANULNumber = "" Then
            onEvrakDownload = False
            Exit Sub
        End If
        Dim SelNode As Object
        ' The path is built from the parent's text, then each further ancestor is prepended until
        ' root or Nothing. For example, selected C under B under A under root gives "A\B".
        SelNode = EvrakTree.SelectedNode.Parent
        FoldeRPath = FixPath(SelNode.Text)
        Do
            SelNode = SelNode.Parent
            If SelNode Is EvrakTree.Nodes("root") Or SelNode Is Nothing Then Exit Do
            FoldeRPath = FixPath(SelNode.Text) & "\" & FoldeRPath
        Loop
        FoundedPath = ""
        ' The Evrak ID may appear anywhere in the file name, and only the top directory is
        ' searched. The first non-blank hit jumps to Show_File, which repeats the search and opens
        ' that file.
        Dim FList() As String = System.IO.Directory.GetFiles(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & FoldeRPath, "*" & UNUL & "*.*", System.IO.SearchOption.TopDirectoryOnly)
        For Each FoundedPath In FList
            If FoundedPath.Trim <> "" Then GoTo Show_File
            FoundedPath = ""
        Next
        FoundedPath = ""
        ' GetDirectoryName drops the last path segment, so this second search covers the parent of
        ' the node's folder.
        Dim FList2() As String = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & FoldeRPath), "*" & UNUL & "*.*", System.IO.SearchOption.TopDirectoryOnly)
        For Each FoundedPath In FList2
            If FoundedPath.Trim <> "" Then GoTo Show_File
            FoundedPath = ""
        Next
        ' When offline or the browser check fails, control falls to Show_File, which opens nothing
        ' if no file matched.
        If IsInternet("uzlastirmaci.uyap.gov.tr") = False Or isConnected = False Or CheckChrome(False, False) = False Then GoTo Show_File
        Dim CurrentTimers As Object
        ' The object returned by StopTimers is handed back to StartTimers once the download
        ' finishes.
        CurrentTimers = StopTimers()
        ' Clears and shrinks the shared array to one slot; GetSubNodesCount then fills it from
        ' index 0 upward.
        For i As Integer = DownloadNodes.GetLowerBound(0) To DownloadNodes.GetUpperBound(0)
            DownloadNodes(i) = Nothing
        Next
        Erase DownloadNodes
        ReDim DownloadNodes(0)
        DownloadedCount = 0
        ' Without sAll, only the selected node itself is collected, so at most one item is
        ' downloaded here.
        DownloadWillCount = GetSubNodesCount(EvrakTree.SelectedNode)
        Downloading = ""
        EvrakSaveProcess()
        EvrakMenu.Tag = ""

        StartTimers(CurrentTimers)
        Exit Sub
Show_File:
        FoundedPath = ""
        ' With only an "Ana Evrak ID" there is no pattern to search for, so nothing is opened.
        If UNUL = "" Then Exit Sub
        Dim FList3() As String = System.IO.Directory.GetFiles(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & FoldeRPath, "*" & UNUL & "*.*", System.IO.SearchOption.TopDirectoryOnly)
        For Each FoundedPath In FList3
            ' ShellExecute with "OPEN" launches the file in its associated program; only the first
            ' match is opened.
            If FoundedPath.Trim <> "" Then ShellExecute(Me.Handle, "OPEN", FoundedPath, Nothing, Nothing, SW_SHOWNORMAL) : Exit Sub
            FoundedPath = ""
        Next
        FoundedPath = ""
        Dim FList4() As String = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & FoldeRPath), "*" & UNUL & "*.*", System.IO.SearchOption.TopDirectoryOnly)
        For Each FoundedPath In FList4
            If FoundedPath.Trim <> "" Then ShellExecute(Me.Handle, "OPEN", FoundedPath, Nothing, Nothing, SW_SHOWNORMAL) : Exit Sub
            FoundedPath = ""
        Next
    End Sub

    ''' <summary>
    ''' Downloads the selected node and all its descendants. It returns quietly when IsI or
    ''' isConnected is False or CheckChrome fails, and passes wShow False to EvrakSaveProcess.
    ''' </summary>
    Private Sub EvrakSaveAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EvrakSaveAll.Click
        On Error Resume Next
        If IsI = False Or isConnected = False Then Exit Sub
        If CheckChrome(False, False) = False Then Exit Sub
        Dim CurrentTimers As Object
        CurrentTimers = StopTimers()
        For i As Integer = DownloadNodes.GetLowerBound(0) To DownloadNodes.GetUpperBound(0)
            DownloadNodes(i) = Nothing
        Next
        Erase DownloadNodes
        ReDim DownloadNodes(0)
        DownloadedCount = 0
        DownloadWillCount = GetSubNodesCount(EvrakTree.SelectedNode, True)
        Downloading = "ALL"
        EvrakSaveProcess(False)
        EvrakMenu.Tag = ""
        StartTimers(CurrentTimers)
    End Sub

    Private Sub EvrakOpenFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EvrakOpenFolder.Click
        On Error Resume Next
        Dim dirPath As Object
        ' The case folder is named from the first AccessibleDescription field, and Explorer is
        ' launched only if that folder exists.
        dirPath = MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0))
        If My.Computer.FileSystem.DirectoryExists(dirPath) Then
            Call Shell("explorer """ & dirPath & """", AppWinStyle.NormalFocus)
        End If
    End Sub

    ''' <summary>
    ''' Recursive: the running count travels in through gNCTotal and comes back as the return value.
    ''' UniqueStr is ByRef, so a duplicate ID anywhere in the subtree is added only once.
    ''' </summary>
    Private Function GetSubNodesCount(ByVal sNode As TreeNode, Optional sAll As Boolean = False, Optional ByVal gNCTotal As Long = 0, Optional ByRef UniqueStr As String = "") As Long
        On Error Resume Next
        If InStr(1, sNode.ToolTipText, "Evrak ID:", CompareMethod.Text) > 0 Then
            Dim Unul As Object = ""
            Dim sLines As Object = Nothing
            sLines = Split(sNode.ToolTipText, vbNewLine)
            For Each sLine As Object In sLines
                ' Only the first "Evrak ID:" line of the tooltip is used.
                If Strings.Left(sLine.Trim, Len("Evrak ID:")) = "Evrak ID:" Then
                    Unul = Split(sLine.Trim, ":")(1).Trim
                    Exit For
                End If
            Next
            ' Wrapping both sides in commas matches whole IDs only. For example, "12,34" becomes
            ' ",12,34,", which contains ",12," but not ",1,".
            If InStr(1, "," & UniqueStr & ",", "," & Unul & ",") <= 0 Then
                UniqueStr = UniqueStr & IIf(UniqueStr <> "", ",", "") & Unul
                gNCTotal = gNCTotal + 1
                ' n is the index of the newest ID, and the array grows to match, so
                ' DownloadNodes(k) belongs to the k-th ID in UniqueStr.
                Dim n As Object = Split(UniqueStr, ",").GetUpperBound(0)
                ReDim Preserve DownloadNodes(n)
                ' Prefers the matching node under "Dosyadaki Tüm Evraklar", because
                ' EvrakSaveProcess builds the save folder from the stored node's ancestors.
                Dim ResultNode As TreeNode = GetRealNode(EvrakTree.Nodes("Dosyadaki Tüm Evraklar"), Unul, sNode.Text)
                If ResultNode IsNot Nothing Then
                    DownloadNodes(n) = ResultNode
                Else
                    DownloadNodes(n) = sNode
                End If
            End If
        End If
        ' Child nodes are visited only when sAll is set.
        If sAll Then
            For Each ND In sNode.Nodes
                gNCTotal = GetSubNodesCount(ND, sAll, gNCTotal, UniqueStr)
            Next
        End If
        Return gNCTotal
    End Function

    ''' <summary>
    ''' Depth-first search. A match needs the Evrak ID equal ignoring case and the node text exactly
    ''' equal; when nothing in the subtree matches, the function returns Nothing.
    ''' </summary>
    Private Function GetRealNode(ByVal sNode As TreeNode, ByVal sEid As String, ByVal sText As String) As TreeNode
        On Error Resume Next
        Dim sLines() As String = Split(sNode.ToolTipText, vbNewLine)
        For Each sLine As String In sLines
            If Strings.Left(sLine.Trim, Len("Evrak ID:")) = "Evrak ID:" AndAlso StrComp(Split(sLine.Trim, ":")(1).Trim, sEid, CompareMethod.Text) = 0 And sNode.Text = sText Then Return sNode
        Next
        For Each ND In sNode.Nodes
            ' The first child subtree that returns a node ends the search.
            sNode = GetRealNode(ND, sEid, sText)
            If sNode IsNot Nothing Then Return sNode
        Next
    End Function

    Private Sub EvrakSaveProcess(Optional ByVal wShow As Boolean = True)
        On Error Resume Next
        ' The cancel-all button is enabled only when ProcessList or DList has items.
        btnTümİptal.Enabled = ProcessList.Items.Count > 0 Or DList.Items.Count > 0
        If CheckChrome(False, False) = False Then Exit Sub
        Dim MainPath As Object
        ' Rows is indexed with SelectedRow - 1. The esasNo value goes through ReplaceStr with "/"
        ' and "-" before becoming the case folder, which is created if missing.
        MainPath = MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString.Trim, "/", "-", 1, -1, CompareMethod.Text)
        If Not My.Computer.FileSystem.DirectoryExists(MainPath) Then My.Computer.FileSystem.CreateDirectory(MainPath)

        EvrakMenu.Tag = ""
        ToolStripProgressBar1.ProgressBar.Visible = True
        ToolStripProgressBar1.ProgressBar.Minimum = 0
        ToolStripProgressBar1.ProgressBar.Value = 0
        ToolStripProgressBar1.ProgressBar.Maximum = DownloadWillCount
        Dim UNUL As Object
        Dim nUNUL As Object
        Dim RealEvrakID As Object
        Dim sNode As Object
        Dim BD As Object
        Dim RN As Object
        For i As Integer = DownloadNodes.GetLowerBound(0) To DownloadNodes.GetUpperBound(0)
            ' Cancelling inside the loop leaves before SaveDownloadedFiles runs.
            If bCancel = True Then Exit Sub
            UNUL = ""
            nUNUL = ""
            Dim sLines() As String = Nothing
            sLines = Split(DownloadNodes(i).ToolTipText, vbNewLine)
            For Each sLine As String In sLines
                Application.DoEvents()
                If bCancel = True Then GoTo SkipDownload
                If Strings.Left(sLine.Trim, Len("Ana Evrak ID:")) = "Ana Evrak ID:" Then UNUL = Split(sLine.Trim, ":")(1).Trim
                If Strings.Left(sLine.Trim, Len("Evrak ID:")) = "Evrak ID:" Then nUNUL = Split(sLine.Trim, ":")(1).Trim
            Next
            If nUNUL = "" And UNUL = "" Then
                onEvrakDownload = False
                GoTo SkipDownload
            End If

            RealEvrakID = ""
            ' A second ID is fetched using the URL built from the Evrak ID and the second
            ' AccessibleDescription field; it is also kept in RealEvrakIDPublic.
            RealEvrakID = Chrome_Download_GetEvrakID("https://uzlastirmaci.uyap.gov.tr/download_document_brd.uyap?evrakId=" & ToUrl(nUNUL) & "&dosyaId=" & ToUrl(Split(EvrakTree.AccessibleDescription, "|")(1)))
            RealEvrakIDPublic = RealEvrakID
            sNode = DownloadNodes(i)
            ' For example, node "X" under "Y" under root, with no Ana Evrak ID and a RealEvrakID
            ' of "555", gives BD "X 555" and RN "Y\X 555".
            BD = FixPath(sNode.Text) & IIf(UNUL <> "", " " & FixPath(UNUL), "") & " " & FixPath(RealEvrakID)
            RN = BD
            Do
                sNode = sNode.Parent
                If sNode Is EvrakTree.Nodes("root") Or sNode Is Nothing Then Exit Do
                RN = FixPath(sNode.Text) & IIf(RN <> "", "\" & RN, "")
            Loop
            ' Kill raises an error when nothing matches, which On Error Resume Next passes over.
            ' The loop then waits until Dir finds no match, cancel is set, or 10 seconds pass.
            If nUNUL <> "" Then Kill(DownloadPath & "\*" & FixPath(nUNUL) & "*")
            Dim dd As Object = Now()
            Do
                Application.DoEvents()
            Loop Until bCancel = True Or Dir(DownloadPath & "\*" & FixPath(nUNUL) & "*", vbNormal) = "" Or Math.Abs(DateDiff(DateInterval.Second, dd, Now())) >= 10
            If bCancel = True Then Exit Sub
            If RealEvrakID <> "" Then Kill(DownloadPath & "\*" & FixPath(RealEvrakID) & "*")
            dd = Now()
            Do
                Application.DoEvents()
            Loop Until bCancel = True Or Dir(DownloadPath & "\*" & FixPath(RealEvrakID) & "*", vbNormal) = "" Or Math.Abs(DateDiff(DateInterval.Second, dd, Now())) >= 10
            If bCancel = True Then Exit Sub
            onEvrakDownload = True
            isDownloadBegin = False
            ' Leftover "evrak_<id>.*" files for either ID are also deleted before downloading.
            If nUNUL <> "" Then
                For Each strFile As String In System.IO.Directory.GetFiles(DownloadPath, "evrak_" & FixPath(nUNUL) & ".*", System.IO.SearchOption.TopDirectoryOnly)
                    My.Computer.FileSystem.DeleteFile(strFile)
                Next
            End If
            If RealEvrakID <> "" Then
                For Each strFile As String In System.IO.Directory.GetFiles(DownloadPath, "evrak_" & FixPath(RealEvrakID) & ".*", System.IO.SearchOption.TopDirectoryOnly)
                    My.Computer.FileSystem.DeleteFile(strFile)
                Next
            End If
            ' Rewrites AccessibleDescription from the selected row's esasNo and evrakQueryId,
            ' joined by "|".
            EvrakTree.AccessibleDescription = DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString.Trim & "|" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("evrakQueryId").Value.ToString.Trim
            Dim Result As Object = ""
            ' The file is saved under MainPath\RN, and wShow is passed through unchanged.
            Result = Chrome_Download("https://uzlastirmaci.uyap.gov.tr/download_document_brd.uyap?evrakId=" & ToUrl(nUNUL) & "&dosyaId=" & ToUrl(Split(EvrakTree.AccessibleDescription, "|")(1)), RealEvrakID, MainPath & "\" & RN, wShow)
            ' "CANCEL" resets the status label and progress bar, then leaves before the save step.
            If Result.ToString = "CANCEL" Then StatusLabel4.Image = Nothing : StatusLabel4.Width = 65 : StatusLabel4.Text = "" : ToolStripProgressBar1.ProgressBar.Value = 0 : ToolStripProgressBar1.ProgressBar.Visible = False : Exit Sub
            ' An "EXIT" result is not counted; its target folder is appended to EvrakMenu.Tag, one
            ' folder per line.
            If Result <> "EXIT" Then
                DownloadedCount += 1
            Else
                EvrakMenu.Tag = EvrakMenu.Tag & IIf(EvrakMenu.Tag <> "", vbNewLine, "") & MainPath & "\" & RN
            End If
            ' The width is the measured text width plus 2, with a minimum of 65: a measure of 50
            ' gives 65, and 80 gives 82.
            StatusLabel4.Width = IIf(TextRenderer.MeasureText("İndiriliyor (" & DownloadedCount & "/" & DownloadWillCount & ")", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("İndiriliyor (" & DownloadedCount & "/" & DownloadWillCount & ")", StatusLabel4.Font).Width + 2)
            StatusLabel4.Text = "İndiriliyor (" & DownloadedCount & "/" & DownloadWillCount & ")"
            ToolStripProgressBar1.ProgressBar.Value = DownloadedCount
SkipDownload:
        Next
        StatusLabel4.Image = PicLoading.Image
        StatusLabel4.Width = IIf(TextRenderer.MeasureText("Evraklar kaydediliyor...", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Evraklar kaydediliyor...", StatusLabel4.Font).Width + 2)
        StatusLabel4.Text = "Evraklar kaydediliyor..."
        ToolStripProgressBar1.ProgressBar.Value = 0
        ToolStripProgressBar1.ProgressBar.Visible = False
        Dim ResultStatus As Object = ""
        ' The status from SaveDownloadedFiles is passed unchanged to SaveFileTypes.
        ResultStatus = SaveDownloadedFiles()
        SaveFileTypes(ResultStatus)
    End Sub
End Class
