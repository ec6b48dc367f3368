' The document tree's selection drives a details panel and the PTT tracking controls. The selected
' node's tooltip is read for a document ID and PTT tracking number, and a missing number is looked
' up in the SQLite ptt table. Keywords in the node text decide whether the PTT query button and
' menus appear. In details mode the tooltip is split into label/value rows laid out in two
' columns. The details button toggles that mode and replays the selection handler. The remaining
' handlers keep an embedded window sized to PanelChrome and keep the cancel-all button over the
' process list.
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "Fields"

#End Region

#Region "Methods"

    Private Sub EvrakTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles EvrakTree.AfterSelect
        ' With On Error Resume Next, a failing statement is skipped and the variable keeps its old
        ' value. For example, ExecuteScalar returns Nothing when no ptt row matches, so .ToString
        ' fails and PTTTakipNo stays "".
        On Error Resume Next

        Dim Nod As Object = e.Node
        Dim LL As Object
        Dim EvrakID As String = ""
        Dim PTTTakipNo As String = ""
        LL = Nothing
        ' Each tooltip line is checked for a known prefix. When a prefix repeats, the last
        ' matching line wins.
        LL = Split(Nod.ToolTipText, vbCrLf)
        For Each satirT As Object In LL
            Application.DoEvents()

            ' A cancel request set elsewhere leaves at once and hides the details panel, skipping
            ' the button updates.
            If MainModule.bCancel = True Then
                GoTo enddetay
            End If
            If Strings.Left(satirT.Trim, Len("Evrak ID:")) = "Evrak ID:" Then
                ' Only the text between the first and second colon is kept, so " Evrak ID: 123 "
                ' yields "123".
                EvrakID = Split(satirT.Trim, ":")(1).Trim
            End If
            If Strings.Left(satirT.Trim, Len("PTT Gönderi No:")) = "PTT Gönderi No:" Then
                PTTTakipNo = Split(satirT.Trim, ":")(1).Trim
            End If

        Next
        ' The database is queried only when an ID was found and the tooltip carried no tracking
        ' number. The ID is passed as a parameter.
        If EvrakID <> "" And PTTTakipNo.Trim = "" Then
            Dim ComA As New SQLiteCommand
            With ComA
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = "select takipno from ptt where eid=@eid limit 1"
                .Parameters.AddWithValue("@eid", EvrakID)
            End With
            PTTTakipNo = ComA.ExecuteScalar.ToString.Trim
        End If

        ' The number is prepended to the tooltip once; the InStr guard prevents duplicates. Later
        ' selections of the node then find it without a query.
        If PTTTakipNo.Trim <> "" Then
            If InStr(1, Nod.ToolTipText, "PTT Gönderi No:" & PTTTakipNo, vbTextCompare) <= 0 Then
                Nod.ToolTipText = "PTT Gönderi No:" & PTTTakipNo & vbCrLf & Nod.ToolTipText
            End If
        End If
        ' Since And binds tighter than Or, the button shows for Kapalı+Tebli, for Açık+Tebli, for
        ' any text containing "Ek ", or when a tracking number is known. All matches ignore case.
        If (InStr(1, EvrakTree.SelectedNode.Text, "Kapalı", vbTextCompare) > 0 _
            And InStr(1, EvrakTree.SelectedNode.Text, "Tebli", vbTextCompare) > 0) _
            Or (InStr(1, EvrakTree.SelectedNode.Text, "Açık", vbTextCompare) > 0 _
            And InStr(1, EvrakTree.SelectedNode.Text, "Tebli", vbTextCompare) > 0 _
            Or InStr(1, EvrakTree.SelectedNode.Text, "Ek ", vbTextCompare) > 0) _
            Or PTTTakipNo.Trim <> "" Then
            BtnPTTSorgula.Visible = True
            ' The button can be clicked only if the host is reachable and either a number is known
            ' or isConnected is set.
            BtnPTTSorgula.Enabled = IsInternet("uzlastirmaci.uyap.gov.tr") And (PTTTakipNo.Trim <> "" _
            Or (PTTTakipNo.Trim = "" And isConnected))
            Mn_PTTtakip.Visible = True
            ToolStripMenuItem12.Visible = True
        Else
            BtnPTTSorgula.Visible = False
            Mn_PTTtakip.Visible = False
            ToolStripMenuItem12.Visible = False
        End If
        ' "Detay Göster" on the button means details mode is off, so the panel stays hidden. An
        ' empty tooltip also hides it.
        If Nod.ToolTipText.Trim = "" Or btnDetay.Text = "Detay Göster" Then GoTo enddetay

        btnDetay.Enabled = True
        ' Fifteen label/box slots are cleared and hidden. Each box's TabIndex is chained one past
        ' the previous box, so tabbing follows row order.
        For i As Integer = 0 To 14
            lblDetay(i).Text = ""
            txtDetay(i).Text = ""
            lblDetay(i).Visible = False
            txtDetay(i).Visible = False
            txtDetay(i).TabIndex = txtDetay(IIf(i - 1 < 0, 0, i - 1)).TabIndex + 1
        Next
        ' maxLen tracks the widest label and maxLen2 the widest value text, both in pixels. bb
        ' marks where the next label starts, and Gsay is the index of the last filled row.
        Dim LastNot As Object = ""
        Dim Not01 As Object = ""
        Dim hasRows As Object = False
        Dim Gsay As Object = -1
        Dim maxLen As Object = 0
        Dim maxLen2 As Object = 0
        Dim bb As Object = 1
        Dim LLL As Object = ""
        ' For each colon, the text since bb is the label. The value runs to the last line feed
        ' before the next colon on a later line, or to the end of the text, so a colon inside a
        ' value (a time) is part of it. Example: "Evrak ID:123" CRLF "Konu:Ödeme" gives "Evrak ID"
        ' = "123" and "Konu" = "Ödeme".
        For lint As Integer = 1 To Len(Nod.ToolTipText)
            If Mid(Nod.ToolTipText, lint, 1) = ":" And lint >= bb Then
                ' Labels are shortened before display: some words are dropped and others
                ' abbreviated, case-insensitively. Repeated spaces are then collapsed.
                LastNot = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(Nod.ToolTipText, bb, lint - bb), "sisteme", "", 1, -1, CompareMethod.Text), "evrakın", "", 1, -1, CompareMethod.Text), "gönderen", "Gön.", 1, -1, CompareMethod.Text), "gönderildiği", "Gön.", 1, -1, CompareMethod.Text), "onaylandığı", "Onay", 1, -1, CompareMethod.Text).Trim
                Do While InStr(1, LastNot, "  ") > 0
                    LastNot = ReplaceStr(LastNot, "  ", " ", 1, -1, CompareMethod.Text)
                Loop
                bb = lint + 1
                For lint2 As Object = bb To Len(Nod.ToolTipText)
                    ' A value ends either at the next colon whose preceding span contains a line
                    ' feed, or at the end of the text.
                    If (Mid(Nod.ToolTipText, lint2, 1) = ":" And InStr(Mid(Nod.ToolTipText, bb, lint2 - bb), vbLf) > 0) Or lint2 = Len(Nod.ToolTipText) Then
                        If lint2 = Len(Nod.ToolTipText) Then
                            ' The last value takes all remaining text. Line breaks and tabs become
                            ' spaces and bare CR/LF are removed.
                            Not01 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(Nod.ToolTipText, bb).Trim, vbCrLf & vbTab, " ", 1, -1, CompareMethod.Text), vbCrLf, " ", 1, -1, CompareMethod.Text), vbCrLf, " ", 1, -1, CompareMethod.Text), vbTab, " ", 1, -1, CompareMethod.Text), vbCr, "", 1, -1, CompareMethod.Text), vbLf, "", 1, -1, CompareMethod.Text)
                            Do While InStr(1, Not01, "  ") > 0
                                Not01 = ReplaceStr(Not01, "  ", " ", 1, -1, CompareMethod.Text)
                            Loop
                            bb = lint2 + 1
                        Else
                            ' The scan steps back from the next label's colon to the last line
                            ' feed, so the value stops there. bb then moves past it, so the next
                            ' label starts on its own line. "--" is also removed.
                            For lint3 As Object = lint2 To bb Step -1
                                If Mid(Nod.ToolTipText, lint3, 1) = vbLf Then
                                    Not01 = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(Mid(Nod.ToolTipText, bb, lint3 - bb).Trim, vbCrLf & vbTab, " ", 1, -1, CompareMethod.Text), vbCrLf, " ", 1, -1, CompareMethod.Text), vbCrLf, " ", 1, -1, CompareMethod.Text), vbTab, " ", 1, -1, CompareMethod.Text), vbCr, "", 1, -1, CompareMethod.Text), vbLf, "", 1, -1, CompareMethod.Text), "--", "", 1, -1, CompareMethod.Text)
                                    Do While InStr(1, Not01, "  ") > 0
                                        Not01 = ReplaceStr(Not01, "  ", " ", 1, -1, CompareMethod.Text)
                                    Loop
                                    bb = lint3 + 1
                                    Exit For
                                End If
                            Next
                        End If
                        Exit For
                    End If
                Next
                ' A row is added only for a non-empty value. Its label and text box take the next
                ' slot.
                If Not01 <> "" Then
                    Gsay += 1
                    hasRows = True

                    With lblDetay(Gsay)
                        .TextAlign = ContentAlignment.MiddleRight
                        .AutoSize = True
                        .Font = lblBold.Font
                        .Text = LastNot & ":"
                        If .Width > maxLen Then
                            maxLen = .Width
                        End If
                    End With
                    With txtDetay(Gsay)
                        .ReadOnly = True
                        .TextAlign = HorizontalAlignment.Left
                        .BackColor = PanelEvrakDetay.BackColor
                        .BorderStyle = BorderStyle.FixedSingle
                        .ForeColor = Color.DarkBlue
                        .Font = lblNormal.Font
                        .Text = Not01
                        ' The box height is one line of the font plus 4 px, so each box starts as
                        ' a single row.
                        .Height = TextRenderer.MeasureText("A", .Font).Height + 4
                        If TextRenderer.MeasureText(.Text, .Font).Width > maxLen2 Then
                            maxLen2 = TextRenderer.MeasureText(.Text, .Font).Width
                        End If
                    End With
                    LLL = LLL & IIf(LLL <> "", vbCrLf, "") & LastNot & ":" & Not01
                End If
            End If

        Next
        PanelEvrakDetay.BorderStyle = BorderStyle.FixedSingle

        ' Panel width is the label column plus the value column, capped at 150. For example,
        ' maxLen 80 and maxLen2 200 give 80 + 150 = 230.
        PanelEvrakDetay.Width = CInt(maxLen + IIf(maxLen2 + 9 > 150, 150, maxLen2 + 9))
        Dim rowTop As Object = PanelEvrakDetay.Margin.Top
        ' Boxes start just right of the label column. Labels are right-aligned against it and
        ' vertically centred on their box. Rows stack with a 1 px gap.
        For i As Object = 0 To Gsay
            With txtDetay(i)
                .Left = CInt(maxLen + PanelEvrakDetay.Margin.Left + 1)
                .Top = rowTop
                .Width = PanelEvrakDetay.Width - PanelEvrakDetay.Margin.Right - .Left - 2
                ' Text wider than the box makes it multiline with a vertical scroll bar. Text near
                ' the box width gets the full text as a tooltip.
                If TextRenderer.MeasureText(.Text, .Font).Width > .Width + .Margin.Left + .Margin.Right + 9 Then
                    .Multiline = True
                    .ScrollBars = ScrollBars.Vertical
                Else
                    .Multiline = False
                    .ScrollBars = ScrollBars.None
                End If
                If TextRenderer.MeasureText(.Text, .Font).Width > .Width - 20 Then
                    MyToolTip.SetToolTip(txtDetay(i), .Text)
                Else
                    MyToolTip.SetToolTip(txtDetay(i), "")
                End If

                .Visible = True
            End With
            With lblDetay(i)
                .Left = maxLen + PanelEvrakDetay.Margin.Left - .Width - 1
                .Top = rowTop + txtDetay(i).Height / 2 - (.Height / 2)
                .Visible = True
            End With
            rowTop = rowTop + txtDetay(i).Height + 1
        Next
        ' Without any row the panel is hidden instead of shown empty.
        If hasRows = False Then GoTo enddetay
        PanelEvrakDetay.Visible = True
        Exit Sub
enddetay:
        PanelEvrakDetay.Visible = False
    End Sub

    Private Sub BtnDetay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDetay.Click
        On Error Resume Next
        ' Turning details on re-runs the selection handler for the current node, so the panel
        ' fills at once.
        If btnDetay.Text = "Detay Göster" Then
            btnDetay.Text = "Detay Gizle"
            EvrakTree_AfterSelect(EvrakTree, New TreeViewEventArgs(EvrakTree.SelectedNode))
        Else
            btnDetay.Text = "Detay Göster"
            PanelEvrakDetay.Visible = False
        End If

    End Sub

    Private Sub PanelChrome_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PanelChrome.ClientSizeChanged
        On Error Resume Next
        ' The work runs only while MeHWND(0) holds a window. If the window returned by GetWindow
        ' has a parent, the handler exits before the backup panel resize too.
        If MeHWND(0) <> 0 Then
            Dim parH As Object = 0
            parH = GetParent(GetWindow(MeHWND(0), 0))
            If parH <> 0 Then Exit Sub
            Dim tbHeight As Object = apiGetSystemMetrics(SM_CYSMCAPTION)
            Dim FrBorderW As Object = apiGetSystemMetrics(SM_CXBORDER)
            Dim FrBorderH As Object = apiGetSystemMetrics(SM_CYBORDER)
            If ChromeIsApp = True Then
                ' The window is moved to negative offsets and enlarged so its borders, and caption
                ' when ChromeIsApp, fall outside the panel. For example, border 1 and caption 17
                ' give x = -9, y = -26 and width = panel + 18.
                MoveWindow(MeHWND(0), (0 - (FrBorderW + 8)), (0 - (FrBorderH + 8 + tbHeight + 0)), PanelChrome.Width + ((FrBorderW + 8) * 2), PanelChrome.Height + (((FrBorderH + 8) * 2) + tbHeight + 0), 1)
            Else
                MoveWindow(MeHWND(0), (0 - (FrBorderW + 8)), (0 - (FrBorderH + 3)), PanelChrome.Width + ((FrBorderW + 8) * 2), PanelChrome.Height + (FrBorderH + 6) * 2, 1)
            End If
        End If
        ' PanelChromeYedek mirrors PanelChrome's size, including when no window handle is held.
        PanelChromeYedek.Width = PanelChrome.Width
        PanelChromeYedek.Height = PanelChrome.Height

    End Sub

    Private Sub ProcessList_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProcessList.LocationChanged
        On Error Resume Next
        ' The button is moved into the list's container at its top-right corner and brought to
        ' front, so it overlays the list wherever the list moves.
        btnTümİptal.Parent = ProcessList.Parent
        btnTümİptal.Left = ProcessList.Right - btnTümİptal.Width
        btnTümİptal.Top = ProcessList.Top
        btnTümİptal.Visible = True
        btnTümİptal.BringToFront()
    End Sub

    Private Sub BtnTümİptal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTümİptal.Click
        On Error Resume Next
        ' The timer stops first so it takes no new work. A running update, shown by the "İptal"
        ' caption, is cancelled through its own handler before both lists are emptied.
        TimerProcess.Enabled = False
        If btnGüncelle.Text = "İptal" Then
            BtnGüncelle_Click(Nothing, Nothing)
        End If
        ProcessList.Items.Clear()
        DList.Items.Clear()

    End Sub
#End Region


End Class
