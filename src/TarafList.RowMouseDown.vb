Partial Public Class TarafList
    Inherits System.Windows.Forms.UserControl

    Private Sub Row_MouseDown(sender As Object, e As MouseEventArgs)
        On Error Resume Next
        Dim sData As Object
        With CType(sender, Panel)
            ' Panel index 0 is skipped, and ListRow(n) pairs with grid row n - 1, as the Tag built
            ' below uses ListObject.Rows(Row - 1).
            Dim Row As Integer = Array.IndexOf(ListRow, CType(sender, Panel))
            ' Array.IndexOf returns -1 for a sender outside ListRow, which this check rejects
            ' along with panel 0.
            If Row > 0 Then
                ' RowMouseDown is raised for any button and any row, before the filters below.
                RaiseEvent RowMouseDown(e, Row)
                If e.Button <> Windows.Forms.MouseButtons.Left Then
                    Exit Sub
                End If
                ' An editor opens only on the row m_SelectedRow already names, so a click on any
                ' other row just raises the event.
                If m_SelectedRow <> Row Then
                    Exit Sub
                End If
                ' The previous NoLoad value is kept here because the editor changes below run with
                ' NoLoad True.
                Dim m_OnceNoLoad As Object = NoLoad
                NoLoad = True
                ListRow(Row).Enabled = True
                ' Commits an edit still in progress before the box is hidden and cleared;
                ' otherwise the typed text would be lost.
                If txtField.Visible And ActiveControl Is txtField Then
                    TxtField_LostFocus(sender, Nothing)
                End If
                txtField.Visible = False
                txtField.Text = ""
                txtField.AccessibleDescription = txtField.Text
                cmbField.Visible = False
                cmbField.AccessibleDescription = ""
                Dim sDatas As Object = Nothing
                ' Each entry reads "x,y,right,bottom,size,bold,r-g-b,r-g-b,fieldName<TEXT>text".
                ' For example "10,4,120,20,0,1,0-0-0,255-255-255,ana<TEXT>abc" gives a box from
                ' (10,4) to (120,20), bold, black on white, field "ana", text "abc".
                sDatas = Split(ListRow(Row).Tag, "#")
                For Each txt As Object In sDatas
                    sData = ""
                    sData = Split(txt, "<TEXT>")(0)
                    Dim tx As Object
                    ' Under On Error Resume Next, a failing Split index leaves the value set on
                    ' the line before, so a short entry falls back to 0 here and -1 for the colour
                    ' parts.
                    tx = 0
                    tx = Val(Split(sData, ",")(0))
                    Dim ty As Object
                    ty = 0
                    ty = Val(Split(sData, ",")(1))
                    Dim tRight As Object
                    tRight = 0
                    tRight = Val(Split(sData, ",")(2))
                    Dim tBottom As Object
                    tBottom = 0
                    tBottom = Val(Split(sData, ",")(3))
                    ' The edges count as inside; with the example above, a click at (120,20) hits.
                    If e.X >= tx And e.X <= tRight And e.Y >= ty And e.Y <= tBottom Then
                        Dim aSize As Object
                        aSize = 0
                        aSize = Val(Split(sData, ",")(4))
                        Dim isBold As Object
                        isBold = 0
                        isBold = Val(Split(sData, ",")(5))
                        Dim bfocolor As Object = ""
                        bfocolor = Split(sData, ",")(6)
                        Dim fored As Object
                        fored = -1
                        fored = Val(Split(bfocolor, "-")(0))
                        Dim fogreen As Object
                        fogreen = -1
                        fogreen = Val(Split(bfocolor, "-")(1))
                        Dim foblue As Object
                        foblue = -1
                        foblue = Val(Split(bfocolor, "-")(2))
                        Dim bacolor As Object = ""
                        bacolor = Split(sData, ",")(7)
                        Dim bared As Object
                        bared = -1
                        bared = Val(Split(bacolor, "-")(0))
                        Dim bagreen As Object
                        bagreen = -1
                        bagreen = Val(Split(bacolor, "-")(1))
                        Dim bablue As Object
                        bablue = -1
                        bablue = Val(Split(bacolor, "-")(2))
                        Dim fieldName As Object = ""
                        fieldName = Split(sData, ",")(8)
                        Dim Field As Object = ""
                        Field = Split(txt, "<TEXT>")(1)
                        If fieldName = "tarafSifati" Then
                            If cmbField Is Nothing Then
                                cmbField = New ComboBox
                                cmbField.Visible = False
                            End If
                            cmbField.BringToFront()
                            If isBold <= 0 Then cmbField.Font = New Font(ListRow(Row).Font.Name, ListRow(Row).Font.Size, FontStyle.Regular) Else cmbField.Font = New Font(ListRow(Row).Font.Name, ListRow(Row).Font.Size, FontStyle.Bold)
                            ' The combo box is pulled up and left by its margin plus one pixel,
                            ' while the borderless text box below sits exactly at the entry's
                            ' origin.
                            cmbField.Left = tx + ListRow(Row).Left - cmbField.Margin.Left - 1
                            cmbField.Top = ty + ListRow(Row).Top - cmbField.Margin.Top - 1
                            cmbField.Height = TextRenderer.MeasureText("A", cmbField.Font).Height
                            cmbField.DropDownWidth = 150
                            cmbField.BackColor = ColorTranslator.FromWin32(RGB(bared, bagreen, bablue))
                            cmbField.ForeColor = ColorTranslator.FromWin32(RGB(fored, fogreen, foblue))
                            cmbField.Text = Field
                            cmbField.AccessibleDescription = cmbField.Text
                            ' The Tag is "dosyaId#guncelKisiKurumNo#fieldName" from grid row Row -
                            ' 1, tying the editor to its record and field.
                            cmbField.Tag = ListObject.Rows(Row - 1).Cells("dosyaId").Value.ToString() & "#" & ListObject.Rows(Row - 1).Cells("guncelKisiKurumNo").Value.ToString() & "#" & fieldName
                            cmbField.Visible = True
                            cmbField.DroppedDown = True
                            cmbField.Focus()
                        Else
                            If txtField Is Nothing Then
                                txtField = New TextBox
                                txtField.Visible = False
                            End If
                            txtField.BringToFront()
                            ' A size of 0 or less gives a multiline box with a vertical scroll
                            ' bar; a positive size gives a single line.
                            txtField.Multiline = IIf(aSize <= 0, True, False)
                            txtField.ScrollBars = IIf(aSize <= 0, ScrollBars.Vertical, ScrollBars.None)
                            If isBold <= 0 Then txtField.Font = New Font(ListRow(Row).Font.Name, ListRow(Row).Font.Size, FontStyle.Regular) Else txtField.Font = New Font(ListRow(Row).Font.Name, ListRow(Row).Font.Size, FontStyle.Bold)
                            ' Only these five field names are editable; every other text field
                            ' opens read-only.
                            txtField.ReadOnly = IIf(fieldName = "tcNo" Or fieldName = "baba" Or fieldName = "ana" Or fieldName = "doğumyeri" Or fieldName = "doğumtarihi", False, True)
                            txtField.Left = tx + ListRow(Row).Left
                            txtField.Top = ty + ListRow(Row).Top
                            txtField.Height = TextRenderer.MeasureText("A", txtField.Font).Height
                            txtField.BorderStyle = BorderStyle.None
                            txtField.BackColor = ColorTranslator.FromWin32(RGB(bared, bagreen, bablue))
                            txtField.ForeColor = ColorTranslator.FromWin32(RGB(fored, fogreen, foblue))
                            ' Strings.Right(Field, 10) matches exactly the ten characters of "
                            ' [Dosyada]" or " [Eklenen]", and such a suffix goes to ReplaceStr
                            ' with an empty replacement so it does not show in the box.
                            txtField.Text = IIf(Strings.Right(Field, 10) = " [Dosyada]", ReplaceStr(Field, " [Dosyada]", "", 1, -1, CompareMethod.Text), IIf(Strings.Right(Field, 10) = " [Eklenen]", ReplaceStr(Field, " [Eklenen]", "", 1, -1, CompareMethod.Text), Field))
                            txtField.AccessibleDescription = txtField.Text
                            txtField.Tag = ListObject.Rows(Row - 1).Cells("dosyaId").Value.ToString() & "#" & ListObject.Rows(Row - 1).Cells("guncelKisiKurumNo").Value.ToString() & "#" & fieldName
                            ' For these four fields the text is not pre-selected.
                            If fieldName <> "vasi" And fieldName <> "cezaevi" And fieldName <> "temsilci" And fieldName <> "vekil" Then txtField.SelectAll()
                            txtField.Visible = True
                            txtField.Focus()
                        End If
                        NoLoad = m_OnceNoLoad
                        ListRow(Row).Refresh()
                        ' The first matching entry in Tag order wins when rectangles overlap.
                        Exit Sub
                    End If
                Next
                ' No entry held the click point, so both editors are hidden and cleared and NoLoad
                ' is restored.
                txtField.Visible = False
                txtField.Text = ""
                txtField.AccessibleDescription = txtField.Text
                ListRow(Row).Enabled = True
                cmbField.Visible = False
                cmbField.Text = ""
                cmbField.AccessibleDescription = cmbField.Text
                ListRow(Row).Enabled = True
                NoLoad = m_OnceNoLoad
            End If
        End With
    End Sub
    Private Sub TxtField_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles txtField.PreviewKeyDown
        On Error Resume Next
        ' PreviewKeyDown sees Tab before it moves focus, so Tab commits just as Enter does.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            TxtField_LostFocus(sender, Nothing)
        End If
    End Sub
End Class
