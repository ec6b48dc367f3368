' Handles editing of the extra phones and addresses for the current TarafList row, plus report
' opening and portal window controls. The row is picked by the 1-based number in
' PanelInput.AccessibleDescription. The add and delete handlers rebuild the whole telefonyeni or
' adresyeni field, whose entries are joined by "<~>", and write it to the Taraf table through the
' shared Connection. After a successful write they copy the same value into the grid cell, so the
' screen and the database agree. RemoveFirstEntry serves both delete handlers, while the remaining
' handlers open the newest report file, move an external window in or out of PanelChrome, and lay
' out the tab-strip controls.
Imports System.IO
Imports System.Data.SQLite
Imports System.IO.Compression

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each half runs only when its text box is not blank, and bFlag records whether at least one
    ''' of the two updates succeeded.
    ''' </summary>
    Private Sub BtnTelAdresEkle_Click(sender As System.Object, e As System.EventArgs) Handles BtnTelAdresEkle.Click
        On Error Resume Next
        Dim sTmp, Tmp, sTmp2 As Object
        Dim bFlag As Boolean = False

        If txtYeniTel.Text.Trim <> "" Then

            txtYeniTel.Text = ReplaceStr(txtYeniTel.Text, "'", "", 1, -1, CompareMethod.Text)

            ' Val turns the 1-based row number into a number, and subtracting 1 gives the grid's
            ' 0-based index, so "3" selects Rows(2).
            sTmp = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("telefonyeni").Value.ToString.Trim

            ' New entries go first, and the separator is added only when an old value exists. An
            ' empty field with input "555 12" becomes "555 12 [Eklenen]", while an old value "444
            ' [Eklenen]" becomes "555 12 [Eklenen]<~>444 [Eklenen]".
            sTmp = txtYeniTel.Text.Trim & " [Eklenen]" & IIf(sTmp <> "", "<~>", "") & sTmp

            ' Repeated passes collapse doubled separators, so "a<~><~><~>b" ends as "a<~>b".
            ' DoEvents keeps the form responsive, and bCancel can end the loop early.
            Do While InStr(1, sTmp, "<~><~>") > 0 And bCancel = False
                Application.DoEvents()
                sTmp = ReplaceStr(sTmp, "<~><~>", "<~>", 1, -1, CompareMethod.Text)
            Loop

            ' With On Error Resume Next active, clearing here makes the Err.Number test below
            ' reflect only the database update, not the earlier grid lookups.
            Err.Clear()

            Dim comm As New SQLiteCommand
            comm.Connection = Connection
            comm.CommandType = CommandType.Text
            ' The row is matched on three keys read from the same grid row, and the field is
            ' replaced with the full rebuilt value rather than appended to in SQL.
            comm.CommandText = "update Taraf set telefonyeni=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
            comm.Parameters.AddWithValue("@deger", sTmp & "")
            comm.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("tcme").Value & "")
            comm.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("dosyaId").Value & "")
            comm.Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value & "")
            Using comm
                comm.ExecuteNonQuery()
            End Using
            ' Tmp is always "" here, so both IIf calls add nothing and the log context is just the
            ' method name.
            If Err.Number <> 0 Then
                Tmp = ""
                WriteLog(Err, Tmp & IIf(Tmp <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(Tmp <> "", ")", ""), "")
                MsgBox("Yeni Telefon eklenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            Else
                bFlag = True
                ' The grid cell changes only after the update succeeds, which keeps it equal to
                ' the stored value.
                TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("telefonyeni").Value = sTmp
                txtYeniTel.Text = ""
                txtYeniTel.Focus()

            End If

        End If

        If txtYeniAdres.Text.Trim <> "" Then

            txtYeniAdres.Text = ReplaceStr(txtYeniAdres.Text, "'", "", 1, -1, CompareMethod.Text)

            sTmp2 = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("adresyeni").Value.ToString.Trim

            ' Each address entry carries the "Eklenen Adres<#>" prefix, so the field holds both
            ' the entry separator "<~>" and the in-entry marker "<#>". Input "Ada Sk. 5" with an
            ' empty old value gives "Eklenen Adres<#>Ada Sk. 5".
            sTmp2 = "Eklenen Adres<#>" & txtYeniAdres.Text.Trim & IIf(sTmp2 <> "", "<~>", "") & sTmp2

            ' Besides collapsing doubled "<#>" and "<~>", each pass turns any apostrophe in the
            ' whole field into a space.
            Do While (InStr(1, sTmp2, "<#><#>") > 0 Or InStr(1, sTmp2, "<~><~>") > 0) And bCancel = False
                Application.DoEvents()
                sTmp2 = ReplaceStr(ReplaceStr(ReplaceStr(sTmp2, "<#><#>", "<#>", 1, -1, CompareMethod.Text), "<~><~>", "<~>", 1, -1, CompareMethod.Text), "'", " ", 1, -1, CompareMethod.Text)
            Loop

            Err.Clear()

            Dim cmn As New SQLiteCommand
            cmn.Connection = Connection
            cmn.CommandType = CommandType.Text
            cmn.CommandText = "update Taraf set adresyeni=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
            cmn.Parameters.AddWithValue("@deger", sTmp2 & "")
            cmn.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("tcme").Value & "")
            cmn.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("dosyaId").Value & "")
            cmn.Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value & "")
            Using cmn
                cmn.ExecuteNonQuery()
            End Using
            If Err.Number <> 0 Then
                Tmp = ""
                WriteLog(Err, Tmp & IIf(Tmp <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(Tmp <> "", ")", ""), "")
                MsgBox("Yeni Adres eklenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            Else
                bFlag = True
                TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("adresyeni").Value = sTmp2
                txtYeniAdres.Text = ""
                txtYeniAdres.Focus()

            End If

        End If

        ' LoadTelAdres runs only if at least one update succeeded. PanelInput.Tag gets "1", the
        ' same mark the delete handlers set after a change.
        If bFlag = True Then
            PanelInput.Tag = "1"
            LoadTelAdres()
        End If

    End Sub

    ''' <summary>
    ''' Exits without changes when no item is selected, though the row's stored value is read before
    ''' that check.
    ''' </summary>
    Private Sub BtnTelSil_Click(sender As System.Object, e As System.EventArgs) Handles BtnTelSil.Click
        On Error Resume Next
        Dim sTmp, sTmp2, SelInd, Tmp As Object

        sTmp = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("telefonyeni").Value.ToString.Trim

        If EklenenTelList.SelectedItems.Count = 0 Then Exit Sub
        sTmp2 = EklenenTelList.SelectedItems(0).Text

        ' Only the first whole entry equal to the item text is removed, together with its
        ' separator.
        sTmp = RemoveFirstEntry(sTmp.ToString, sTmp2.ToString)

        ' Join can rebuild "<~><~>" if the stored value already held empty entries, so these are
        ' collapsed before saving.
        Do While InStr(1, sTmp, "<~><~>") > 0 And bCancel = False
            Application.DoEvents()
            sTmp = ReplaceStr(sTmp, "<~><~>", "<~>", 1, -1, CompareMethod.Text)
        Loop

        Err.Clear()

        Dim comm As New SQLiteCommand
        comm.Connection = Connection
        comm.CommandType = CommandType.Text
        comm.CommandText = "update Taraf set telefonyeni=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
        comm.Parameters.AddWithValue("@deger", sTmp & "")
        comm.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("tcme").Value & "")
        comm.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("dosyaId").Value & "")
        comm.Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value & "")
        Using comm
            comm.ExecuteNonQuery()
        End Using
        If Err.Number <> 0 Then
            Tmp = ""
            WriteLog(Err, Tmp & IIf(Tmp <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(Tmp <> "", ")", ""), "")
            MsgBox("Telefon silinirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
        Else
            ' Selection moves to the item that took the removed one's place, or to the new last
            ' item when the last was removed. For example, removing index 2 of 3 items selects
            ' index 1.
            SelInd = EklenenTelList.SelectedItems(0).Index
            EklenenTelList.SelectedItems(0).Remove()
            If SelInd > EklenenTelList.Items.Count - 1 Then
                EklenenTelList.Items(EklenenTelList.Items.Count - 1).Selected = True
            Else
                EklenenTelList.Items(SelInd).Selected = True
            End If
            TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("telefonyeni").Value = sTmp
            PanelInput.Tag = "1"

        End If

    End Sub

    Private Sub BtnAdresSil_Click(sender As Object, e As EventArgs) Handles BtnAdresSil.Click
        On Error Resume Next
        Dim sTmp, sTmp2, SelInd, Tmp As Object

        sTmp = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("adresyeni").Value.ToString.Trim

        If EklenenAdresList.SelectedItems.Count = 0 Then Exit Sub
        ' The prefix is added to the list item text so it can match a stored entry of the form
        ' "Eklenen Adres<#>text", compared after trimming and ignoring case.
        sTmp2 = "Eklenen Adres<#>" & EklenenAdresList.SelectedItems(0).Text

        sTmp = RemoveFirstEntry(sTmp.ToString, sTmp2.ToString)

        Do While (InStr(1, sTmp, "<#><#>") > 0 Or InStr(1, sTmp, "<~><~>") > 0) And bCancel = False
            Application.DoEvents()
            sTmp = ReplaceStr(ReplaceStr(ReplaceStr(sTmp, "<#><#>", "<#>", 1, -1, CompareMethod.Text), "<~><~>", "<~>", 1, -1, CompareMethod.Text), "'", " ", 1, -1, CompareMethod.Text)
        Loop

        Err.Clear()

        Dim comm As New SQLiteCommand
        comm.Connection = Connection
        comm.CommandType = CommandType.Text
        comm.CommandText = "update Taraf set adresyeni=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
        comm.Parameters.AddWithValue("@deger", sTmp & "")
        comm.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("tcme").Value & "")
        comm.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("dosyaId").Value & "")
        comm.Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value & "")
        Using comm
            comm.ExecuteNonQuery()
        End Using
        If Err.Number <> 0 Then
            Tmp = ""
            WriteLog(Err, Tmp & IIf(Tmp <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(Tmp <> "", ")", ""), "")
            MsgBox("Adres silinirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description & " (" & Err.Number & ")", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
        Else
            SelInd = EklenenAdresList.SelectedItems(0).Index
            EklenenAdresList.SelectedItems(0).Remove()
            If SelInd > EklenenAdresList.Items.Count - 1 Then
                EklenenAdresList.Items(EklenenAdresList.Items.Count - 1).Selected = True
            Else
                EklenenAdresList.Items(SelInd).Selected = True
            End If
            TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("adresyeni").Value = sTmp
            PanelInput.Tag = "1"

        End If

    End Sub

    ''' <summary>
    ''' Finds the most recently written "rapor_*" file in the folder for the selected DosyaList row.
    ''' It marks the menu item and button with that file, then opens it.
    ''' </summary>
    Private Sub BtnRaporMetni_Click(sender As Object, e As EventArgs) Handles BtnRaporMetni.Click

        On Error Resume Next

        Dim sTmp, sTmp2, nFile As Object
        Dim dFile As Date
        Dim sFile As String

        ' DosyaList.SelectedRow is 1-based, hence the minus 1. The folder name is the row's esasNo
        ' with "/" turned into "-", so "A/7" gives folder "A-7".
        sTmp = MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString, "/", "-", 1, -1, CompareMethod.Text) & "\" & "rapor_*.*"
        ' The starting time lies far in the past, so any ordinary file time beats it and the first
        ' file found becomes the first candidate.
        dFile = New Date(1900, 1, 1, 0, 0, 0)
        sFile = ""
        nFile = Dir(sTmp)
        Do While nFile <> ""
            sTmp2 = MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString, "/", "-", 1, -1, CompareMethod.Text) & "\" & nFile
            Dim w As Date = File.GetLastWriteTime(sTmp2)
            ' Truncates to whole seconds, so a time of 10:15:30.7 becomes 10:15:30.
            w = w.AddTicks(-(w.Ticks Mod TimeSpan.TicksPerSecond))
            If w > dFile Then
                ' The best time is kept to whole seconds, like w, so a file from the same second does
                ' not replace the one found first.
                dFile = w
                sFile = MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("esasNo").Value.ToString, "/", "-", 1, -1, CompareMethod.Text) & "\" & nFile
            End If
            nFile = Dir()
        Loop
        sFile = sFile.Trim
        ' When a file is found, the menu item and button show bold dark red text and carry its
        ' path in Tag. Otherwise both are reset and the menu item is disabled.
        If sFile <> "" And File.Exists(sFile.Trim) Then
            Mn_Rapor.Tag = sFile
            Mn_Rapor.Font = lblBold.Font
            Mn_Rapor.ForeColor = Color.DarkRed
            Mn_Rapor.Enabled = True
            BtnRaporMetni.Tag = sFile
            BtnRaporMetni.Font = lblBold.Font
            BtnRaporMetni.ForeColor = Color.DarkRed
        Else
            Mn_Rapor.Tag = ""
            Mn_Rapor.Font = lblNormal.Font
            Mn_Rapor.ForeColor = SystemColors.ControlText
            Mn_Rapor.Enabled = False
            BtnRaporMetni.Tag = ""
            BtnRaporMetni.Font = lblNormal.Font
            BtnRaporMetni.ForeColor = SystemColors.ControlText
        End If
        If BtnRaporMetni.Tag.ToString <> "" Then
            If File.Exists(BtnRaporMetni.Tag.ToString) Then
                ' UseShellExecute lets the system open the report with the program registered for
                ' its file type.
                Dim cmd As New ProcessStartInfo
                cmd.WorkingDirectory = AppPath
                cmd.UseShellExecute = True
                cmd.FileName = BtnRaporMetni.Tag.ToString
                System.Diagnostics.Process.Start(cmd)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Toggles the window whose handle is MeHWND(0) between being a child of PanelChrome and a
    ''' maximized top-level window. The button text itself records which state is current. Nothing
    ''' happens when CheckChrome returns False or the handle is 0.
    ''' </summary>
    Private Sub BtnPortal_Click(sender As Object, e As EventArgs) Handles BtnPortal.Click
        On Error Resume Next
        If CheckChrome(False, False) = False Then Exit Sub
        If MeHWND(0) <> 0 Then
            If BtnPortal.Text = "Portalı Uygulamaya Ekle" Then
                BtnPortal.Text = "Portalı Uygulamadan Ayır"
                ShowWindow(MeHWND(0), SW_SHOWNORMAL)
                SetParent(MeHWND(0), PanelChrome.Handle.ToInt32)
                ' Runs the panel's resize handler directly, straight after the window is
                ' reparented into it.
                PanelChrome_ClientSizeChanged(Nothing, Nothing)
            Else
                BtnPortal.Text = "Portalı Uygulamaya Ekle"
                ' Reparenting to the desktop window makes it a top-level window again.
                SetParent(MeHWND(0), GetDesktopWindow().ToInt32)
                ShowWindow(MeHWND(0), SW_SHOWMAXIMIZED)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Lays out controls right to left along the top of TabMain. BtnPortal sits at the right edge
    ''' when visible, BtnPortalSwitch goes to its left, and TxtURL fills the space before that.
    ''' </summary>
    Private Sub TabMain_ClientSizeChanged(sender As Object, e As EventArgs) Handles TabMain.ClientSizeChanged
        On Error Resume Next
        If BtnPortal.Visible = True Then

            BtnPortal.Left = TabMain.Right - BtnPortal.Width - TabMain.Margin.Right - 3
            BtnPortal.Top = TabMain.Margin.Top + 3

            BtnPortalSwitch.Left = BtnPortal.Left - BtnPortalSwitch.Width - TabMain.Margin.Right - 3
            BtnPortalSwitch.Top = BtnPortal.Top

            ' Together, Width and Left fix TxtURL's left edge at 220 whatever the size. With
            ' TabMain.Right 1000, Margin.Right 3 and buttons 150 and 100 wide, BtnPortal.Left is
            ' 844, BtnPortalSwitch.Left 738, TxtURL.Width 512 and TxtURL.Left 220.
            TxtURL.Width = BtnPortalSwitch.Left - 220 - TabMain.Margin.Right - 3
            TxtURL.Left = BtnPortalSwitch.Left - TxtURL.Width - TabMain.Margin.Right - 3
            TxtURL.Top = BtnPortalSwitch.Top

        Else

            ' Without BtnPortal, BtnPortalSwitch takes the right-edge spot, and TxtURL again
            ' starts at 220.
            BtnPortalSwitch.Left = TabMain.Right - BtnPortalSwitch.Width - TabMain.Margin.Right - 3
            BtnPortalSwitch.Top = TabMain.Margin.Top + 3

            TxtURL.Width = BtnPortalSwitch.Left - 220 - TabMain.Margin.Right - 3
            TxtURL.Left = BtnPortalSwitch.Left - TxtURL.Width - TabMain.Margin.Right - 3
            TxtURL.Top = BtnPortalSwitch.Top

        End If

    End Sub

    ''' <summary>
    ''' Splits on "&lt;~&gt;", removes only the first part equal to sEntry after trimming both and
    ''' ignoring case, then joins the rest back. For example, "a&lt;~&gt;b&lt;~&gt;A" with "A" gives
    ''' "b&lt;~&gt;A". With no match, the list returns unchanged apart from an outer Trim.
    ''' </summary>
    Private Function RemoveFirstEntry(ByVal sList As String, ByVal sEntry As String) As String
        Dim parts As New System.Collections.Generic.List(Of String)(Split(sList, "<~>"))
        For i As Integer = 0 To parts.Count - 1
            If String.Compare(parts(i).Trim, sEntry.Trim, True) = 0 Then
                parts.RemoveAt(i)
                Exit For
            End If
        Next
        Return Join(parts.ToArray, "<~>").Trim
    End Function

    ''' <summary>
    ''' The Load handler only turns on On Error Resume Next and does no other work.
    ''' </summary>
    Private Sub MainFrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error Resume Next
    End Sub

End Class
