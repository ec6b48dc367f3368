' Loads one row of the DosyaList grid into the detail controls, finds that row's newest report
' file, and decides whether the fields can be edited. It also adds unique entries to ProcessList,
' parses nested <li> markup into the shared LiARR array, and builds backslash paths and tree
' lookups from it. SplitLi must run before FindTops, because it fills LiARR and FirstNode. The
' parsing and search loops call Application.DoEvents and stop early when bCancel or
' CancelSelectedIndex is set. Every procedure uses On Error Resume Next, so a failing statement is
' skipped rather than raised.
Imports System.IO

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRow is 1-based and reads DosyaList.ListObject.Rows(lRow - 1). With On Error Resume Next, a
    ''' bad index makes each row read fail silently, so the controls keep the blank values set just
    ''' below.
    ''' </summary>
    Private Sub FillText(lRow As Integer)
        On Error Resume Next

        ' Clearing first means a cell that fails to load shows blank instead of the previous row's
        ' value.
        txtSoruşturmaNo.Text = ""
        txtSoruşturmaBirim.Text = ""
        txtMahkeme.Text = ""
        txtMahkemeNo.Text = ""
        txtSuç.Text = ""
        txtSuçTarihi.Text = ""
        txtSavcı.Text = ""
        txtGönderenSavcı.Text = ""
        txtGörevTarihi.Text = ""
        txtEkSüreTarihi.Text = ""
        txtRaporTarihi.Text = ""
        ' Index 0 is also the value the editability test further down treats as "no result".
        txtSonuç.SelectedIndex = 0
        txtNotlar.Text = ""

        ' Redraw is frozen only while the Genel tab is showing, and it is released at the end of
        ' the row load.
        If TabDetay.SelectedTab.Name = "Genel" Then FreezeWindow(Genel.Handle, True)
        txtSoruşturmaNo.Text = DosyaList.ListObject.Rows(lRow - 1).Cells("sorusturmaNo").Value.ToString
        txtSoruşturmaBirim.Text = DosyaList.ListObject.Rows(lRow - 1).Cells("sorusturmaBirim").Value.ToString
        txtMahkeme.Text = DosyaList.ListObject.Rows(lRow - 1).Cells("mahkeme").Value.ToString
        txtMahkemeNo.Text = DosyaList.ListObject.Rows(lRow - 1).Cells("mahkemeNo").Value.ToString
        txtSuç.Text = DosyaList.ListObject.Rows(lRow - 1).Cells("suç").Value.ToString
        txtSavcı.Text = DosyaList.ListObject.Rows(lRow - 1).Cells("savcı").Value.ToString
        txtGönderenSavcı.Text = DosyaList.ListObject.Rows(lRow - 1).Cells("gönderensavcı").Value.ToString

        ' Removes slashes, dots, colons and spaces so only the digits are compared, whatever
        ' separators the stored text uses.
        Dim mTrh = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("suçtarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim
        ' IIf evaluates both branches. The field is blanked when the digits are empty or equal one
        ' of the two fixed strings; otherwise the original text is shown with "/" turned into ".".
        mTrh = IIf(mTrh = "" Or mTrh = "31123000" Or mTrh = "31123000235959", "", ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("suçtarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text))
        txtSuçTarihi.Text = mTrh

        ' The crime-place value is shown only as a tooltip on the crime and crime-date boxes, and
        ' an empty value clears both tooltips.
        If DosyaList.ListObject.Rows(lRow - 1).Cells("suçyeri").Value.ToString.Trim <> "" Then
            MyToolTip.SetToolTip(txtSuç, "Suç Yeri : " & DosyaList.ListObject.Rows(lRow - 1).Cells("suçyeri").Value.ToString.Trim)
            MyToolTip.SetToolTip(txtSuçTarihi, "Suç Yeri : " & DosyaList.ListObject.Rows(lRow - 1).Cells("suçyeri").Value.ToString.Trim)
        Else
            MyToolTip.SetToolTip(txtSuç, "")
            MyToolTip.SetToolTip(txtSuçTarihi, "")
        End If

        mTrh = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("gorevlendirmeTarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim
        mTrh = IIf(mTrh = "" Or mTrh = "31123000" Or mTrh = "31123000235959", "", ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("gorevlendirmeTarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text))
        txtGörevTarihi.Text = mTrh

        mTrh = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("ekSureTarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim
        mTrh = IIf(mTrh = "" Or mTrh = "31123000" Or mTrh = "31123000235959", "", ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("ekSureTarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text))
        txtEkSüreTarihi.Text = mTrh

        mTrh = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("raporTarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim
        mTrh = IIf(mTrh = "" Or mTrh = "31123000" Or mTrh = "31123000235959", "", ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("raporTarihi").Value.ToString, "/", ".", 1, -1, CompareMethod.Text))
        txtRaporTarihi.Text = mTrh

        ' raporSonuc is used directly as an index. If the assignment fails, for example on an
        ' empty cell, the result stays at index 0 from the reset.
        txtSonuç.SelectedIndex = DosyaList.ListObject.Rows(lRow - 1).Cells("raporSonuc").Value
        txtNotlar.Text = DosyaList.ListObject.Rows(lRow - 1).Cells("notlar").Value.ToString

        'checking whether related report files exist
        Dim raporPath As String = Me.MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("esasNo").Value.ToString, "/", "-", 1, -1, CompareMethod.Text) & "\rapor_*.*"
        ' Acts as the starting "newest" time, so only files written after it can be chosen.
        Dim MyDate As Date = New Date(1900, 1, 1, 0, 0, 0)
        Dim MyFile As String = ""

        ' Dir keeps its own search state: each Dir() call inside the loop returns the next match,
        ' until it returns an empty string.
        Dim LastFile = Dir(raporPath, FileAttribute.Normal)
        Do While LastFile <> ""
            Dim lPath As String = Me.MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("esasNo").Value.ToString, "/", "-", 1, -1, CompareMethod.Text) & "\" & LastFile
            Dim fDate As Date = File.GetLastWriteTime(lPath)
            ' Drops the sub-second part; for example, 10:15:30.7 becomes 10:15:30.
            fDate = fDate.AddTicks(-(fDate.Ticks Mod TimeSpan.TicksPerSecond))
            ' The comparison is strict, so when two files share the same second, the one Dir
            ' returned first is kept.
            If fDate > MyDate Then
                ' fDate is already cut to whole seconds, so files are compared at whole-second
                ' precision.
                MyDate = fDate
                MyFile = Me.MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("esasNo").Value.ToString, "/", "-", 1, -1, CompareMethod.Text) & "\" & LastFile
            End If
            LastFile = Dir()
        Loop

        MyFile = MyFile.Trim
        ' Only the menu item's Enabled state is switched. The button just gets its Tag and its
        ' styling, with the newest report's path stored in both Tags.
        If MyFile <> "" And File.Exists(MyFile.Trim) Then
            Mn_Rapor.Tag = MyFile
            Mn_Rapor.Font = lblBold.Font
            Mn_Rapor.ForeColor = Drawing.Color.DarkRed
            Mn_Rapor.Enabled = True

            BtnRaporMetni.Tag = MyFile
            BtnRaporMetni.Font = lblBold.Font
            BtnRaporMetni.ForeColor = Drawing.Color.DarkRed
        Else
            Mn_Rapor.Tag = ""
            Mn_Rapor.Font = lblNormal.Font
            Mn_Rapor.ForeColor = Drawing.SystemColors.ControlText
            Mn_Rapor.Enabled = False

            BtnRaporMetni.Tag = ""
            BtnRaporMetni.Font = lblNormal.Font
            BtnRaporMetni.ForeColor = Drawing.SystemColors.ControlText
        End If
        If TabDetay.SelectedTab.Name = "Genel" Then FreezeWindow(Genel.Handle, False) : Genel.Refresh()

        ' Runs after every field is filled, so each description holds the value as displayed,
        ' including blanked dates.
        txtSoruşturmaNo.AccessibleDescription = txtSoruşturmaNo.Text
        txtSoruşturmaBirim.AccessibleDescription = txtSoruşturmaBirim.Text
        txtMahkeme.AccessibleDescription = txtMahkeme.Text
        txtMahkemeNo.AccessibleDescription = txtMahkemeNo.Text
        txtSuç.AccessibleDescription = txtSuç.Text
        txtSuçTarihi.AccessibleDescription = txtSuçTarihi.Text
        txtSavcı.AccessibleDescription = txtSavcı.Text
        txtGönderenSavcı.AccessibleDescription = txtGönderenSavcı.Text
        txtGörevTarihi.AccessibleDescription = txtGörevTarihi.Text
        txtEkSüreTarihi.AccessibleDescription = txtEkSüreTarihi.Text
        txtRaporTarihi.AccessibleDescription = txtRaporTarihi.Text
        txtSonuç.AccessibleDescription = txtSonuç.Text
        txtNotlar.AccessibleDescription = txtNotlar.Text

        Dim ReadOnlyMode = True
        ' A file counts as open when dosyaDurumu, trimmed and upper-cased, equals "AÇIK".
        Dim IsOpen = UCase(DosyaList.ListObject.Rows(lRow - 1).Cells("dosyaDurumu").Value.ToString).Trim = "AÇIK"
        ' Fields are editable when the file is open, or when it is closed but still empty. The
        ' crime date and assignment date are not part of the emptiness check, and the extension
        ' and report dates are compared with dots removed.
        If IsOpen = True Or (IsOpen = False And (txtSoruşturmaNo.Text = "" And txtSoruşturmaBirim.Text = "" And txtMahkeme.Text = "" And txtMahkemeNo.Text = "" And txtSuç.Text = "" And txtSavcı.Text = "" And txtGönderenSavcı.Text = "" And ReplaceStr(txtEkSüreTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim = "" And ReplaceStr(txtRaporTarihi.Text, ".", "", 1, -1, CompareMethod.Text).Trim = "" And txtSonuç.SelectedIndex = 0 And txtNotlar.Text = "")) Then
            ReadOnlyMode = False
        End If

        txtSoruşturmaNo.ReadOnly = ReadOnlyMode
        txtSoruşturmaBirim.ReadOnly = ReadOnlyMode
        txtMahkeme.ReadOnly = ReadOnlyMode
        txtMahkemeNo.ReadOnly = ReadOnlyMode
        txtSuç.ReadOnly = ReadOnlyMode
        txtSuçTarihi.ReadOnly = ReadOnlyMode
        ' The prosecutor and result controls are switched through Enabled, while the others use
        ' ReadOnly.
        txtSavcı.Enabled = Not ReadOnlyMode
        txtGönderenSavcı.ReadOnly = ReadOnlyMode
        txtGörevTarihi.ReadOnly = ReadOnlyMode
        txtEkSüreTarihi.ReadOnly = ReadOnlyMode
        txtRaporTarihi.ReadOnly = ReadOnlyMode
        txtSonuç.Enabled = Not ReadOnlyMode
        txtNotlar.ReadOnly = ReadOnlyMode
    End Sub
    ''' <summary>
    ''' Queues lItemStr only if no existing item has the same text ignoring case; for example, "abc"
    ''' is not added when "ABC" is present.
    ''' </summary>
    Private Sub ProcessAdd(lItemStr As String)
        On Error Resume Next
        Dim ItemExists = False
        For Each lItmBut As Object In ProcessList.Items
            ' The loop does not stop at the first match; it only sets the flag.
            If StrComp(lItmBut.text, lItemStr, vbTextCompare) = 0 Then ItemExists = True
        Next
        If ItemExists = False Then
            ProcessList.Items.Add(lItemStr)
            ' The timer is not started while OnConnect is True.
            If OnConnect = False Then TimerProcess.Enabled = ProcessList.Items.Count > 0
        End If
        ' Recomputed even when nothing was added, so the cancel-all button reflects both
        ' ProcessList and DList.
        btnTümİptal.Enabled = ProcessList.Items.Count > 0 Or DList.Items.Count > 0
    End Sub
    ''' <summary>
    ''' Records every &lt;li&gt; element in LiStr, nested ones included, as start, end and text, in
    ''' order of start position.
    ''' </summary>
    Private Sub SplitLi(LiStr As String)
        On Error Resume Next

        ' After this reset, index 0 stays unused and entries begin at 1.
        Erase LiARR
        ReDim LiARR(0)
        FirstNode = ""
        Dim LiCount = 0
        Dim LiStart = 0
        Dim LiEnd = 0
        For i As Integer = 1 To Len(LiStr)
            ' Messages are pumped for each character. A cancel exits with LiARR only partly
            ' filled.
            Application.DoEvents() : If bCancel Or CancelSelectedIndex Then Exit Sub
            If Mid(LiStr, i, 3) = "<li" Then
                LiStart = i
                LiCount = LiCount + 1
                ' Tracks nesting depth to find the matching close. In "<li>a<li>b</li></li>", the
                ' outer entry spans characters 1–20 and the inner one 6–15.
                For j As Integer = i + 3 To Len(LiStr)
                    Application.DoEvents() : If bCancel Or CancelSelectedIndex Then Exit Sub
                    If Mid(LiStr, j, 3) = "<li" Then
                        LiCount = LiCount + 1
                    ElseIf Mid(LiStr, j, 5) = "</li>" Then
                        LiCount = LiCount - 1
                    End If
                    If LiCount = 0 Then
                        ' LiEnd is one past the closing tag, so Mid with LiEnd - LiStart covers
                        ' "<li" through "</li>".
                        LiEnd = j + 5
                        Exit For
                    End If
                Next j
                Dim ArNo = -1
                ArNo = LiARR.GetUpperBound(0) + 1
                If ArNo < 0 Then ArNo = 1
                ReDim Preserve LiARR(ArNo)

                LiARR(ArNo).LiStart = LiStart
                LiARR(ArNo).LiEnd = LiEnd
                LiARR(ArNo).LiText = Mid(LiStr, LiStart, LiEnd - LiStart)
                ' FirstNode takes its value from the first entry that contains a "</span>";
                ' entries without one leave it empty for the next entry to try.
                If FirstNode = "" Then
                    Dim imCount = 1
                    Do While imCount < Len(LiARR(ArNo).LiText)
                        Application.DoEvents() : If bCancel Or CancelSelectedIndex Then Exit Do
                        If Mid(LiARR(ArNo).LiText, imCount, 7) = "</span>" Then
                            Dim imCount2 = imCount - 1
                            Do While imCount2 > 1
                                Application.DoEvents() : If bCancel Or CancelSelectedIndex Then Exit Do
                                ' Scans backward from "</span>" to the nearest ">", so "<span
                                ' x>Docs</span>" yields "Docs".
                                If Mid(LiARR(ArNo).LiText, imCount2, 1) = ">" Then
                                    FirstNode = Mid(LiARR(ArNo).LiText, imCount2 + 1, imCount - imCount2 - 1)
                                    Exit Do
                                End If
                                imCount2 = imCount2 - 1
                            Loop
                            Exit Do
                        End If
                        imCount = imCount + 1
                    Loop
                    If bCancel Then Exit For
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Returns a backslash-joined list of the span names of entry lArr's enclosing entries,
    ''' followed by its own name. SplitLi must have filled LiARR first.
    ''' </summary>
    Private Function FindTops(lArr As Long) As String
        On Error Resume Next

        FindTops = ""
        Dim TopItmStart = LiARR(lArr).LiStart
        Dim TopItmEnd = LiARR(lArr).LiEnd
        ' Starting at 2 means entry 1 never contributes a name.
        For i As Long = 2 To lArr
            Application.DoEvents() : If bCancel Or CancelSelectedIndex Then Exit Function
            ' Ancestors strictly enclose the target's span. Since entries are stored by start
            ' position, ancestors have lower indices and are added outer to inner.
            If (LiARR(i).LiStart < LiARR(lArr).LiStart And LiARR(i).LiEnd > LiARR(lArr).LiEnd) Or i = lArr Then
                Dim lName = ""
                Dim j = 1
                Do While j < Len(LiARR(i).LiText)
                    Application.DoEvents() : If bCancel Or CancelSelectedIndex Then Exit Do
                    If Mid(LiARR(i).LiText, j, 7) = "</span>" Then
                        Dim imCount2 = j - 1
                        Do While imCount2 > 1
                            Application.DoEvents() : If bCancel Or CancelSelectedIndex Then Exit Do
                            If Mid(LiARR(i).LiText, imCount2, 1) = ">" Then
                                lName = Mid(LiARR(i).LiText, imCount2 + 1, j - imCount2 - 1)
                                Exit Do
                            End If
                            imCount2 = imCount2 - 1
                        Loop
                        Exit Do
                    End If
                    j = j + 1
                Loop
                If bCancel Then Exit Function

                ' Entries without a span name are left out of the path.
                If lName <> "" Then
                    If i = 1 Then
                        FindTops = FindTops + IIf(FindTops <> "", "\", "") + "root"
                    Else
                        FindTops = FindTops + IIf(FindTops <> "", "\", "") + lName
                    End If
                End If
            End If
        Next i
    End Function
    ''' <summary>
    ''' Depth-first search below tN, returning Nothing when no node matches or when a cancel occurs.
    ''' </summary>
    Private Function FindNode(tN As TreeNode, nKey As String) As TreeNode
        On Error Resume Next

        For Each Node As TreeNode In tN.Nodes
            Application.DoEvents() : If bCancel Or CancelSelectedIndex Then Exit Function
            ' Node is a child of tN, so with the default "\" path separator this holds when
            ' Node.Text equals nKey.
            If Node.FullPath = tN.FullPath & "\" & nKey Then FindNode = Node : Exit Function
            ' Searches a child's whole subtree before moving on to the next sibling, so the first
            ' match in that order wins.
            FindNode = FindNode(Node, nKey)
            If FindNode IsNot Nothing Then Exit Function
        Next
    End Function
End Class
