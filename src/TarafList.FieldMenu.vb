' Event handlers for the party list control, letting a user edit a row's address through txtField
' and its role through cmbField, writing each change to the SQLite Taraf table and then mirroring
' it into the ListObject grid. Both editors depend on their Tag holding "#"-separated keys and on
' the 1-based m_SelectedRow or the grid's current selection. NoLoad suppresses the combo handler
' while the control changes the combo itself, and AccessibleDescription holds the role value last
' applied. Errors are swallowed by On Error Resume Next and detected through Err.Number after
' Err.Clear.
Imports System.Data.SQLite
Imports System.Drawing.Drawing2D
Imports System.Web
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ListView

Partial Public Class TarafList
    Inherits System.Windows.Forms.UserControl

    Public Delegate Sub HoverChangeEventHandler(lRow As Long)
    Public Delegate Sub RowClickEventHandler(lRow As Long)
    Public Delegate Sub RowDoubleClickEventHandler(lRow As Long)
    Public Delegate Sub RowMouseDownEventHandler(e As System.Windows.Forms.MouseEventArgs, lRow As Long)
    Public Delegate Sub RowMouseEnterEventHandler(lRow As Long)
    Public Delegate Sub RowMouseLeaveEventHandler(lRow As Long)
    Public Delegate Sub RowMouseMoveEventHandler(e As System.Windows.Forms.MouseEventArgs, lRow As Long)
    Public Delegate Sub RowMouseUpEventHandler(e As System.Windows.Forms.MouseEventArgs, lRow As Long)
    Public Delegate Sub SelectionChangeEventHandler(OldRow As Long, lRow As Long)

    Private Sub Mn_Adres_Click(sender As Object, e As EventArgs) Handles Mn_Adres.Click
        On Error Resume Next
        Dim ts
        ' Before comparing or storing, the " [Dosyada]" and " [Eklenen]" markers are stripped and
        ' the text trimmed, so "Ankara Cad. 5 [Eklenen]" becomes "Ankara Cad. 5".
        ts = ReplaceStr(ReplaceStr(txtField.Text, " [Dosyada]", "", 1, -1, vbTextCompare), " [Eklenen]", "", 1, -1, vbTextCompare).Trim
        ' m_SelectedRow is 1-based, hence the -1, and the database is written only when the
        ' address actually differs.
        If ListObject.Rows(m_SelectedRow - 1).Cells("belgeadres").Value <> ts Then
            Err.Clear()
            Dim FieldCommand As New SQLiteCommand
            With FieldCommand
                .Connection = Connection
                .CommandType = CommandType.Text
                .CommandText = "update Taraf set belgeadres=@belgeadres where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                .Parameters.AddWithValue("@belgeadres", ts)
                .Parameters.AddWithValue("@tcme", (ListObject.Rows(m_SelectedRow - 1).Cells("tcme").Value.ToString).Trim)
                ' txtField.Tag is "dosyaId#guncelKisiKurumNo", so a tag of "12#345" yields 12 here
                ' and 345 below.
                .Parameters.AddWithValue("@dosyaId", Split(txtField.Tag, "#")(0).Trim)
                .Parameters.AddWithValue("@guncelKisiKurumNo", Split(txtField.Tag, "#")(1).Trim)
                Dim rv = .ExecuteNonQuery
            End With
            FieldCommand.Dispose()
            ' The grid cell is updated only when nothing has failed since Err.Clear, which keeps
            ' the grid matching the stored value.
            If Err.Number = 0 Then
                ListObject.Rows(m_SelectedRow - 1).Cells("belgeadres").Value = ts
            Else
                Dim rv = ""
                ' rv is empty, so both IIf branches add nothing and the log label is just the
                ' method name.
                WriteLog(Err, rv & IIf(rv <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(rv <> "", ")", ""), "")
            End If
        End If
    End Sub
    Private Sub cmbField_MouseEnter(sender As Object, e As EventArgs) Handles cmbField.MouseEnter
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Hover.SendToBack()
        ' The hover frame is 1 pixel larger on every side than the hovered row, so a row at Left
        ' 10 and Width 200 gives a frame at Left 9 and Width 202.
        Hover.Left = ListRow(m_HoverRow).Left - 1
        Hover.Top = ListRow(m_HoverRow).Top - 1
        Hover.Width = ListRow(m_HoverRow).Width + 2
        Hover.Height = ListRow(m_HoverRow).Height + 2
        Hover.Visible = True
        ReDraw(0, False)
    End Sub

    Private Sub cmbField_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbField.SelectedIndexChanged
        On Error Resume Next
        If NoLoad Then Exit Sub

        ' If the text still equals the last applied role, nothing is written and the combo is only
        ' hidden below.
        If cmbField.AccessibleDescription = cmbField.Text Then
        Else
            Dim dosyaId = Split(cmbField.Tag, "#")(0).Trim
            Dim guncelKisiKurumNo = Split(cmbField.Tag, "#")(1).Trim
            Dim tarafsifati = Split(cmbField.Tag, "#")(2).Trim
            ' cmbField.Tag is "dosyaId#guncelKisiKurumNo#tarafsifati", and the update runs only
            ' when all three parts are non-empty.
            If dosyaId <> "" And guncelKisiKurumNo <> "" And tarafsifati <> "" Then
                If MsgBox(ListObject.SelectedRows(0).Cells("kisiKurumAdi").Value & " taraf sıfatını değiştirmek istediğinizden emin misiniz?", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Elreto Uzlaştırmacı Yazılımı") = vbYes Then
                    Command = New SQLiteCommand
                    With Command
                        .Connection = Connection
                        .CommandType = CommandType.Text
                    End With
                    cmbField.Text = ReplaceStr(cmbField.Text, "'", "", 1, -1, vbTextCompare)
                    ' The row is matched by dosyaId and guncelKisiKurumNo only, not by tcme.
                    Command.CommandText = "update Taraf set tarafSifati=@tarafSifati where dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                    ' This expression is repeated for the grid cell below, so the grid and the
                    ' database receive the same uppercased, trimmed text.
                    Command.Parameters.AddWithValue("@tarafSifati", UpperText(ReplaceStr(cmbField.Text, "tarafSifati", "", 1, -1, vbTextCompare), False).Trim)
                    Command.Parameters.AddWithValue("@dosyaId", dosyaId)
                    Command.Parameters.AddWithValue("@guncelKisiKurumNo", guncelKisiKurumNo)

                    Err.Clear()
                    Command.ExecuteNonQuery()
                    If Err.Number = 0 Then
                        ListObject.SelectedRows(0).Cells("tarafSifati").Value = UpperText(ReplaceStr(cmbField.Text, "tarafSifati", "", 1, -1, vbTextCompare), False).Trim
                        ReDraw(0, True)
                        cmbField.AccessibleDescription = cmbField.Text
                        ReDraw(ListObject.SelectedRows(0).Index + 1, False)
                    Else
                        Dim rv = ""
                        WriteLog(Err, rv & IIf(rv <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(rv <> "", ")", ""), "")
                    End If
                End If
            End If
        End If

        ' NoLoad is raised while the combo is hidden and cleared, so the text change does not
        ' re-enter this handler's update logic; its previous value is then restored.
        Dim x As Object = NoLoad
        NoLoad = True
        cmbField.Visible = False
        cmbField.Text = ""
        cmbField.AccessibleDescription = cmbField.Text
        NoLoad = x
    End Sub
    Private Sub TarafList_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' These are the fixed role choices that the combo offers for tarafSifati.
        cmbField.Items.AddRange(New Object() {"DAVACI", "DAVALI", "KANUNİ TEMSİLCİ", "KATILAN", "MAĞDUR", "MALEN SORUMLU", "MÜŞTEKİ", "MÜŞTEKİ/ŞÜPHELİ", "SANIK", "SUÇA SÜRÜKLENEN ÇOCUK", "SUÇTAN ZARAR GÖREN", "ŞÜPHELİ", "ŞÜPHELİ/MÜŞTEKİ", "VASİ", "VEKİL", "VELİ", "YASAL DANIŞMAN"})
    End Sub
End Class
