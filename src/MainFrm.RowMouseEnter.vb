' Partial form code that builds hover tooltips for the party and file lists, removes HTML tags
' from text, and drives the document tree's click, context menu and save actions. Row handlers
' receive a 1-based row number and read the matching 0-based row of the list's backing object. A
' node click stores "esasNo|evrakQueryId" in the tree's AccessibleDescription, which the
' right-click branch later reads to find the local folder. StopTimers and StartTimers form a pair:
' the flag string one returns is what the other takes back, so a save can pause the timers and
' then restore their earlier state.
Partial Public Class MainFrm
    Inherits Form

    Private Sub TarafList_RowMouseEnter(lRow As Long) Handles TarafList.RowMouseEnter
        ' With Resume Next, a check whose cell value fails to convert is skipped and the remaining
        ' checks still run.
        On Error Resume Next
        Dim Bilgi As Object = ""
        ' Each empty field appends a label, with CRLF only between labels, so the list has no
        ' leading line break.
        If Me.TarafList.ListObject.Rows(lRow - 1).Cells("adi").Value.ToString.Trim = "" Then Bilgi &= IIf(Bilgi <> "", Chr(13) & Chr(10), "") & "Adı (Eksik)"
        If Me.TarafList.ListObject.Rows(lRow - 1).Cells("soyadi").Value.ToString.Trim = "" Then Bilgi &= IIf(Bilgi <> "", Chr(13) & Chr(10), "") & "Soyadi (Eksik)"
        If Me.TarafList.ListObject.Rows(lRow - 1).Cells("tarafSifati").Value.ToString.Trim = "" Then Bilgi &= IIf(Bilgi <> "", Chr(13) & Chr(10), "") & "Sıfatı (Eksik)"
        If Me.TarafList.ListObject.Rows(lRow - 1).Cells("tcNo").Value.ToString.Trim = "" Then Bilgi &= IIf(Bilgi <> "", Chr(13) & Chr(10), "") & "T.C. Kimlik Numarası (Eksik)"
        If Me.TarafList.ListObject.Rows(lRow - 1).Cells("baba").Value.ToString.Trim = "" Then Bilgi &= IIf(Bilgi <> "", Chr(13) & Chr(10), "") & "Baba Adı (Eksik)"
        If Me.TarafList.ListObject.Rows(lRow - 1).Cells("ana").Value.ToString.Trim = "" Then Bilgi &= IIf(Bilgi <> "", Chr(13) & Chr(10), "") & "Ana Adı (Eksik)"
        If Me.TarafList.ListObject.Rows(lRow - 1).Cells("doğumyeri").Value.ToString.Trim = "" Then Bilgi &= IIf(Bilgi <> "", Chr(13) & Chr(10), "") & "Doğum Yeri (Eksik)"
        ' A birth date whose first ten characters equal "31.12.3000" counts as missing, the same
        ' as an empty value.
        If IIf(Strings.Left(Me.TarafList.ListObject.Rows(lRow - 1).Cells("doğumtarihi").Value.ToString.Trim, 10) = "31.12.3000", "", Me.TarafList.ListObject.Rows(lRow - 1).Cells("doğumtarihi").Value.ToString.Trim) = "" Then Bilgi &= IIf(Bilgi <> "", Chr(13) & Chr(10), "") & "Doğum Tarihi (Eksik)"
        Dim nText As Object = ""
        nText = ReplaceStr(Me.TarafList.ListObject.Rows(lRow - 1).Cells("bilgi").Value.ToString.Trim, "<apos>", "'", 1, -1, CompareMethod.Text)
        Do While InStr(nText, ", ") > 0 Or InStr(nText, " ,") > 0
            nText = ReplaceStr(ReplaceStr(nText, ", ", ",", 1, -1, CompareMethod.Text), " ,", ",", 1, -1, CompareMethod.Text)
        Loop
        nText = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(nText, Chr(13) & Chr(10) & vbTab, " ", 1, -1, CompareMethod.Text), Chr(13) & Chr(10), " ", 1, -1, CompareMethod.Text), Chr(13) & Chr(10), " ", 1, -1, CompareMethod.Text), vbTab, " ", 1, -1, CompareMethod.Text), vbCr, "", 1, -1, CompareMethod.Text), vbLf, "", 1, -1, CompareMethod.Text), ",", vbCrLf, 1, -1, CompareMethod.Text)
        Do While InStr(nText, "  ") > 0
            nText = ReplaceStr(nText, "  ", " ", 1, -1, CompareMethod.Text)
        Loop
        If InStr(nText, ":") > 0 Then nText = Mid(nText, InStr(nText, ":") + 1).Trim
        ' When fields are missing, a blank line separates their list from the fixed hint;
        ' otherwise the tooltip is just the hint.
        Me.TarafList.RowToolTip(lRow) = Bilgi & IIf(Bilgi <> "", Chr(13) & Chr(10) & Chr(13) & Chr(10), "") & "Tarafa ait bilgileri burada düzenleyebilirsiniz."
    End Sub
    Private Sub DosyaList_RowMouseEnter(lRow As Long) Handles DosyaList.RowMouseEnter
        On Error Resume Next
        ' The cell holds one party per CRLF-separated line, each as comma-separated fields; field
        ' 0 and field 1 are joined with a space and field 2 goes in parentheses.
        Dim Bilgi As Object = Me.DosyaList.ListObject.Rows(lRow - 1).Cells("taraflar").Value.ToString.Trim
        If Bilgi <> "" Then
            Dim nBilgi As Object = ""
            If InStr(Bilgi, Chr(13) & Chr(10)) > 0 Then
                Dim i As Object, BB() As String = Nothing
                BB = Split(Bilgi, Chr(13) & Chr(10))
                i = 1
                For Each Str As String In BB
                    ' Pumping messages lets a cancel request set bCancel mid-loop; exiting then
                    ' leaves the tooltip unchanged.
                    Application.DoEvents()
                    If bCancel Then Exit Sub
                    ' In demo mode each name keeps its first letter and is padded with dashes to
                    ' its original length, e.g. "AB,CDE,X" becomes "1 - A- C-- (X)".
                    nBilgi &= IIf(nBilgi <> "", Chr(13) & Chr(10), "") & i & " - " & IIf(ModeDemo, Strings.Left(Split(Str, ",")(0), 1).PadRight(Len(Split(Str, ",")(0)), "-") & " " & Strings.Left(Split(Str, ",")(1), 1).PadRight(Len(Split(Str, ",")(1)), "-"), Split(Str, ",")(0) & " " & Split(Str, ",")(1)) & " (" & Split(Str, ",")(2) & ")"
                    i += 1
                Next
            Else
                ' A single-line value is formatted the same way with the fixed number 1.
                nBilgi &= IIf(nBilgi <> "", Chr(13) & Chr(10), "") & 1 & " - " & IIf(ModeDemo, Strings.Left(Split(Bilgi, ",")(0), 1).PadRight(Len(Split(Bilgi, ",")(0)), "-") & " " & Strings.Left(Split(Bilgi, ",")(1), 1).PadRight(Len(Split(Bilgi, ",")(1)), "-"), Split(Bilgi, ",")(0) & " " & Split(Bilgi, ",")(1)) & " (" & Split(Bilgi, ",")(2) & ")"
            End If
            Me.DosyaList.RowToolTip(lRow) = nBilgi
        End If
    End Sub

    ''' <summary>
    ''' Text with no "&lt;" is returned unchanged; otherwise only characters after a "&gt;" and
    ''' before the next "&lt;" are collected, each "&gt;" adding a space. For example,
    ''' "&lt;b&gt;Hi&lt;/b&gt;" gives " Hi ".
    ''' </summary>
    Private Function RemoveHTML(ByVal HTMLstring As String) As String
        If HTMLstring.Contains("<") = False Then
            RemoveHTML = HTMLstring
            Exit Function
        End If
        Dim inhtmlTag As Boolean = False
        Dim inhtml_JS As Boolean = False
        Dim HtmlTag As String = ""
        Dim HtmlTagName As String = ""
        RemoveHTML = ""
        For i As Integer = 1 To Len(HTMLstring)
            Application.DoEvents()
            ' On cancel the function returns an empty string, because the result is only assigned
            ' after the loop.
            If bCancel Then Exit Function
            Dim CurrentChar As String = Mid(HTMLstring, i, 1)
            If CurrentChar = "<" And Mid(HTMLstring, i + 1, 6) = "script" Then inhtml_JS = True : HtmlTagName = "script" : inhtmlTag = False
            If CurrentChar = "<" And Mid(HTMLstring, i + 1, 5) = "style" Then inhtml_JS = True : HtmlTagName = "style" : inhtmlTag = False
            ' Inside a script or style block, everything is skipped until its closing tag. The
            ' index then jumps to the last letter of the tag name, so the next pass lands on ">"
            ' and collection resumes.
            If inhtml_JS = True And CurrentChar = "<" And Mid(HTMLstring, i + 1, Len(HtmlTagName) + 1) = "/" & HtmlTagName Then inhtml_JS = False : CurrentChar = "" : i += Len(HtmlTagName) + 1 : inhtmlTag = False
            If inhtml_JS = False Then
                If CurrentChar = ">" Then inhtmlTag = True : HtmlTag &= " " : CurrentChar = ""
                If CurrentChar = "<" Then inhtmlTag = False : CurrentChar = ""
                If inhtmlTag Then HtmlTag &= CurrentChar
            End If
        Next
        RemoveHTML = HtmlTag
    End Function

    Private Sub EvrakTree_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles EvrakTree.NodeMouseDoubleClick
        EvrakSaveShow_Click(Nothing, Nothing)
    End Sub
    Private Sub EvrakTree_NodeMouseClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles EvrakTree.NodeMouseClick
        On Error Resume Next
        ' Saving "esasNo|evrakQueryId" here lets the right-click branch below and other handlers
        ' know which file the node belongs to.
        Me.EvrakTree.AccessibleDescription = Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString.Trim & "|" & Me.DosyaList.ListObject.Rows(Me.DosyaList.SelectedRow - 1).Cells("evrakQueryId").Value.ToString.Trim
        Dim nEid As String = "", SorgulanacakTakipNo As String = ""
        Me.EvrakTree.SelectedNode = e.Node
        Dim idArr As Object = Nothing
        idArr = Split(Me.EvrakTree.SelectedNode.ToolTipText, Chr(13) & Chr(10))
        For Each Str As Object In idArr
            Application.DoEvents()
            If bCancel Then Exit Sub
            ' The document id comes from a tooltip line beginning "Evrak ID:", taking the part
            ' after the first colon.
            If Strings.Left(Str.Trim, Len("Evrak ID:")) = "Evrak ID:" Then nEid = Split(Str.Trim, ":")(1).Trim
        Next
        If nEid <> "" Then
            Dim takipComm As New SQLite.SQLiteCommand
            takipComm.Connection = Connection
            takipComm.CommandType = CommandType.Text
            takipComm.CommandText = "select takipno from ptt where eid=@eid limit 1"
            takipComm.Parameters.AddWithValue("@eid", nEid)
            ' If the query finds no row or fails, Resume Next leaves the tracking number empty.
            SorgulanacakTakipNo = takipComm.ExecuteScalar.ToString.Trim
        End If
        ' The PTT query controls appear for notification nodes (text containing "Tebli" plus
        ' "Kapalı" or "Açık"), for nodes containing "Ek ", or when a stored tracking number
        ' exists.
        If (InStr(1, EvrakTree.SelectedNode.Text, "Kapalı", vbTextCompare) > 0 And InStr(1, EvrakTree.SelectedNode.Text, "Tebli", vbTextCompare) > 0) Or (InStr(1, EvrakTree.SelectedNode.Text, "Açık", vbTextCompare) > 0 And InStr(1, EvrakTree.SelectedNode.Text, "Tebli", vbTextCompare) > 0) Or InStr(1, EvrakTree.SelectedNode.Text, "Ek ", vbTextCompare) > 0 Or SorgulanacakTakipNo.Trim <> "" Then
            Me.BtnPTTSorgula.Visible = True
            ' With a stored tracking number, only reachability of that host is needed; without
            ' one, isConnected must also be true.
            Me.BtnPTTSorgula.Enabled = IsInternet("uzlastirmaci.uyap.gov.tr") And (SorgulanacakTakipNo.Trim <> "" Or (SorgulanacakTakipNo.Trim = "" And isConnected))
            Me.Mn_PTTtakip.Visible = True
            Me.ToolStripMenuItem12.Visible = True
        Else
            Me.BtnPTTSorgula.Visible = False
            Me.Mn_PTTtakip.Visible = False
            Me.ToolStripMenuItem12.Visible = False
        End If
        ' Only a right click goes on to configure and show the context menu.
        If e.Button <> MouseButtons.Right Then Exit Sub
        Dim nPath As Object = MyDocumentsPath & "\" & FixPath(Split(Me.EvrakTree.AccessibleDescription, "|")(0))
        Me.EvrakMenu.Items("EvrakOpenFolder").Visible = My.Computer.FileSystem.DirectoryExists(nPath)
        Me.EvrakMenu.Items("EvrakSaveShow").Visible = InStr(1, Me.EvrakTree.SelectedNode.ToolTipText, "Evrak ID:", vbTextCompare) > 0
        ' Save items are hidden unless IsI, isConnected and the Chrome check all pass.
        If Not IsI Or Not isConnected Or Not CheckChrome(False, False) Then
            Me.EvrakMenu.Items("EvrakSave").Visible = False
            Me.EvrakMenu.Items("EvrakSaveAll").Visible = False
            Me.EvrakMenu.Items("EvrakSeperator1").Visible = False
            Me.EvrakMenu.Items("EvrakSeperator2").Visible = False
        Else
            Me.EvrakMenu.Items("EvrakSave").Visible = True
            Me.EvrakMenu.Items("EvrakSaveAll").Visible = (Me.EvrakTree.SelectedNode.Nodes.Count > 0)
            ' Each separator shows only when the items on both sides of it are visible.
            Me.EvrakMenu.Items("EvrakSeperator1").Visible = (Me.EvrakMenu.Items("EvrakSaveAll").Visible And Me.EvrakMenu.Items("EvrakSave").Visible)
            Me.EvrakMenu.Items("EvrakSeperator2").Visible = (Me.EvrakMenu.Items("EvrakSave").Visible And Me.EvrakMenu.Items("EvrakOpenFolder").Visible)
        End If
        Me.EvrakMenu.Show(MousePosition)
    End Sub
    Private Function StopTimers() As String
        On Error Resume Next
        ' Records the enabled state of all three timers as "main,process,counter", e.g. "1,0,1",
        ' but disables only the main and process timers.
        Dim nTimEnabled As Object = IIf(Me.TimerMain.Enabled, "1", "0") & "," & IIf(Me.TimerProcess.Enabled, "1", "0") & "," & IIf(Me.TimerCounter.Enabled, "1", "0")
        Me.TimerMain.Enabled = False
        Me.TimerProcess.Enabled = False
        StopTimers = nTimEnabled
    End Function
    Private Sub StartTimers(Optional ByVal oEnabled As String = "")
        On Error Resume Next
        ' With no saved state the default is the main timer on and the process timer off;
        ' otherwise the first two flags are restored, so "1,0,1" turns main on and process off,
        ' and the counter flag is ignored.
        If oEnabled = "" Then
            Me.TimerMain.Enabled = True
            Me.TimerProcess.Enabled = False
        Else
            Me.TimerMain.Enabled = IIf(Split(oEnabled, ",")(0) = "1", True, False)
            Me.TimerProcess.Enabled = IIf(Split(oEnabled, ",")(1) = "1", True, False)
        End If
    End Sub
    Private Sub EvrakSave_Click(sender As Object, e As EventArgs) Handles EvrakSave.Click
        On Error Resume Next
        If Not IsI Or Not isConnected Then Exit Sub
        If CheckChrome(False, False) = False Then Exit Sub
        ' Pausing the timers keeps them from firing while the save runs; their earlier state is
        ' restored at the end.
        Dim TimEnabled As Object = StopTimers()
        For n As Integer = Me.DownloadNodes.GetLowerBound(0) To Me.DownloadNodes.GetUpperBound(0)
            Me.DownloadNodes(n) = Nothing
        Next
        Me.DownloadNodes = Nothing
        ' The download node list is reset to a single empty slot and the counters are zeroed
        ' before counting the selected node's subtree.
        ReDim Me.DownloadNodes(0)
        Me.DownloadedCount = 0
        Me.DownloadWillCount = GetSubNodesCount(Me.EvrakTree.SelectedNode, False, 0, "")
        Me.Downloading = ""
        ' The False argument is passed on unchanged to EvrakSaveProcess.
        EvrakSaveProcess(False)
        Me.EvrakMenu.Tag = ""
        StartTimers(TimEnabled)
    End Sub

End Class
