' Drives the main form's tip panels, its periodic housekeeping timer and the case-list context
' menu. Tip panels are found by their index in the TipPanel array and use the matching TipPath
' entry as their outline. Click marks a panel by setting AccessibleDescription to "1" or "0", and
' mouse enter and leave draw the outline in red or blue straight onto the panel. TimerMain_Tick
' turns itself off while it runs, refreshes button and status colours, and keeps a tick counter in
' TimerMain.Tag to run heavier checks on multiples of 30, 60, 600 and 1200 ticks. Right-clicking a
' case row rebuilds the party submenus from TarafList, and the Mn_Taraf_* handlers read the chosen
' party number back to start a document flow.
Imports System.Drawing.Drawing2D
Imports System.Net
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Windows.Forms

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Toggles the mark. Clicking an unmarked panel clears the mark on every non-null panel, so at
    ''' most one stays "1", then raises and marks this one and paints the red highlight through
    ''' TipPanel_MouseEnter. Clicking the marked panel unmarks and hides it.
    ''' </summary>
    Private Sub TipPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim mPanel As Panel = sender
        ' IndexOf returns -1 when the sender is not in the array, and the guard below then does
        ' nothing.
        Dim iIndex = Array.IndexOf(TipPanel, mPanel)

        If iIndex >= 0 Then
            If TipPanel(iIndex).AccessibleDescription <> "1" Then
                For Each pnl In TipPanel
                    If pnl IsNot Nothing Then pnl.AccessibleDescription = "0"
                Next

                TipPanel(iIndex).BringToFront()
                TipPanel(iIndex).AccessibleDescription = "1"
                ' Refresh repaints the panel at once, so the highlight drawn next lands on a fresh
                ' surface.
                TipPanel(iIndex).Refresh()

                TipPanel_MouseEnter(sender, e)
            Else
                TipPanel(iIndex).AccessibleDescription = "0"
                TipPanel(iIndex).Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click hides and unmarks the panel whatever its mark was.
    ''' </summary>
    Private Sub TipPanel_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim mPanel As Panel = sender
        Dim iIndex = Array.IndexOf(TipPanel, mPanel)

        If iIndex >= 0 Then
            TipPanel(iIndex).AccessibleDescription = "0"
            TipPanel(iIndex).Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Draws an 8-pixel red stroke along the panel's path through CreateGraphics. The drawing is
    ''' not kept, so the next repaint of the panel wipes it.
    ''' </summary>
    Private Sub TipPanel_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim mPanel As Panel = sender
        Dim iIndex = Array.IndexOf(TipPanel, mPanel)

        If iIndex >= 0 Then

            Dim graphic = TipPanel(iIndex).CreateGraphics()
            Dim thePath As GraphicsPath = TipPath(iIndex)

            ' Passes the native handle of the GraphicsPath, read by reflection from its private
            ' nativePath field, to the GDI+ winding-outline call with no matrix and a flatness of
            ' 0.25. This changes TipPath(iIndex) in place, so every later enter or leave works on
            ' the already outlined path. If the field lookup fails, On Error Resume Next skips the
            ' whole statement and drawing goes on.
            GdipWindingModeOutline(New HandleRef(thePath, CType(thePath.GetType().GetField("nativePath", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(thePath), IntPtr)), IntPtr.Zero, 0.25F)

            ' A centred 8-pixel pen reaches 4 pixels on each side of the path.
            Using pen As New Pen(Color.Red, 8) With {.EndCap = LineCap.Round, .Alignment = PenAlignment.Center, .DashStyle = DashStyle.Solid}
                pen.DashStyle = DashStyle.Solid
                graphic.DrawPath(pen, thePath)
            End Using
            ' The Graphics object is disposed by hand. Under On Error Resume Next this line still
            ' runs if DrawPath fails.
            graphic.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' First paints over the 8-pixel red stroke with an 8-pixel stroke in the panel's BackColor,
    ''' then draws a 4-pixel blue stroke. In the other order the wide erase stroke would hide the
    ''' blue one.
    ''' </summary>
    Private Sub TipPanel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Dim mPanel As Panel = sender
        Dim iIndex = Array.IndexOf(TipPanel, mPanel)

        If iIndex >= 0 Then

            Dim graphic = TipPanel(iIndex).CreateGraphics()
            Dim thePath As GraphicsPath = TipPath(iIndex)

            GdipWindingModeOutline(New HandleRef(thePath, CType(thePath.GetType().GetField("nativePath", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(thePath), IntPtr)), IntPtr.Zero, 0.25F)
            Using pen As New Pen(TipPanel(iIndex).BackColor, 8) With {.EndCap = LineCap.Round, .Alignment = PenAlignment.Center, .DashStyle = DashStyle.Solid}
                pen.DashStyle = DashStyle.Solid
                graphic.DrawPath(pen, thePath)
            End Using

            Using pen As New Pen(Color.Blue, 4) With {.EndCap = LineCap.Round, .Alignment = PenAlignment.Center, .DashStyle = DashStyle.Solid}
                pen.DashStyle = DashStyle.Solid
                graphic.DrawPath(pen, thePath)
            End Using
            graphic.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' The timer is turned off at the start so that a slow tick, which also calls DoEvents, cannot
    ''' run again before it ends. It is turned back on at the end. When bCancel is set, the method
    ''' returns with both timers off, and nothing here turns them back on.
    ''' </summary>
    Private Sub TimerMain_Tick(sender As Object, e As EventArgs)
        On Error Resume Next
        TimerMain.Enabled = False
        If bCancel Then
            TimerProcess.Enabled = False
            TimerMain.Enabled = False
            Exit Sub
        End If
        ' ShowLesson works once: it is cleared after the lesson views are shown.
        If ShowLesson Then
            ShowLessonViews()
            ShowLesson = False
        End If
        ' While the label text contains "satın al" (compared as text, so case does not matter),
        ' its colour swaps each tick, which makes it blink. The link colour follows it.
        If InStr(1, LblLisans.Text, "satın al", vbTextCompare) > 0 Then
            If LblLisans.ForeColor = Color.Red Then LblLisans.ForeColor = Color.CornflowerBlue Else LblLisans.ForeColor = Color.Red
            LblLisans.LinkColor = LblLisans.ForeColor
        End If
        ' ConnectPortal runs on every tick while PasswordTimeOut is true. This method never clears
        ' the flag.
        If PasswordTimeOut Then

            ConnectPortal()

        End If

        CheckEnableds()

        Dim IsNetAvailable As Boolean = My.Computer.Network.IsAvailable

        ' A button turns SandyBrown whenever its caption is not its idle text ("Bağlan" or
        ' "Güncelle").
        If btnConnect.Text <> "Bağlan" Then
            btnConnect.BackColor = Color.SandyBrown
        Else
            btnConnect.BackColor = Color.Gainsboro
        End If
        If btnGüncelle.Text <> "Güncelle" Then
            btnGüncelle.BackColor = Color.SandyBrown
        Else
            btnGüncelle.BackColor = Color.Gainsboro
        End If

        If StatusLabel3.Text = "İnternete bağlı değilsiniz" Then
            StatusLabel3.ForeColor = Color.DarkRed
        Else
            StatusLabel3.ForeColor = Color.DarkGreen
        End If
        If StatusLabel4.Text = "Portal Pasif" Then
            StatusLabel4.ForeColor = Color.DarkRed
        Else
            StatusLabel4.ForeColor = Color.DarkGreen

        End If

        ' A "(" in the caption makes the button swap between two colours each tick. Without it the
        ' colour goes back to Gainsboro.
        If InStr(1, BtnGelen.Text, "(") > 0 Then
            BtnGelen.BackColor = IIf(BtnGelen.BackColor = Color.Gainsboro, Color.SandyBrown, Color.Gainsboro)
        Else
            BtnGelen.BackColor = Color.Gainsboro
        End If

        ' The counter is kept as text. Val reads text that is not a number as 0, so such a tag
        ' restarts the count at 1.
        TimerMain.Tag = (Val(TimerMain.Tag) + 1).ToString.Trim
        ' Only the first matching branch runs on each tick. Example: tick 1200 runs the update and
        ' inbox checks, then resets the count. Tick 600 runs only CheckGelen. Tick 120 matches the
        ' 60 branch, so it calls CheckSession and not GetRequestList. Tick 90 refreshes the
        ' request list. Tick 7 rebuilds the IP list. As a result, the request list refreshes only
        ' on odd multiples of 30.
        If Val(TimerMain.Tag) >= 1200 Then
            If ConnectionWebOpen Then
                If SqlConnectionType Then
                    CheckUpdate()
                End If
            End If
            ' And does not stop early, so every flag is read. CheckGelen runs only when no connect
            ' or process is under way and both IsI and isConnected are true.
            If Not OnConnect And Not OnProcess And IsI And isConnected Then
                CheckGelen()
            End If
            TimerMain.Tag = "0"
        ElseIf Val(TimerMain.Tag) >= 600 And Val(TimerMain.Tag) Mod 600 = 0 Then
            If Not OnConnect And Not OnProcess And IsI And isConnected Then
                CheckGelen()
            End If

        ElseIf Val(TimerMain.Tag) >= 60 And Val(TimerMain.Tag) Mod 60 = 0 Then
            If Not OnConnect And Not OnProcess And IsI Then CheckSession()
        ElseIf Val(TimerMain.Tag) >= 30 And Val(TimerMain.Tag) Mod 30 = 0 Then
            If ConnectionWebOpen Then GetRequestList(False)
        Else
            ' Builds a comma-separated list of the host's addresses and leaves out any that
            ' contain ":", which are IPv6. Two IPv4 entries A and B plus one IPv6 entry give "A,
            ' B".
            Dim newIP As Object = ""
            For Each IPA As IPAddress In Dns.GetHostEntry(MyComputerName).AddressList
                ' DoEvents lets the form handle other messages during the loop. TimerMain is off,
                ' so this handler cannot start again through its own timer.
                Application.DoEvents()
                If InStr(1, IPA.ToString, ":") <= 0 Then newIP = newIP & IIf(newIP <> "", ", ", "") & IPA.ToString
            Next
            ' MyIP changes only when the new list is different.
            If newIP <> MyIP Then
                MyIP = newIP
                If ConnectionWebOpen Then
                End If
            End If
        End If

        ' This handler is called with Nothing for both sender and args on every tick, so it must
        ' cope with null arguments.
        ProcessList_LocationChanged(Nothing, Nothing)

        TimerMain.Enabled = True

    End Sub

    Private Sub DosyaList_RowMouseUp(ByVal e As MouseEventArgs, ByVal lRow As Long) Handles DosyaList.RowMouseUp
        On Error Resume Next
        ' ListObject.Rows is indexed from zero, so lRow is one-based here, while
        ' DosyaList.Row(lRow) below takes it unchanged. "/" in the case number becomes "-" so it
        ' can be a folder name. Menu items read the folder path back from AccessibleDescription.
        DosyaMenu.AccessibleDescription = MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(lRow - 1).Cells("esasNo").Value.ToString, "/", "-", 1, -1, CompareMethod.Text)

        ' Any mouse button sets the folder path above, but only the right button builds and shows
        ' the menu.
        If e.Button = MouseButtons.Right Then
            ' The submenus are cleared first so that items do not pile up over repeated
            ' right-clicks.
            Mn_DosyaSegbis.DropDownItems.Clear()
            Mn_DosyaTalimat.DropDownItems.Clear()
            Mn_DosyaTebligat.DropDownItems.Clear()
            Mn_DosyaIstinabe.DropDownItems.Clear()
            Mn_DosyaCezaevi.DropDownItems.Clear()
            Mn_DosyaDavet.DropDownItems.Clear()
            Mn_DosyaVasi.DropDownItems.Clear()
            ' Adds one item per TarafList row to each of the seven submenus. The label has a
            ' two-digit number, as in "03 - name (tcNo) role", while AccessibleDescription holds
            ' the plain one-based number "3". The handlers later read that number back.
            For i = 0 To TarafList.ListObject.Rows.Count - 1
                Mn_DosyaSegbis.DropDownItems.Add((i + 1).ToString.PadLeft(2, "0") & " - " & TarafList.ListObject.Rows(i).Cells("kisiKurumAdi").Value & " (" & TarafList.ListObject.Rows(i).Cells("tcNo").Value & ") " & TarafList.ListObject.Rows(i).Cells("tarafSifati").Value, Nothing, AddressOf Mn_Taraf_Segbis).AccessibleDescription = (i + 1).ToString
                Mn_DosyaTalimat.DropDownItems.Add((i + 1).ToString.PadLeft(2, "0") & " - " & TarafList.ListObject.Rows(i).Cells("kisiKurumAdi").Value & " (" & TarafList.ListObject.Rows(i).Cells("tcNo").Value & ") " & TarafList.ListObject.Rows(i).Cells("tarafSifati").Value, Nothing, AddressOf Mn_Taraf_Talimat).AccessibleDescription = (i + 1).ToString
                Mn_DosyaTebligat.DropDownItems.Add((i + 1).ToString.PadLeft(2, "0") & " - " & TarafList.ListObject.Rows(i).Cells("kisiKurumAdi").Value & " (" & TarafList.ListObject.Rows(i).Cells("tcNo").Value & ") " & TarafList.ListObject.Rows(i).Cells("tarafSifati").Value, Nothing, AddressOf Mn_Taraf_Tebligat).AccessibleDescription = (i + 1).ToString
                Mn_DosyaIstinabe.DropDownItems.Add((i + 1).ToString.PadLeft(2, "0") & " - " & TarafList.ListObject.Rows(i).Cells("kisiKurumAdi").Value & " (" & TarafList.ListObject.Rows(i).Cells("tcNo").Value & ") " & TarafList.ListObject.Rows(i).Cells("tarafSifati").Value, Nothing, AddressOf Mn_Taraf_Istinabe).AccessibleDescription = (i + 1).ToString
                Mn_DosyaCezaevi.DropDownItems.Add((i + 1).ToString.PadLeft(2, "0") & " - " & TarafList.ListObject.Rows(i).Cells("kisiKurumAdi").Value & " (" & TarafList.ListObject.Rows(i).Cells("tcNo").Value & ") " & TarafList.ListObject.Rows(i).Cells("tarafSifati").Value, Nothing, AddressOf Mn_Taraf_Cezaevi).AccessibleDescription = (i + 1).ToString
                Mn_DosyaDavet.DropDownItems.Add((i + 1).ToString.PadLeft(2, "0") & " - " & TarafList.ListObject.Rows(i).Cells("kisiKurumAdi").Value & " (" & TarafList.ListObject.Rows(i).Cells("tcNo").Value & ") " & TarafList.ListObject.Rows(i).Cells("tarafSifati").Value, Nothing, AddressOf Mn_Taraf_Davet).AccessibleDescription = (i + 1).ToString
                Mn_DosyaVasi.DropDownItems.Add((i + 1).ToString.PadLeft(2, "0") & " - " & TarafList.ListObject.Rows(i).Cells("kisiKurumAdi").Value & " (" & TarafList.ListObject.Rows(i).Cells("tcNo").Value & ") " & TarafList.ListObject.Rows(i).Cells("tarafSifati").Value, Nothing, AddressOf Mn_Taraf_Vasi).AccessibleDescription = (i + 1).ToString
            Next
            ' And does not stop early, so CheckChrome(False, False) runs on every right-click.
            Mn_DosyaTarafGüncelle.Enabled = IsI And isConnected And CheckChrome(False, False)
            ' Removal is allowed only when the clicked case's status is exactly "İptal Edildi".
            Mn_DosyaRemove.Enabled = DosyaList.ListObject.Rows(lRow - 1).Cells("uzlastirmaciDosyaDurumu").Value.ToString = "İptal Edildi"
            ' Open and Clear are enabled only when the case folder, or one of its two named
            ' subfolders, exists on disk.
            Mn_DosyaOpen.Enabled = My.Computer.FileSystem.DirectoryExists(DosyaMenu.AccessibleDescription)
            Mn_DosyaClear.Enabled = My.Computer.FileSystem.DirectoryExists(DosyaMenu.AccessibleDescription & "\Dosyadaki Tüm Evraklar") Or My.Computer.FileSystem.DirectoryExists(DosyaMenu.AccessibleDescription & "\Son Eklenen 20 Evrak")
            DosyaList.ContextMenuStrip = DosyaMenu
            ' The menu opens over the clicked row's control at the mouse position inside that row.
            DosyaList.ContextMenuStrip.Show(DosyaList.Row(lRow), e.X, e.Y)
        End If

    End Sub

    ''' <summary>
    ''' Stops early when CheckLisansAlarm fails. The party number comes from the clicked item's
    ''' AccessibleDescription, and the case comes from DosyaList.SelectedRow.
    ''' </summary>
    Private Sub Mn_Taraf_Segbis(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Not CheckLisansAlarm() Then
            Exit Sub
        End If

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1
        ' BelgeTip is preset only when exactly one of the three buttons is enabled. All three were
        ' just enabled, so BelgeTip stays -1 and the dialog opens.
        If BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then BelgeTip = 0
        If Not BelgeMethodFrm.Button1.Enabled And BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then BelgeTip = 1
        If Not BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And BelgeMethodFrm.Button3.Enabled Then BelgeTip = 2

        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            ' The dialog must set BelgeTip to 0 or more for the flow to go on. If it is still
            ' negative, the choice was dropped and the method returns.
            If BelgeTip < 0 Then Exit Sub
        End If
        ' Val reads the one-based party number stored by DosyaList_RowMouseUp. sender is an
        ' Object, so AccessibleDescription is looked up at run time.
        InitSegbis(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Same licence check, method choice and party-number read as Mn_Taraf_Segbis, ending in
    ''' InitTalimat.
    ''' </summary>
    Private Sub Mn_Taraf_Talimat(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Not CheckLisansAlarm() Then
            Exit Sub
        End If

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then BelgeTip = 0
        If Not BelgeMethodFrm.Button1.Enabled And BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then BelgeTip = 1
        If Not BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And BelgeMethodFrm.Button3.Enabled Then BelgeTip = 2

        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If
        InitTalimat(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Same flow as Mn_Taraf_Segbis, ending in InitTebligat with the selected case row and the
    ''' chosen party.
    ''' </summary>
    Private Sub Mn_Taraf_Tebligat(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Not CheckLisansAlarm() Then
            Exit Sub
        End If

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then BelgeTip = 0
        If Not BelgeMethodFrm.Button1.Enabled And BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then BelgeTip = 1
        If Not BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And BelgeMethodFrm.Button3.Enabled Then BelgeTip = 2

        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If
        InitTebligat(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Same flow as Mn_Taraf_Segbis, ending in InitIstinabe. It exits with no action if the licence
    ''' check fails or no method is chosen.
    ''' </summary>
    Private Sub Mn_Taraf_Istinabe(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        If Not CheckLisansAlarm() Then
            Exit Sub
        End If

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then BelgeTip = 0
        If Not BelgeMethodFrm.Button1.Enabled And BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then BelgeTip = 1
        If Not BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And BelgeMethodFrm.Button3.Enabled Then BelgeTip = 2

        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If
        InitIstinabe(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

End Class
