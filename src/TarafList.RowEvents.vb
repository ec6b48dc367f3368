' Handles row-level interaction for the TarafList control: inline editing through txtField, row
' selection by mouse and keyboard, the hover frame, and the editor's context menu. An edit is
' saved when txtField loses focus. Its Tag, in the form "dosyaId#guncelKisiKurumNo#kolon", picks
' the Taraf row and column to update in SQLite, and the saved value is then copied into the
' selected ListObject row. The selection handlers follow one sequence: hide and clear both inline
' editors with NoLoad raised, restore the old row's colour, move the selection, scroll it into
' view, redraw, and raise SelectionChange before the specific event. ListRow panels are numbered
' from 1 while ListObject rows are 0-based, which is why grid rows are reached as m_SelectedRow -
' 1.
Imports System.Data.SQLite

Partial Public Class TarafList
    Inherits UserControl

    Private Sub TxtField_LostFocus(sender As Object, e As System.EventArgs) Handles txtField.LostFocus

        On Error Resume Next
        ' AccessibleDescription acts as the last saved value. When the text still matches it,
        ' nothing is written and the editor is just hidden.
        If txtField.AccessibleDescription = txtField.Text Then GoTo Temizle

        ' Each part is trimmed. For example, a Tag "15 # 3 # adres" gives dosyaId "15",
        ' guncelKisiKurumNo "3" and kolon "adres".
        Dim dosyaId As Object = Split(txtField.Tag, "#")(0).Trim
        Dim guncelKisiKurumNo As Object = Split(txtField.Tag, "#")(1).Trim
        Dim kolon As Object = Split(txtField.Tag, "#")(2).Trim

        ' All three Tag parts must be non-empty; otherwise the edit is dropped at Temizle.
        If dosyaId <> "" And guncelKisiKurumNo <> "" And kolon <> "" Then
            ' Command is a class-level member, so a new command is created for each save and
            ' starts with no parameters left over from earlier saves.
            Command = New SQLiteCommand() With {.Connection = Connection, .CommandType = CommandType.Text}
            ' Single quotes are removed from the editor text itself, so the database and the grid
            ' both receive the stripped value.
            txtField.Text = ReplaceStr(txtField.Text, "'", "", 1, -1, CompareMethod.Text)

            ' The four named columns have their label text removed and pass through UpperText. Any
            ' other column is written exactly as typed.
            Select Case kolon

                Case "baba"
                    Command.CommandText = "update Taraf set baba=@deger where dosyaId=@dosyaId and guncelKisiKurumNo=@kisiNo"
                    ' CompareMethod.Text makes the label match ignore case. For example, "Baba Adı
                    ' Ali " becomes " Ali " before UpperText, and then "Ali" after the final Trim.
                    Command.Parameters.AddWithValue("@deger", UpperText(ReplaceStr(txtField.Text, "baba adı", "", 1, -1, CompareMethod.Text), False).Trim)
                    Command.Parameters.AddWithValue("@dosyaId", dosyaId)
                    Command.Parameters.AddWithValue("@kisiNo", guncelKisiKurumNo)
                    ' Under On Error Resume Next a failed query does not stop the method, so Err
                    ' is cleared first and Err.Number then reflects only this ExecuteNonQuery.
                    Err.Clear()
                    Command.ExecuteNonQuery()
                    If Err.Number = 0 Then
                        ' The grid cell is updated only after a successful write, using the same
                        ' transformation that was applied to the parameter.
                        ListObject.SelectedRows(0).Cells("baba").Value = UpperText(ReplaceStr(txtField.Text, "baba adı", "", 1, -1, CompareMethod.Text), False).Trim
                        ReDraw(0, True)
                    Else
                        Dim Mesaj As Object = ""
                        ' Mesaj is empty, so the context passed to WriteLog is just the method
                        ' name without parentheses.
                        WriteLog(Err, Mesaj & IIf(Mesaj <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Mesaj <> "", ")", ""), "")
                        ' Jumping to Temizle skips the baseline update below, so the failed text
                        ' is discarded when the editor is cleared.
                        GoTo Temizle
                    End If

                Case "ana"
                    Command.CommandText = "update Taraf set ana=@deger where dosyaId=@dosyaId and guncelKisiKurumNo=@kisiNo"
                    Command.Parameters.AddWithValue("@deger", UpperText(ReplaceStr(txtField.Text, "ana adı", "", 1, -1, CompareMethod.Text), False).Trim)
                    Command.Parameters.AddWithValue("@dosyaId", dosyaId)
                    Command.Parameters.AddWithValue("@kisiNo", guncelKisiKurumNo)
                    Err.Clear()
                    Command.ExecuteNonQuery()
                    If Err.Number = 0 Then
                        ListObject.SelectedRows(0).Cells("ana").Value = UpperText(ReplaceStr(txtField.Text, "ana adı", "", 1, -1, CompareMethod.Text), False).Trim
                        ReDraw(0, True)
                    Else
                        Dim Mesaj As Object = ""
                        WriteLog(Err, Mesaj & IIf(Mesaj <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Mesaj <> "", ")", ""), "")
                        GoTo Temizle
                    End If

                Case "doğumyeri"
                    Command.CommandText = "update Taraf set doğumyeri=@deger where dosyaId=@dosyaId and guncelKisiKurumNo=@kisiNo"
                    Command.Parameters.AddWithValue("@deger", UpperText(ReplaceStr(txtField.Text, "doğum yeri", "", 1, -1, CompareMethod.Text), False).Trim)
                    Command.Parameters.AddWithValue("@dosyaId", dosyaId)
                    Command.Parameters.AddWithValue("@kisiNo", guncelKisiKurumNo)
                    Err.Clear()
                    Command.ExecuteNonQuery()
                    If Err.Number = 0 Then
                        ListObject.SelectedRows(0).Cells("doğumyeri").Value = UpperText(ReplaceStr(txtField.Text, "doğum yeri", "", 1, -1, CompareMethod.Text), False).Trim
                        ReDraw(0, True)
                    Else
                        Dim Mesaj As Object = ""
                        WriteLog(Err, Mesaj & IIf(Mesaj <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Mesaj <> "", ")", ""), "")
                        GoTo Temizle
                    End If

                Case "doğumtarihi"
                    Command.CommandText = "update Taraf set doğumtarihi=@deger where dosyaId=@dosyaId and guncelKisiKurumNo=@kisiNo"
                    Command.Parameters.AddWithValue("@deger", UpperText(ReplaceStr(txtField.Text, "doğum tarihi", "", 1, -1, CompareMethod.Text), False).Trim)
                    Command.Parameters.AddWithValue("@dosyaId", dosyaId)
                    Command.Parameters.AddWithValue("@kisiNo", guncelKisiKurumNo)
                    Err.Clear()
                    Command.ExecuteNonQuery()
                    If Err.Number = 0 Then
                        ListObject.SelectedRows(0).Cells("doğumtarihi").Value = UpperText(ReplaceStr(txtField.Text, "doğum tarihi", "", 1, -1, CompareMethod.Text), False).Trim
                        ReDraw(0, True)
                    Else
                        Dim Mesaj As Object = ""
                        WriteLog(Err, Mesaj & IIf(Mesaj <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Mesaj <> "", ")", ""), "")
                        GoTo Temizle
                    End If

                Case Else
                    ' A column name cannot be bound as a parameter, so kolon is placed into the
                    ' statement text; only the value and the keys are bound.
                    Command.CommandText = "update Taraf set " & kolon & "=@deger where dosyaId=@dosyaId and guncelKisiKurumNo=@kisiNo"
                    Command.Parameters.AddWithValue("@deger", txtField.Text)
                    Command.Parameters.AddWithValue("@dosyaId", dosyaId)
                    Command.Parameters.AddWithValue("@kisiNo", guncelKisiKurumNo)
                    Err.Clear()
                    Command.ExecuteNonQuery()
                    If Err.Number = 0 Then
                        ' CStr is needed because kolon is held as Object and the cell is looked up
                        ' by its column name.
                        ListObject.SelectedRows(0).Cells(CStr(kolon)).Value = txtField.Text
                        ReDraw(0, True)
                    Else
                        Dim Mesaj As Object = ""
                        WriteLog(Err, Mesaj & IIf(Mesaj <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Mesaj <> "", ")", ""), "")
                        GoTo Temizle
                    End If
            End Select

            ' Records the saved text as the new baseline for the unchanged-text check at the top
            ' of this method.
            txtField.AccessibleDescription = txtField.Text
            ' SelectedRows(0).Index is 0-based, so adding 1 gives the ListRow number of the same
            ' row.
            ReDraw(ListObject.SelectedRows(0).Index + 1, False)
        End If

' Every path ends here. The previous NoLoad value is restored instead of being set to False, so a
' caller that had NoLoad raised keeps it raised.
Temizle:
        Dim OldNoLoad As Object = NoLoad
        With txtField
            NoLoad = True
            .Visible = False
            .Text = ""
            ' Resetting the baseline to an empty string means the next edit starts with a fresh
            ' comparison value.
            .AccessibleDescription = .Text
            NoLoad = OldNoLoad
        End With

    End Sub

    Private Sub Row_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)

        On Error Resume Next


        Dim Pnl As Panel = CType(sender, Panel)
        ' Maps the sender panel to its row number by its position in ListRow. IndexOf returns -1
        ' for an unknown panel, and the Row > 0 test rejects that as well as slot 0.
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)


        If Row > 0 Then

            RaiseEvent RowMouseMove(e, Row)

        End If

    End Sub

    Private Sub Row_MouseUp(sender As Object, e As MouseEventArgs)

        On Error Resume Next

        Dim Pnl As Panel = CType(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)
        If Row > 0 Then

            Dim OldRow As Object = m_SelectedRow

            ' A mouse-up on the row that is already selected only forwards the event and leaves
            ' the editors as they are.
            If m_SelectedRow = Row Then

                RaiseEvent RowMouseUp(e, Row)

            Else

                Dim OldNoLoad As Object = NoLoad
                With txtField
                    NoLoad = True
                    .Visible = False
                    .Text = ""
                    .AccessibleDescription = .Text
                    NoLoad = OldNoLoad
                End With

                OldNoLoad = NoLoad
                With cmbField
                    NoLoad = True
                    .Visible = False
                    .Text = ""
                    .AccessibleDescription = .Text
                    NoLoad = OldNoLoad
                End With

                ' The old row's background is reset before the selection moves, because after the
                ' move its index is lost.
                ListRow(m_SelectedRow).BackColor = BackColor
                ' Here the assignment goes through the SelectedRow property, whereas the click,
                ' double-click and key handlers write m_SelectedRow directly.
                SelectedRow = Row
                EnsureVisible(m_SelectedRow)
                ReDraw(0, False)
                ' Listeners receive the old and new row numbers, and SelectionChange is raised
                ' before RowMouseUp.
                RaiseEvent SelectionChange(OldRow, m_SelectedRow)
                RaiseEvent RowMouseUp(e, m_SelectedRow)

            End If

        End If

    End Sub

    Private Sub Row_Click(sender As Object, e As System.EventArgs)

        On Error Resume Next

        ' While m_Suspend is set, clicks are ignored entirely, including the focus grab at the
        ' end.
        If m_Suspend Then Exit Sub

        Dim Pnl As Panel = CType(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)

        If Row > 0 Then

            Dim OldRow As Object = m_SelectedRow

            ' Clicking the row that is already selected returns here, which also skips the Focus
            ' call below.
            If m_SelectedRow = Row Then Exit Sub

            Dim OldNoLoad As Object = NoLoad
            With txtField
                NoLoad = True
                .Visible = False
                .Text = ""
                .AccessibleDescription = .Text
                NoLoad = OldNoLoad
            End With

            OldNoLoad = NoLoad
            With cmbField
                NoLoad = True
                .Visible = False
                .Text = ""
                .AccessibleDescription = .Text
                NoLoad = OldNoLoad
            End With

            ListRow(m_SelectedRow).BackColor = BackColor
            m_SelectedRow = Row
            EnsureVisible(m_SelectedRow)
            ReDraw(0, False)
            RaiseEvent SelectionChange(OldRow, m_SelectedRow)
            RaiseEvent RowClick(m_SelectedRow)
        End If

        ' Focus returns to the control so that its PreviewKeyDown handler receives the navigation
        ' keys that follow.
        Focus()
        MyBase.Select()

    End Sub

    Private Sub Row_DoubleClick(sender As Object, e As System.EventArgs)

        On Error Resume Next

        If m_Suspend Then Exit Sub

        Dim Pnl As Panel = CType(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)

        ' There is no same-row shortcut here, unlike Row_Click. Double-clicking selected row 3
        ' still clears the editors and raises SelectionChange(3, 3).
        If Row > 0 Then

            Dim OldRow As Object = m_SelectedRow

            Dim OldNoLoad As Object = NoLoad
            With txtField
                NoLoad = True
                .Visible = False
                .Text = ""
                .AccessibleDescription = .Text
                NoLoad = OldNoLoad
            End With

            OldNoLoad = NoLoad
            With cmbField
                NoLoad = True
                .Visible = False
                .Text = ""
                .AccessibleDescription = .Text
                NoLoad = OldNoLoad
            End With

            ListRow(m_SelectedRow).BackColor = BackColor
            m_SelectedRow = Row
            EnsureVisible(m_SelectedRow)
            ReDraw(0, False)
            RaiseEvent SelectionChange(OldRow, m_SelectedRow)
            RaiseEvent RowDoubleClick(m_SelectedRow)

        End If

        Focus()
        MyBase.Select()

    End Sub

    Private Sub Row_MouseEnter(sender As Object, e As EventArgs)

        On Error Resume Next

        If m_Suspend Then Exit Sub

        Dim Pnl As Panel = CType(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)

        If Row > 0 Then

            ' When the pointer re-enters the row that is already hovered, the frame is not
            ' repositioned and no events are raised again.
            If m_HoverRow = Row Then Exit Sub

            m_HoverRow = Row

            ' Hover extends one pixel past each side of the row and is sent to the back of the
            ' z-order, so the row panel stays in front of it. For example, a row at Left 10 with
            ' Width 200 gives Hover Left 9 and Width 202.
            Hover.SendToBack()
            Hover.Left = ListRow(Row).Left - 1
            Hover.Top = ListRow(Row).Top - 1
            Hover.Width = ListRow(Row).Width + 2
            Hover.Height = ListRow(Row).Height + 2
            Hover.Visible = True

            RaiseEvent HoverChange(m_HoverRow)
            ReDraw(0, False)
            RaiseEvent RowMouseEnter(m_HoverRow)
        End If

    End Sub

    Private Sub Row_MouseLeave(sender As Object, e As EventArgs)

        On Error Resume Next

        If m_Suspend Then Exit Sub

        Dim Pnl As Panel = CType(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)

        If Row > 0 Then

            ' Moving the pointer onto an inline editor counts as leaving the row panel, so the
            ' frame stays visible while an editor has focus.
            If ActiveControl IsNot txtField And ActiveControl IsNot cmbField Then Hover.Visible = False
            ' RowMouseLeave receives the row being left; only after that is m_HoverRow reset to 0,
            ' meaning no row is hovered.
            RaiseEvent RowMouseLeave(m_HoverRow)
            m_HoverRow = 0
            RaiseEvent HoverChange(m_HoverRow)
            ReDraw(0, False)
        End If

    End Sub

    Private Sub TarafList_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown

        On Error Resume Next

        If m_Suspend Then

            Exit Sub

        End If

        Dim newRow As Object = 0

        Select Case e.KeyCode

            Case Keys.Down

                ' Both directions are clamped to the range 1 to m_Rows. With m_Rows = 10, Down on
                ' row 10 stays on 10, and Up on row 1 stays on 1.
                newRow = IIf(m_SelectedRow + 1 < m_Rows, m_SelectedRow + 1, m_Rows)

            Case Keys.Up

                newRow = IIf(m_SelectedRow - 1 > 1, m_SelectedRow - 1, 1)

            Case Keys.End

                newRow = m_Rows

            Case Keys.Home

                newRow = 1

            Case Else

                ' Any other key is left for normal processing.
                Exit Sub

        End Select

        With ListObject
            Dim OldRow As Object = m_SelectedRow
            ' The grid row (0-based) is selected before the same-row check, so the grid stays in
            ' step even when the selection does not move.
            .Rows(newRow - 1).Selected = True
            ' Pressing Home on row 1 ends here, and the Focus call below is skipped.
            If newRow = m_SelectedRow Then Exit Sub

            Dim OldNoLoad As Object = NoLoad
            With txtField
                NoLoad = True
                .Visible = False
                .Text = ""
                .AccessibleDescription = .Text
                NoLoad = OldNoLoad
            End With

            OldNoLoad = NoLoad
            With cmbField
                NoLoad = True
                .Visible = False
                .Text = ""
                .AccessibleDescription = .Text
                NoLoad = OldNoLoad
            End With

            ListRow(m_SelectedRow).BackColor = BackColor
            m_SelectedRow = newRow
            EnsureVisible(m_SelectedRow)
            ReDraw(0, False)
            RaiseEvent SelectionChange(OldRow, m_SelectedRow)

        End With

        Focus()
        MyBase.Select()

    End Sub

    Private Sub TarafList_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        On Error Resume Next

        ' Releases the grid together with the control and clears the reference.
        ListObject.Dispose()
        ListObject = Nothing

    End Sub

    Private Sub TxtField_TextChanged(sender As Object, e As System.EventArgs) Handles txtField.TextChanged

        On Error Resume Next

        ' The editor is sized to fit its text, measured with its font and reduced by its
        ' horizontal margins.
        Dim lngMeasure As Object = TextRenderer.MeasureText(txtField.Text, txtField.Font).Width - txtField.Margin.Left - txtField.Margin.Right

        ' The width is capped 6 pixels inside the selected row's right edge. For example, with the
        ' row at Left 0 and Width 300, an editor at Left 100 and a measured width of 250 gives 350
        ' > 294, so the width becomes 194.
        If (txtField.Left + lngMeasure > ListRow(m_SelectedRow).Left + ListRow(m_SelectedRow).Width - 6) Then
            txtField.Width = ListRow(m_SelectedRow).Left + ListRow(m_SelectedRow).Width - 6 - txtField.Left
        Else
            txtField.Width = lngMeasure
        End If

    End Sub

    Private Sub Hover_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Hover.Paint

        On Error Resume Next

        Dim Rct As Rectangle = New Rectangle(0, 0, Hover.Width, Hover.Height)
        ' Fills the whole frame with a vertical gradient from blue at the top to the control's
        ' BackColor at the bottom.
        Dim Brn As Brush = New Drawing2D.LinearGradientBrush(Rct, Color.Blue, BackColor, Drawing2D.LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(Brn, Rct)

    End Sub

    Private Sub TxtField_MouseEnter(sender As Object, e As System.EventArgs) Handles txtField.MouseEnter

        On Error Resume Next

        If m_Suspend Then

            Exit Sub

        End If

        Hover.SendToBack()
        ' Positions the frame around ListRow(m_HoverRow) with the same one-pixel margin that
        ' Row_MouseEnter uses.
        Hover.Left = ListRow(m_HoverRow).Left - 1
        Hover.Top = ListRow(m_HoverRow).Top - 1
        Hover.Width = ListRow(m_HoverRow).Width + 2
        Hover.Height = ListRow(m_HoverRow).Height + 2
        Hover.Visible = True

        ReDraw(0, False)

    End Sub

    Private Sub ListObject_CellValueChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListObject.CellValueChanged

        On Error Resume Next

        If m_Suspend Then Exit Sub

        ' Changes made while NoLoad is raised do not trigger a redraw. The handlers that change
        ' values and then need a redraw call ReDraw themselves.
        If NoLoad Then Exit Sub

        ReDraw(0, True)

    End Sub

    Private Sub TxtField_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtField.MouseDown

        On Error Resume Next

        ' The phone and address menu items are shown only when the editor is bound to the
        ' "telefon" or "adres" column, respectively.
        Mn_Tel.Visible = (Split(txtField.Tag, "#")(2).Trim = "telefon")
        Mn_Adres.Visible = (Split(txtField.Tag, "#")(2).Trim = "adres")

    End Sub

    Private Sub Mn_Copy_Click(sender As Object, e As System.EventArgs) Handles Mn_Copy.Click

        On Error Resume Next

        ' Clearing the clipboard first means that, if SetText fails under Resume Next, no earlier
        ' clipboard content remains.
        Clipboard.Clear()
        Clipboard.SetText(txtField.Text)

    End Sub

    Private Sub Mn_Tel_Click(sender As Object, e As System.EventArgs) Handles Mn_Tel.Click


        On Error Resume Next

        ' Removes both source markers from the text. For example, "abc [Dosyada]" becomes "abc".
        Dim t As Object = ReplaceStr(ReplaceStr(txtField.Text, " [Dosyada]", "", 1, -1, CompareMethod.Text), " [Eklenen]", "", 1, -1, CompareMethod.Text).Trim

        ' m_SelectedRow - 1 converts the ListRow number to the grid's 0-based row index. The write
        ' happens only when the stored value differs from the cleaned text.
        If ListObject.Rows(m_SelectedRow - 1).Cells("belgetelefon").Value <> t Then

            ' Err is cleared before the command is built, so an error while building it also
            ' counts as a failure in the check below.
            Err.Clear()

            Dim Command As SQLiteCommand = New SQLiteCommand() With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Taraf set belgetelefon=@telefon where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kisiNo"}
            Command.Parameters.AddWithValue("@telefon", t)
            ' In addition to the Tag's keys, the update is restricted to the selected row's tcme
            ' value.
            Command.Parameters.AddWithValue("@tcme", ListObject.Rows(m_SelectedRow - 1).Cells("tcme").Value.ToString.Trim)
            Command.Parameters.AddWithValue("@dosyaId", Split(txtField.Tag, "#")(0).Trim)
            Command.Parameters.AddWithValue("@kisiNo", Split(txtField.Tag, "#")(1).Trim)
            Dim r As Object = Command.ExecuteNonQuery
            If Err.Number = 0 Then
                ListObject.Rows(m_SelectedRow - 1).Cells("belgetelefon").Value = t
            Else
                Dim Mesaj As Object = ""
                WriteLog(Err, Mesaj & IIf(Mesaj <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(Mesaj <> "", ")", ""), "")
            End If

        End If
    End Sub

End Class
