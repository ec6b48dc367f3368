' Lays out the row panels of this list control and keeps their number in step with the bound grid
' data. InitMeasure walks every data row and measures the texts each row shows to get three shared
' column widths (W1, W2, W3) and a height for each row. It then stacks the panels top to bottom
' and gives them all the widest combined width. The Rows setter creates or disposes panels, wires
' their events, clamps the selection and then calls InitMeasure and ReDraw. ListRow is indexed
' from 1 while ListObject.Rows is indexed from 0, hence every R - 1.
Imports System.Drawing.Drawing2D, System.ComponentModel
Partial Public Class TarafList
    Inherits System.Windows.Forms.UserControl

#Region "Click Row Data and Initialize Measure Panel"
    ''' <summary>
    ''' Recomputes all widths from zero on each call, so columns can shrink when long values leave
    ''' the data. Under On Error Resume Next, a failing statement is skipped and measuring carries
    ''' on with the next one.
    ''' </summary>
    Private Sub InitMeasure()
        On Error Resume Next
        Dim YaziFont As Font, YaziBoldFont As Font
        YaziBoldFont = New Font(Font.Name, Font.Size, FontStyle.Bold)
        YaziFont = New Font(Font.Name, Font.Size, FontStyle.Regular)
        W1 = 0
        W2 = 0
        W3 = 0
        Dim ListWidth, RowLowerTop, H1, RowHeight As Object
        ListWidth = 0
        RowLowerTop = 0
        RowLowerTop = IIf(m_Rows > 0, ListRow(1).Top, 1)
        ' And binds tighter than Or, so stacking restarts at 1 when the bar is hidden, or when it
        ' is visible and scrolled to its minimum. Otherwise it continues from the first panel's
        ' current top, which carries the scroll offset.
        If Me.VerticalScroll.Visible And Me.VerticalScroll.Value <= Me.VerticalScroll.Minimum Or Me.VerticalScroll.Visible = False Then RowLowerTop = 1
        For R As Long = 1 To m_Rows
            Dim ParseText As String = ""
            ListRow(R).Left = 1
            ListRow(R).Top = RowLowerTop
            ListRow(R).Visible = True
            'Set Var Row Back Color
            If R = SelectedRow Then
                ListRow(R).BackColor = SelectedColor
            Else
                ListRow(R).BackColor = BackColor
            End If
            ListRow(R).Tag = ""
            Dim adi, soyadi, baba, anne, telefonYeni, telefon, adres, adresYeni As String
            adi = ListObject.Rows(R - 1).Cells.Item("adi").Value.ToString.Trim
            soyadi = ListObject.Rows(R - 1).Cells.Item("soyadi").Value.ToString.Trim
            ' In demo mode a name keeps its first letter and is padded with dashes to one less
            ' than its length, so "Ahmet" (5 chars) becomes "A---".
            ParseText = "" : ParseText = IIf(ModeDemo, Strings.Left(adi, 1).PadRight(Strings.Len(adi) - 1, "-") & " " & Strings.Left(soyadi, 1).PadRight(Strings.Len(soyadi) - 1, "-"), adi & " " & soyadi)
            ' The full name is measured in bold and feeds W1, the first column.
            H1 = TextRenderer.MeasureText(ParseText, YaziBoldFont).Width + 0
            If H1 > W1 Then W1 = H1
            ParseText = "" : ParseText = ListObject.Rows(R - 1).Cells.Item("tarafSifati").Value.ToString.Trim
            H1 = TextRenderer.MeasureText(ParseText, YaziFont).Width + 0
            If H1 > W2 Then W2 = H1

            ParseText = "" : ParseText = IIf(ModeDemo, "Gizli", ListObject.Rows(R - 1).Cells.Item("tcNo").Value.ToString.Trim)
            H1 = TextRenderer.MeasureText(ParseText, YaziFont).Width + 0
            If H1 > W3 Then W3 = H1

            ' Empty parent names are replaced by their label text, so the column is still wide
            ' enough for the placeholder.
            baba = IIf(ListObject.Rows(R - 1).Cells.Item("baba").Value.ToString.Trim <> "", ListObject.Rows(R - 1).Cells.Item("baba").Value.ToString.Trim, "Baba Adı")
            anne = IIf(ListObject.Rows(R - 1).Cells.Item("ana").Value.ToString.Trim <> "", ListObject.Rows(R - 1).Cells.Item("ana").Value.ToString.Trim, "Ana Adı")
            Dim babaX, anneX As String
            babaX = "" : babaX = IIf(ModeDemo, Strings.Left(baba, 1).PadRight(Strings.Len(baba) - 1, "-"), (baba))
            anneX = "" : anneX = IIf(ModeDemo, Strings.Left(anne, 1).PadRight(Strings.Len(anne) - 1, "-"), (anne))
            ParseText = ""
            ParseText = babaX & " - " & anneX
            H1 = TextRenderer.MeasureText(ParseText, YaziFont).Width + 0
            If H1 > W1 Then W1 = H1

            ' babaX and anneX are reused here for birthplace and birth date, which widen the
            ' second column (W2).
            babaX = "" : babaX = IIf(ListObject.Rows(R - 1).Cells.Item("doğumyeri").Value.ToString.Trim <> "", ListObject.Rows(R - 1).Cells.Item("doğumyeri").Value.ToString.Trim, "Doğum Yeri")
            anneX = "" : anneX = IIf(ListObject.Rows(R - 1).Cells.Item("doğumtarihi").Value.ToString.Trim <> "", ListObject.Rows(R - 1).Cells.Item("doğumtarihi").Value.ToString.Trim, "Doğum Tarihi")
            ParseText = ""
            ParseText = babaX & " - " & anneX
            H1 = TextRenderer.MeasureText(ParseText, YaziFont).Width + 0
            If H1 > W2 Then W2 = H1

            Dim FrTxH As Object
            ' One text line in the row's font plus 3 pixels of spacing; every line-based height
            ' below is a multiple of this.
            FrTxH = TextRenderer.MeasureText("A", ListRow(R).Font).Height + 3
            RowHeight = 0
            If ListObject.Rows(R - 1).Cells.Item("telefon").Value.ToString.Trim <> "" Or ListObject.Rows(R - 1).Cells.Item("telefonyeni").Value.ToString.Trim <> "" Then
                telefonYeni = ""
                telefonYeni = ListObject.Rows(R - 1).Cells.Item("telefonyeni").Value.ToString.Trim
                telefon = ""
                telefon = ListObject.Rows(R - 1).Cells.Item("telefon").Value.ToString.Trim

                Dim XList() As String = Nothing
                ' The new phone value goes first, joined to the old one with the "<~>" separator
                ' before splitting. With telefonYeni "X" and an empty telefon, the split gives "X"
                ' and "", so the empty entry still adds a line of height.
                XList = Strings.Split(IIf(telefonYeni <> "", telefonYeni & "<~>", "") & telefon, "<~>", -1)
                If XList.Count * FrTxH > RowHeight Then RowHeight = XList.Count * FrTxH

                For i As Integer = XList.GetLowerBound(0) To XList.GetUpperBound(0)
                    If XList(i).Trim <> "" Then
                        Dim Et1, Et2 As String
                        ' An entry like "0532 111 22 33 [Ev]" splits into the number part Et2
                        ' "0532 111 22 33" and the label Et1 "Ev", with any leftover brackets
                        ' removed.
                        If InStr(1, XList(i), "[") > 0 Then
                            Et1 = ReplaceStr(ReplaceStr(Strings.Split(XList(i), "[")(1), "]", "", 1, -1, CompareMethod.Text), "[", "", 1, -1, CompareMethod.Text).Trim
                            Et2 = Strings.Split(XList(i), "[")(0).Trim
                        Else
                            Et1 = ""
                            Et2 = XList(i).Trim
                        End If

                        ParseText = ""
                        ' Keeps only the digits 0 to 9, so spaces, dashes and parentheses are
                        ' dropped before grouping.
                        For k As Integer = 1 To Len(Et2)
                            If Mid(Et2, k, 1) = "0" Or Mid(Et2, k, 1) = "1" Or Mid(Et2, k, 1) = "2" Or Mid(Et2, k, 1) = "3" Or Mid(Et2, k, 1) = "4" Or Mid(Et2, k, 1) = "5" Or Mid(Et2, k, 1) = "6" Or Mid(Et2, k, 1) = "7" Or Mid(Et2, k, 1) = "8" Or Mid(Et2, k, 1) = "9" Then
                                ParseText &= Mid(Et2, k, 1)
                            End If
                        Next k
                        ' Seven digits become "123 4567". Eight to ten digits are grouped 3-3-4
                        ' from the left, so "5321112233" becomes "532 111 2233" and "12345678"
                        ' becomes "123 456 78". Fewer than seven digits are left ungrouped.
                        If Len(ParseText) = 7 Then
                            ParseText = Mid(ParseText, 1, 3) & " " & Mid(ParseText, 4, 4)
                        ElseIf Len(ParseText) > 7 And Len(ParseText) <= 10 Then
                            ParseText = Mid(ParseText, 1, 3) & " " & Mid(ParseText, 4, 3) & " " & Mid(ParseText, 7, 4)
                        ElseIf Len(ParseText) > 10 Then
                            ' Longer numbers keep only their last ten digits: "05321112233" (11
                            ' digits) starts at position 2 and gives "532 111 2233".
                            ParseText = Mid(ParseText, Len(ParseText) - 9, 3) & " " & Mid(ParseText, Len(ParseText) - 9 + 3, 3) & " " & Mid(ParseText, Len(ParseText) - 9 + 6, 4)
                        End If

                        ' The formatted number plus its bracketed label is measured into W1. In
                        ' demo mode only the fixed "Gizli" text is measured.
                        ParseText = IIf(ModeDemo, "Gizli", ParseText & IIf(Et1 <> "", " [" & Et1 & "]", ""))
                        H1 = TextRenderer.MeasureText(ParseText, YaziFont).Width + 0
                        If H1 > W1 Then W1 = H1
                    End If
                Next i

            End If
            If ListObject.Rows(R - 1).Cells.Item("adres").Value.ToString.Trim <> "" Or ListObject.Rows(R - 1).Cells.Item("adresyeni").Value.ToString.Trim <> "" Then
                adresYeni = ""
                adresYeni = ListObject.Rows(R - 1).Cells.Item("adresyeni").Value.ToString.Trim
                adres = ""
                adres = ListObject.Rows(R - 1).Cells.Item("adres").Value.ToString.Trim

                Dim XList() As String = Nothing
                ' Addresses are joined the same way as phones. Each entry holds two parts split on
                ' "<#>": the first widens the second column (W2) and the second widens the third
                ' (W3).
                XList = Strings.Split(IIf(adresYeni <> "", adresYeni & "<~>", "") & (adres), "<~>", -1)
                ' The row height follows the longer of the phone list and the address list, not
                ' their sum.
                If XList.Count * FrTxH > RowHeight Then RowHeight = XList.Count * FrTxH

                For j As Integer = XList.GetLowerBound(0) To XList.GetUpperBound(0)
                    If XList(j).Trim <> "" Then
                        H1 = TextRenderer.MeasureText(Strings.Split(XList(j), "<#>")(0).Trim, YaziFont).Width + 0
                        If H1 > W2 Then W2 = H1
                        H1 = TextRenderer.MeasureText(IIf(ModeDemo, "Gizli Adres Bilgisi", Strings.Split(XList(j), "<#>")(1).Trim), YaziFont).Width + 0
                        If H1 > W3 Then W3 = H1
                    End If
                Next j
            End If

            ' Each of the four optional fields that is filled in adds one more line plus 4 pixels.
            If ListObject.Rows(R - 1).Cells.Item("vasi").Value.ToString.Trim <> "" Then RowHeight = RowHeight + FrTxH + 4
            If ListObject.Rows(R - 1).Cells.Item("cezaevi").Value.ToString.Trim <> "" Then RowHeight = RowHeight + FrTxH + 4
            If ListObject.Rows(R - 1).Cells.Item("temsilci").Value.ToString.Trim <> "" Then RowHeight = RowHeight + FrTxH + 4
            If ListObject.Rows(R - 1).Cells.Item("vekil").Value.ToString.Trim <> "" Then RowHeight = RowHeight + FrTxH + 4

            ' An empty row gets 40 pixels; otherwise 50 pixels of padding are added. For example,
            ' two phone lines at 18 px (36) plus a vekil line (22) give 58, and 58 + 50 = 108.
            If RowHeight <= 2 Then
                RowHeight = 40
            Else
                RowHeight = RowHeight + 50
            End If
            If RowHeight < 40 Then RowHeight = 40

            ' W1 to W3 only grow across the loop, so this running total ends at the widest layout,
            ' plus 40 pixels of margin.
            If (W1 + W2 + W3 + 40) > ListWidth Then ListWidth = W1 + W2 + W3 + 40

            ListRow(R).Left = 1
            ListRow(R).Top = RowLowerTop
            ListRow(R).Height = RowHeight
            ' Each row starts 2 pixels below the bottom of the previous row.
            RowLowerTop = RowLowerTop + ListRow(R).Height + 2
        Next R
        ' Widths are set in a second pass because the final ListWidth is known only after every
        ' row has been measured.
        For R As Long = 1 To m_Rows
            ListRow(R).Width = ListWidth
        Next R
        ' Both fonts were created by this method, so it disposes of them here.
        YaziBoldFont.Dispose()
        YaziFont.Dispose()
    End Sub
    Public Property Rows() As Long
        Get
            Return m_Rows
        End Get
        Set(NewRowCount As Long)
            On Error Resume Next
            Hover.Visible = False
            ' NoLoad is saved, held True while each editor is hidden and cleared, then put back.
            ' Code that reads NoLoad therefore sees the clearing as happening with the flag set.
            Dim PrevSelectedValue, MustRePost, PrevNoLoad As Object
            Dim R As Long
            PrevSelectedValue = m_SelectedRow
            PrevNoLoad = NoLoad
            NoLoad = True
            txtField.Visible = False
            txtField.Text = ""
            txtField.AccessibleDescription = txtField.Text
            NoLoad = PrevNoLoad
            PrevNoLoad = NoLoad
            NoLoad = True
            cmbField.Visible = False : cmbField.Text = "" : cmbField.AccessibleDescription = cmbField.Text
            NoLoad = PrevNoLoad

            MustRePost = False
            ' Keeps the selection in range: zero or negative becomes 1, and a value past the new
            ' count becomes that count. MustRePost records that listeners must hear about the
            ' change.
            If m_SelectedRow <= 0 Then
                MustRePost = True
                m_SelectedRow = 1
            ElseIf m_SelectedRow > NewRowCount Then
                MustRePost = True
                m_SelectedRow = NewRowCount
            End If

            ' When shrinking, surplus panels are removed from Controls and disposed before the
            ' array is trimmed, so no released panel stays on screen.
            If NewRowCount < m_Rows Then
                'Remove Invisible
                For R = NewRowCount + 1 To m_Rows
                    ListRow(R).Visible = False
                    Controls.Remove(ListRow(R))
                    ListRow(R).Dispose()
                    ListRow(R) = Nothing
                Next R
                ReDim Preserve ListRow(NewRowCount)
            ElseIf NewRowCount > m_Rows Then
                ' ReDim Preserve keeps the existing panels, and only the new empty slots receive
                ' fresh panels.
                ReDim Preserve ListRow(NewRowCount)
                For R = m_Rows + 1 To NewRowCount
                    If ListRow(R) Is Nothing Then
                        ListRow(R) = New Panel
                        With ListRow(R)
                            .Font = Font
                            .BackColor = BackColor
                            .ForeColor = ForeColor
                        End With
                        Controls.Add(ListRow(R))
                        AddHandler ListRow(R).MouseDown, AddressOf Row_MouseDown
                        AddHandler ListRow(R).MouseMove, AddressOf Row_MouseMove
                        AddHandler ListRow(R).MouseUp, AddressOf Row_MouseUp
                        AddHandler ListRow(R).Click, AddressOf Row_Click
                        ' Focus arriving on a panel is routed to the same handler as a mouse
                        ' click.
                        AddHandler ListRow(R).GotFocus, AddressOf Row_Click
                        AddHandler ListRow(R).DoubleClick, AddressOf Row_DoubleClick
                        AddHandler ListRow(R).MouseEnter, AddressOf Row_MouseEnter
                        AddHandler ListRow(R).MouseLeave, AddressOf Row_MouseLeave
                        AddHandler ListRow(R).PreviewKeyDown, AddressOf Me.TarafList_PreviewKeyDown
                        AddHandler ListRow(R).Paint, AddressOf Row_Paint

                    End If
                Next R
            End If

            'Display
            m_Rows = NewRowCount
            ' m_Rows must be updated first, because InitMeasure loops up to m_Rows.
            InitMeasure()
            If m_Rows > 0 Then
                ReDraw(0, False)
                ' The clamped selection is announced with the previous value as the old row.
                If CBool(MustRePost) = True Then
                    RaiseEvent SelectionChange(PrevSelectedValue, m_SelectedRow)
                End If
                ' One scroll step moves by the first row's height, and a page step moves by the
                ' control's visible height.
                Me.VerticalScroll.SmallChange = ListRow(1).Height
                Me.VerticalScroll.LargeChange = Me.Height
            End If
        End Set
    End Property
    Public Property SelectedRow() As Long
        Get
            Return m_SelectedRow
        End Get
        Set(NewSelectedRow As Long)
            On Error Resume Next
            ' Only positive values hide the editors, select the grid row and redraw. Zero or
            ' negative values skip all of this and are stored directly by the final line without
            ' an event.
            If NewSelectedRow > 0 Then
                Dim PrevNoLoad As Object
                PrevNoLoad = NoLoad
                NoLoad = True
                txtField.Visible = False : txtField.Text = "" : txtField.AccessibleDescription = txtField.Text
                NoLoad = PrevNoLoad
                PrevNoLoad = NoLoad
                NoLoad = True
                cmbField.Visible = False : cmbField.Text = "" : cmbField.AccessibleDescription = cmbField.Text
                NoLoad = PrevNoLoad

                ' The grid row is selected and scrolled into view before the no-change exit, so
                ' assigning the current row again still brings it into view.
                ListObject.Rows(NewSelectedRow - 1).Selected = True : EnsureVisible(NewSelectedRow)
                Dim PrevSelectedRow As Object
                PrevSelectedRow = m_SelectedRow
                If m_SelectedRow = NewSelectedRow Then Exit Property
                m_SelectedRow = NewSelectedRow
                ListRow(m_SelectedRow).BackColor = BackColor
                ReDraw(0, False)
                RaiseEvent SelectionChange(PrevSelectedRow, m_SelectedRow)
            End If
            m_SelectedRow = NewSelectedRow
        End Set
    End Property
    ''' <summary>
    ''' Exposes m_HoverRow for reading only and has no setter.
    ''' </summary>
    Public ReadOnly Property HoverRow() As Long
        Get
            Return m_HoverRow
        End Get
    End Property
#End Region
End Class
