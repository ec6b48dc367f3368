' Keeps a row-based list control's scroll position and row colors in step with its rows.
' EnsureVisible hides and clears the inline text and combo editors, then scrolls vertically so the
' requested row fits inside the control. ReDraw shows rows and colors those overlapping the
' visible height, highlighting the selected one. Both exit while m_Suspend is set and ignore
' errors.
Partial Public Class TarafList
    Inherits System.Windows.Forms.UserControl

    Public Sub EnsureVisible(ByVal lRow As Long)
        On Error Resume Next
        If m_Suspend Then
            Exit Sub
        End If

        Dim oldValue As Object

        ' NoLoad is raised while each editor is cleared, then restored, so callers keep their own
        ' setting.
        oldValue = NoLoad
        NoLoad = True
        txtField.Visible = False
        txtField.Text = ""
        txtField.AccessibleDescription = txtField.Text
        NoLoad = oldValue

        oldValue = NoLoad
        NoLoad = True
        cmbField.Visible = False
        cmbField.Text = ""
        cmbField.AccessibleDescription = cmbField.Text
        NoLoad = oldValue

        If VerticalScroll.Visible Then
            ' Bottom margin is the horizontal bar's height when shown, plus 3 pixels.
            Dim lBorder = IIf(HorizontalScroll.Visible, SystemInformation.HorizontalScrollBarHeight, 0) + 3
            If ListRow(lRow).Top < 0 Then
                Dim temp As Object
                temp = VerticalScroll.Value + ListRow(lRow).Top
                VerticalScroll.Value = IIf(temp < VerticalScroll.Minimum, VerticalScroll.Minimum, temp)
            ElseIf ListRow(lRow).Bottom > Me.Height - lBorder Then
                Dim temp As Object
                ' Scrolls just enough to put the row's bottom lBorder above the control's bottom;
                ' e.g. Value 100, Top 380, Height 400, row height 20, lBorder 3 gives 103.
                temp = VerticalScroll.Value + ListRow(lRow).Top - Me.Height + ListRow(lRow).Height + lBorder
                VerticalScroll.Value = IIf(temp > VerticalScroll.Maximum, VerticalScroll.Maximum, temp)
            End If

            AdjustFormScrollbars(True)
        End If
    End Sub

    Public Sub ReDraw(Optional ByVal lRow As Long = 0, Optional ByVal ReCalculate As Boolean = False)
        On Error Resume Next
        If m_Suspend Then
            Exit Sub
        End If

        If ReCalculate Then
            InitMeasure()
        End If

        ' lRow of 0 or less walks rows 1 to m_Rows; a positive lRow handles only that row.
        For i = IIf(lRow <= 0, 1, lRow) To IIf(lRow <= 0, m_Rows, lRow)
            ListRow(i).Visible = True
            If ListRow(i).Bottom > 0 And ListRow(i).Top < Me.Height Then
                If i = m_SelectedRow Then
                    ' ListObject rows are zero-based while ListRow is one-based, hence i - 1.
                    ListObject.Rows(i - 1).Selected = True
                    ListRow(i).BackColor = SelectedColor
                    If lRow > 0 Then ListRow(i).Refresh()
                Else
                    ListRow(i).BackColor = BackColor
                End If
            End If
        Next
    End Sub

End Class
