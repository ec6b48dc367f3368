' Shows the rows held by ListObject as a vertical stack of owner-drawn Panel cards inside a
' scrolling control, one card per row, with a card's index in ListRow equal to its 1-based row
' number. Assigning DataSource, or the data-source-changed routine, sets Rows, which creates,
' disposes and lays out the cards and wires their mouse, key and paint events back to this class.
' Selection goes through SelectedRow, which moves ListObject's DataSource.Position, scrolls the
' card into view with EnsureVisible and repaints through ReDraw. Background images from
' picRowSelect, picRowHover and picRowNormal mark the selected card and the cards whose
' dosyaDurumu reads AÇIK. Row_Paint draws each card's cells as text columns, and the Hover panel
' is a gradient frame placed behind the card under the mouse. m_Suspend is raised during bulk
' changes and makes drawing, scrolling and the card handlers return early until it is cleared.
Imports System.ComponentModel
Imports System.Data.SQLite

Public Class DosyaList

    ''' <summary>
    ''' One balloon tooltip is shared by all cards; each card's text is set through RowToolTip.
    ''' </summary>
    Private MyToolTip As New ToolTip With {.IsBalloon = True}
    ''' <summary>
    ''' Cards are indexed by row number from 1 and slot 0 is left Nothing, so Array.IndexOf on a
    ''' card gives its row number directly and gives -1 for a panel not in the list.
    ''' </summary>
    Private ListRow() As Panel
    Private OldVValue, OldHValue As Long
    ''' <summary>
    ''' Row numbers in these events are 1-based card indexes. SelectionChange passes the previous
    ''' selection first, and that value is 0 when nothing was selected.
    ''' </summary>
    Public Event SelectionChange(ByVal OldRow As Long, ByVal lRow As Long)
    Public Event HoverChange(ByVal lRow As Long)
    Public Event RowClick(ByVal lRow As Long)
    Public Event RowDoubleClick(ByVal lRow As Long)
    Public Event RowMouseEnter(ByVal lRow As Long)
    Public Event RowMouseLeave(ByVal lRow As Long)
    ''' <summary>
    ''' The handlers pass on the card's own MouseEventArgs, so the coordinates are relative to the
    ''' card, not to this control.
    ''' </summary>
    Public Event RowMouseDown(ByVal e As MouseEventArgs, ByVal lRow As Long)
    Public Event RowMouseMove(ByVal e As MouseEventArgs, ByVal lRow As Long)
    Public Event RowMouseUp(ByVal e As MouseEventArgs, ByVal lRow As Long)
    Private m_Connection As SQLiteConnection
    ''' <summary>
    ''' While True, ReDraw, EnsureVisible and the card handlers return at once; the Rows setter
    ''' still lays out the cards and sets their images.
    ''' </summary>
    Private m_Suspend As Boolean = False
    ''' <summary>
    ''' Selected row number, 1-based; 0 means no selection.
    ''' </summary>
    Private m_SelectedRow As Long = 0
    ''' <summary>
    ''' Row under the mouse, or 0 when the pointer is on no card.
    ''' </summary>
    Private m_HoverRow As Long = 0
    ''' <summary>
    ''' Number of live cards; the loops in the Rows setter read it as the old count before it is
    ''' updated.
    ''' </summary>
    Private m_Rows As Long = 0
    Private m_Row As Panel = Nothing

    Public ReadOnly Property VerticalScrollBar() As VScrollProperties
        Get
            Return VerticalScroll
        End Get
    End Property

    Public ReadOnly Property HorizontalScrollBar() As HScrollProperties
        Get
            Return HorizontalScroll
        End Get
    End Property

    ''' <summary>
    ''' Default indexer, so lst(3) is the card for row 3; index 0 returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Row(ByVal lRow As Long) As Panel
        Get
            Return ListRow(lRow)
        End Get
    End Property

    Public Property Suspend() As Boolean
        Get
            Return m_Suspend
        End Get
        Set(ByVal vNewValue As Boolean)
            ' Clearing the flag repaints every card, so a caller can make several changes with
            ' Suspend = True and pay for one full ReDraw at the end.
            On Error Resume Next
            m_Suspend = vNewValue

            If Not m_Suspend Then
                ReDraw()
            End If
        End Set
    End Property

    Public Property RowToolTip(ByVal lRow As Long) As String
        Get
            Return MyToolTip.GetToolTip(ListRow(lRow))
        End Get
        Set(ByVal NewValue As String)
            ' Under On Error Resume Next, a row number with no card makes the setter do nothing
            ' instead of throwing.
            On Error Resume Next
            MyToolTip.SetToolTip(ListRow(lRow), NewValue)
        End Set
    End Property

    Public Property Connection() As SQLiteConnection
        Get
            Return m_Connection
        End Get
        Set(ByVal vNewValue As SQLiteConnection)
            On Error Resume Next

            m_Connection = vNewValue
        End Set
    End Property

    Public Property DataSource() As Object
        Get
            Return ListObject.DataSource
        End Get
        Set(ByVal vNewValue As Object)
            On Error Resume Next
            ' The hover frame is hidden first because the card it framed may be removed. Rows is
            ' then set with the flag raised, so EnsureVisible and ReDraw inside it are skipped.
            ' The flag is cleared directly instead of through Suspend, so no extra full ReDraw
            ' runs; the Rows setter has already given every card its image.
            Hover.Visible = False
            ListObject.DataSource = vNewValue
            m_Suspend = True
            Rows = ListObject.Rows.Count
            m_Suspend = False
        End Set
    End Property

    Public Property SelectedRow() As Long
        Get
            Return m_SelectedRow
        End Get
        Set(ByVal vNewValue As Long)
            On Error Resume Next

            ' DataSource.Position is 0-based, so row 1 maps to position 0. The position and the
            ' grid selection are applied even when the row number does not change.
            ListObject.DataSource.Position = vNewValue - 1
            ListObject.Rows(ListObject.DataSource.Position).Selected = True

            Dim OldValue As Object = m_SelectedRow

            If m_SelectedRow <> vNewValue Then
                m_SelectedRow = vNewValue

                ' The new selection first gets its status image, picRowHover for AÇIK and
                ' picRowNormal otherwise; the ReDraw below swaps it to picRowSelect when the card
                ' lies in the visible area.
                Dim varValue As Object = UCase(ListObject.Rows(m_SelectedRow - 1).Cells("dosyaDurumu").Value.ToString())
                If varValue.ToString().Trim() = "AÇIK" Then
                    ListRow(m_SelectedRow).BackgroundImage = picRowHover.BackgroundImage
                Else
                    ListRow(m_SelectedRow).BackgroundImage = picRowNormal.BackgroundImage
                End If

                ' EnsureVisible has to scroll before ReDraw, because ReDraw only updates cards
                ' that overlap the client area after scrolling.
                EnsureVisible(m_SelectedRow)
                ReDraw()

                ' OldValue was captured before m_SelectedRow changed, so handlers receive the
                ' previous row number and the new one.
                RaiseEvent SelectionChange(OldValue, m_SelectedRow)
            End If

        End Set
    End Property

    Public ReadOnly Property HoverRow() As Long
        Get
            Return m_HoverRow
        End Get
    End Property

    Public Property Rows() As Long
        Get
            Return m_Rows
        End Get
        Set(ByVal vNewValue As Long)
            ' Resizes the card list to vNewValue cards and lays all of them out again. ListObject
            ' must already hold at least vNewValue rows, because each card's image is chosen from
            ' its dosyaDurumu cell.
            On Error Resume Next
            Hover.Visible = False

            Dim MustRePost As Object = False
            Dim PrevSelectedValue As Object = m_SelectedRow

            ' Clamps the selection into 1..vNewValue; MustRePost makes the setter raise
            ' SelectionChange afterwards, because the selection moved without going through
            ' SelectedRow.
            If m_SelectedRow <= 0 Then
                MustRePost = True
                m_SelectedRow = 1
            ElseIf m_SelectedRow > vNewValue Then
                MustRePost = True
                m_SelectedRow = vNewValue
            End If

            ' When shrinking, the surplus cards are hidden, removed from Controls and disposed
            ' before the array is cut down, so no detached panel stays on screen.
            If vNewValue < m_Rows Then
                For i As Long = vNewValue + 1 To m_Rows
                    ListRow(i).Visible = False
                    Controls.Remove(ListRow(i))
                    ListRow(i).Dispose()
                    ListRow(i) = Nothing
                Next
                ReDim Preserve ListRow(vNewValue)
            ElseIf vNewValue > m_Rows Then
                ' When growing, each new slot gets a panel whose events all go to the shared
                ' handlers, and those handlers find the row with Array.IndexOf. GotFocus is routed
                ' to Row_Click, so a card that receives focus becomes the selection.
                ReDim Preserve ListRow(vNewValue)
                For i As Long = m_Rows + 1 To vNewValue
                    If ListRow(i) Is Nothing Then
                        ListRow(i) = New Panel
                        Controls.Add(ListRow(i))
                        AddHandler ListRow(i).Click, AddressOf Row_Click
                        AddHandler ListRow(i).GotFocus, AddressOf Row_Click
                        AddHandler ListRow(i).DoubleClick, AddressOf Row_DoubleClick
                        AddHandler ListRow(i).MouseEnter, AddressOf Row_MouseEnter
                        AddHandler ListRow(i).MouseLeave, AddressOf Row_MouseLeave
                        AddHandler ListRow(i).PreviewKeyDown, AddressOf DosyaList_PreviewKeyDown
                        AddHandler ListRow(i).Paint, AddressOf Row_Paint
                        AddHandler ListRow(i).MouseDown, AddressOf Row_MouseDown
                        AddHandler ListRow(i).MouseMove, AddressOf Row_MouseMove
                        AddHandler ListRow(i).MouseUp, AddressOf Row_MouseUp
                    End If
                Next
            End If

            ' Layout starts at the current top of card 1, which is negative when the list is
            ' scrolled down, so the scroll offset is kept. It starts at 1 when there are no cards,
            ' no vertical bar, or the bar sits at its minimum.
            Dim iTop As Object = IIf(m_Rows > 0, ListRow(1).Top, 1)

            If (VerticalScroll.Visible And VerticalScroll.Value <= VerticalScroll.Minimum) Or Not VerticalScroll.Visible Then iTop = 1
            ' Cards are stacked with a 2-pixel gap and sized to picRowNormal; with a 100-pixel row
            ' image they sit at 1, 103, 205 and so on.
            For i As Long = 1 To vNewValue
                ListRow(i).Left = 1
                ListRow(i).Top = iTop
                ListRow(i).Width = picRowNormal.Width
                ListRow(i).Height = picRowNormal.Height
                ListRow(i).Visible = True

                ' This loop sets an image on every card, visible or not, unlike ReDraw, which only
                ' touches cards in view.
                If i = SelectedRow Then
                    ListRow(i).BackgroundImage = picRowSelect.BackgroundImage
                Else
                    Dim varValue As Object = UCase(ListObject.Rows(i - 1).Cells("dosyaDurumu").Value.ToString())
                    If varValue.ToString().Trim() = "AÇIK" Then
                        ListRow(i).BackgroundImage = picRowHover.BackgroundImage
                    Else
                        ListRow(i).BackgroundImage = picRowNormal.BackgroundImage
                    End If
                End If

                iTop = iTop + ListRow(i).Height + 2
            Next

            ' m_Rows is updated only after layout, because the loops above need the old count.
            m_Rows = vNewValue

            If m_Rows > 0 Then
                ReDraw()

                If MustRePost = True Then
                    ' The position is set here because the clamped selection bypassed the
                    ' SelectedRow setter.
                    ListObject.DataSource.Position = m_SelectedRow - 1
                    RaiseEvent SelectionChange(PrevSelectedValue, m_SelectedRow)
                End If

                ' A small scroll step moves exactly one card plus its gap, and a large step moves
                ' by the control's height.
                VerticalScroll.SmallChange = ListRow(1).Height + 2
                VerticalScroll.LargeChange = Height
            End If

        End Set
    End Property

    ''' <summary>
    ''' Scrolls by the smallest amount that brings a card fully into view. Card Top values are
    ''' relative to the visible area, so a negative Top means the card lies above it.
    ''' </summary>
    Public Sub EnsureVisible(ByVal lRow As Long)
        On Error Resume Next

        If m_Suspend Then Exit Sub
        If VerticalScroll.Visible Then
            Dim iValue As Object
            ' lBorder keeps the card clear of the horizontal scroll bar when one is shown, plus 3
            ' pixels.
            Dim lBorder = IIf(HorizontalScroll.Visible, SystemInformation.HorizontalScrollBarHeight, 0) + 3
            If ListRow(lRow).Top < 0 Then
                iValue = VerticalScroll.Value + ListRow(lRow).Top
                VerticalScroll.Value = IIf(iValue < VerticalScroll.Minimum, VerticalScroll.Minimum, iValue)
            ElseIf ListRow(lRow).Bottom > Height - lBorder Then
                ' Example: with Height 400 and no horizontal bar, lBorder is 3. A card with Top
                ' 350 and Height 100 has Bottom 450 > 397, so Value grows by 350 - 400 + 100 + 3 =
                ' 53, capped at Maximum.
                iValue = VerticalScroll.Value + (ListRow(lRow).Top - Height) + ListRow(lRow).Height + lBorder
                VerticalScroll.Value = IIf(iValue > VerticalScroll.Maximum, VerticalScroll.Maximum, iValue)
            End If
            ' Refreshes the scroll bars after Value has been changed.
            AdjustFormScrollbars(True)
        End If
    End Sub

    ''' <summary>
    ''' With lRow 0 or less every card is processed, otherwise only lRow. Each card is made visible,
    ''' but only cards overlapping the client area (Bottom &gt; 0 and Top &lt; Height) get a new
    ''' background image; cards off screen keep the image they had.
    ''' </summary>
    Public Sub ReDraw(Optional ByVal lRow As Long = 0)
        On Error Resume Next

        If m_Suspend Then Exit Sub

        For i As Object = IIf(lRow <= 0, 1, lRow) To IIf(lRow <= 0, m_Rows, lRow)
            ListRow(i).Visible = True

            If ListRow(i).Bottom > 0 And ListRow(i).Top < Height Then
                If i = SelectedRow Then
                    ListRow(i).BackgroundImage = picRowSelect.BackgroundImage
                    ' Only a single-card call forces an immediate repaint of the selected card.
                    If lRow > 0 Then ListRow(i).Refresh()
                Else
                    Dim varValue As Object = UCase(ListObject.Rows(i - 1).Cells("dosyaDurumu").Value.ToString())
                    If varValue.ToString().Trim() = "AÇIK" Then
                        ListRow(i).BackgroundImage = picRowHover.BackgroundImage
                    Else
                        ListRow(i).BackgroundImage = picRowNormal.BackgroundImage
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds every card from scratch for new data. SelectedRow = 0 runs while suspended, so it
    ''' skips scrolling and redrawing. When the new data has rows, the Rows assignment then finds
    ''' selection 0, clamps it to 1 and raises SelectionChange.
    ''' </summary>
    Private Sub ListObject1_DataSourceChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        On Error Resume Next
        Hover.Visible = False
        m_Suspend = True

        SelectedRow = 0

        For i As Long = 1 To m_Rows
            Controls.Remove(ListRow(i))
            ListRow(i).Dispose()
            ListRow(i) = Nothing
        Next

        ' Position and grid selection are put on the first row to match the row-1 selection that
        ' the Rows setter makes.
        ListObject.DataSource.Position = 0
        ListObject.Rows(0).Selected = True

        ' The array is emptied and the count reset before Rows is set, so every card is created
        ' again from the new data.
        Erase ListRow
        m_Rows = 0

        Rows = ListObject.Rows.Count

        m_Suspend = False
    End Sub


    ''' <summary>
    ''' Draws one card's fields as text over its background image; card n reads row n - 1 of
    ''' ListObject. Both fonts are disposed at the end, and On Error Resume Next still reaches that
    ''' step if a cell lookup fails along the way.
    ''' </summary>
    Private Sub Row_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Dim Pnl As Panel = DirectCast(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)
        If Row > 0 Then
            With e.Graphics
                Dim gFontN, gFont As Object
                Dim varVal, strTarih As Object
                Dim sFormat As New TextFormatFlags()

                ' Built bold for the row number, then kept as gFontN when gFont is replaced by the
                ' regular style.
                gFont = New Font(ListRow(Row).Font.Name, ListRow(Row).Font.Size, FontStyle.Bold)

                '#Satır No
                sFormat = TextFormatFlags.ModifyString Or TextFormatFlags.Right Or TextFormatFlags.VerticalCenter
                ' The row number is right-aligned and vertically centred in a 32-pixel box at the
                ' card's left edge.
                TextRenderer.DrawText(e.Graphics, Row.ToString.Trim, gFont, New Rectangle(3, 3, 32, ListRow(Row).Height - 6), Color.DarkRed, sFormat)

                gFontN = gFont
                gFont = New Font(ListRow(Row).Font.Name, ListRow(Row).Font.Size, FontStyle.Regular)

                ' Single line with an end ellipsis for the field columns at x 132, 514 and 752.
                ' Each field has a fixed y of 9, 27, 44, 61 or 78 within its column.
                sFormat = TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine

                '#Birim
                varVal = ListObject.Rows(Row - 1).Cells("birimAdi").Value.ToString()
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFont, New Rectangle(132, 9, 300, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Esas No
                varVal = ListObject.Rows(Row - 1).Cells("esasNo").Value.ToString()
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFontN, New Rectangle(132, 27, 300, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Sorusturma No
                varVal = ListObject.Rows(Row - 1).Cells("sorusturmaNo").Value.ToString()
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFontN, New Rectangle(132, 44, 300, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If


                '#Mahkeme
                varVal = ListObject.Rows(Row - 1).Cells("mahkeme").Value.ToString()
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFont, New Rectangle(132, 61, 300, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If


                '#Mahkeme No
                varVal = ListObject.Rows(Row - 1).Cells("mahkemeNo").Value.ToString()
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFont, New Rectangle(132, 78, 300, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Açık Dosya
                Dim bytAcik As Object = False
                ' bytAcik records the open status for the deadline calculation below. An empty
                ' status draws nothing, and any other value draws KAPALI.
                varVal = UCase(ListObject.Rows(Row - 1).Cells("dosyaDurumu").Value.ToString())
                If varVal.ToString().Trim() = "AÇIK" Then
                    bytAcik = True
                    TextRenderer.DrawText(e.Graphics, "AÇIK", gFontN, New Rectangle(514, 9, 150, ListRow(Row).Height - 6), Color.IndianRed, sFormat)
                ElseIf varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, "KAPALI", gFontN, New Rectangle(514, 9, 150, ListRow(Row).Height - 6), Color.ForestGreen, sFormat)
                End If

                '#Uzlastirici Dosya No
                varVal = ListObject.Rows(Row - 1).Cells("uzlastirmaciDosyaDurumu").Value.ToString()
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFontN, New Rectangle(514, 27, 150, ListRow(Row).Height - 6), Color.CornflowerBlue, sFormat)
                End If

                '#Dosya Acilisi
                varVal = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ListObject.Rows(Row - 1).Cells("dosyaAcilisTarihi").Value.ToString(), "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim()
                varVal = IIf((varVal = "" Or varVal = "31123000" Or varVal = "31123000235959"), "", ReplaceStr(ListObject.Rows(Row - 1).Cells("dosyaAcilisTarihi").Value.ToString(), "/", ".", 1, -1, CompareMethod.Text))
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFont, New Rectangle(514, 44, 150, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Görevlendirme Tarihi
                varVal = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ListObject.Rows(Row - 1).Cells("gorevlendirmeTarihi").Value.ToString(), "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim()
                varVal = IIf((varVal = "" Or varVal = "31123000" Or varVal = "31123000235959"), "", ReplaceStr(ListObject.Rows(Row - 1).Cells("gorevlendirmeTarihi").Value.ToString(), "/", ".", 1, -1, CompareMethod.Text))
                ' strTarih keeps the displayed assignment date for the deadline sum below, and it
                ' is empty when the date was treated as blank.
                strTarih = varVal
                If varVal.ToString().Trim() <> "" Then TextRenderer.DrawText(e.Graphics, varVal, gFontN, New Rectangle(514, 61, 150, ListRow(Row).Height - 6), Color.DarkGreen, sFormat)

                '#Sarfiyat Karari
                varVal = ListObject.Rows(Row - 1).Cells("sarfKarari").Value.ToString()
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFont, New Rectangle(514, 78, 150, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Gorevlendirme Suresi
                Dim varVal1 As Object = ListObject.Rows(Row - 1).Cells("gorevlendirmeSuresi").Value.ToString()
                Dim varVal2 As Object = ListObject.Rows(Row - 1).Cells("ekSure").Value.ToString()
                Dim varGecen0 As Object = 0
                Dim varGecen1 As Object = ""
                ' Runs only for open files that have a duration. Days are counted with DateDiff
                ' from now to the assignment date plus gorevlendirmeSuresi plus ekSure. A negative
                ' result becomes a delay suffix; otherwise 1 is added. For example, DateDiff 5
                ' gives (Kalan: 6) and DateDiff -3 gives (Gecikme: 3). varGecen0 keeps the signed
                ' count used for the colour.
                If bytAcik = True And Val(varVal1) > 0 Then
                    varGecen1 = DateDiff(DateInterval.Day, Now, CDate(strTarih).AddDays(Val(varVal1) + Val(varVal2)))
                    If varGecen1 < 0 Then
                        varGecen0 = varGecen1
                        varGecen1 = " (Gecikme: " & Math.Abs(varGecen1).ToString & ")"
                    Else
                        varGecen1 += 1
                        varGecen0 = varGecen1
                        varGecen1 = " (Kalan: " & Math.Abs(varGecen1).ToString & ")"
                    End If
                End If
                If Val(varVal1) > 0 Then
                    ' The colour is red when the suffix contains gecikme, since the text compare
                    ' ignores case. It is dark orange when a suffix exists and fewer than 10 days
                    ' remain, and forest green otherwise, including when no suffix was built.
                    TextRenderer.DrawText(e.Graphics, varVal1 & varGecen1, gFontN, New Rectangle(752, 9, 150, ListRow(Row).Height - 6),
                                          IIf(InStr(1, varGecen1, "gecikme", CompareMethod.Text) <= 0, IIf(varGecen1 <> "" And varGecen0 < 10, Color.DarkOrange, Color.ForestGreen), Color.Red), sFormat)
                End If

                '#Ek Sure
                If Val(varVal2) > 0 Then
                    TextRenderer.DrawText(e.Graphics, varVal2, gFontN, New Rectangle(752, 27, 150, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Ek Sure Tarihi
                varVal = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ListObject.Rows(Row - 1).Cells("ekSureTarihi").Value.ToString(), "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim()
                varVal = IIf((varVal = "" Or varVal = "31123000" Or varVal = "31123000235959"), "", ReplaceStr(ListObject.Rows(Row - 1).Cells("ekSureTarihi").Value.ToString(), "/", ".", 1, -1, CompareMethod.Text))
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFontN, New Rectangle(752, 44, 150, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Rapor Tarihi
                varVal = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ListObject.Rows(Row - 1).Cells("raporTarihi").Value.ToString(), "/", ".", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text), ":", "", 1, -1, CompareMethod.Text), " ", "", 1, -1, CompareMethod.Text).Trim()
                varVal = IIf((varVal = "" Or varVal = "31123000" Or varVal = "31123000235959"), "", ReplaceStr(ListObject.Rows(Row - 1).Cells("raporTarihi").Value.ToString(), "/", ".", 1, -1, CompareMethod.Text))
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFontN, New Rectangle(752, 61, 150, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Rapor Sonuc
                varVal = ""
                ' raporSonuc holds an integer index into MainFrm.txtSonuç's Items, and the item at
                ' that index is drawn.
                varVal = MainFrm.txtSonuç.Items.Item(CInt(ListObject.Rows(Row - 1).Cells("raporSonuc").Value.ToString()))
                If varVal.ToString().Trim() <> "" Then
                    TextRenderer.DrawText(e.Graphics, varVal, gFontN, New Rectangle(752, 78, 150, ListRow(Row).Height - 6), Color.DarkRed, sFormat)
                End If

                '#Taraflar
                sFormat = TextFormatFlags.PathEllipsis Or TextFormatFlags.WordBreak
                varVal = ListObject.Rows(Row - 1).Cells("taraflar").Value.ToString()
                If varVal.ToString().Trim() <> "" Then
                    Dim taraflarText As Object = ""
                    ' Each CRLF-separated line must hold at least three comma-separated parts, so
                    ' Abc,Def,Ghi is drawn as Abc Def (Ghi). When ModeDemo is set, the first two
                    ' parts keep only their first letter, padded with dashes to the same length,
                    ' giving A-- D-- (Ghi).
                    If InStr(1, varVal, vbCrLf) > 0 Then
                        Dim varVal1D As String() = Nothing
                        varVal1D = Split(varVal, vbCrLf)
                        For Each Part As String In varVal1D
                            taraflarText = taraflarText & IIf(taraflarText <> "", vbCrLf, "") & IIf(ModeDemo, (Strings.Left(Split(Part, ",")(0), 1).PadRight(Len(Split(Part, ",")(0)), "-"c) & " " & Strings.Left(Split(Part, ",")(1), 1).PadRight(Len(Split(Part, ",")(1)), "-"c)),
                               Split(Part, ",")(0) & " " & Split(Part, ",")(1)) & " (" & Split(Part, ",")(2) & ")"
                        Next
                    Else
                        taraflarText = taraflarText & IIf(taraflarText <> "", vbCrLf, "") & IIf(ModeDemo, Strings.Left(Split(varVal, ",")(0), 1).PadRight(Len(Split(varVal, ",")(0)), "-"c) & " " & Strings.Left(Split(varVal, ",")(1), 1).PadRight(Len(Split(varVal, ",")(1)), "-"c), Split(varVal, ",")(0) & " " & Split(varVal, ",")(1)) & " (" & Split(varVal, ",")(2) & ")"
                    End If
                    varVal = taraflarText
                    TextRenderer.DrawText(e.Graphics, varVal, gFont, New Rectangle(914, 9, 232, ListRow(Row).Height - 6), Color.Black, sFormat)
                End If

                sFormat = TextFormatFlags.Default
                gFont.Dispose()
                gFont = Nothing
                gFontN.Dispose()
                gFontN = Nothing
            End With
        End If
    End Sub

    Private Sub Row_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error Resume Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' Forwards the move with the card's row number and leaves the selection as it is.
    ''' </summary>
    Private Sub Row_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Dim Pnl As Panel = DirectCast(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)
        If Row > 0 Then
            RaiseEvent RowMouseMove(e, Row)
        End If
    End Sub

    ''' <summary>
    ''' Selects the card before raising RowMouseUp, so handlers see the new SelectedRow. Focus and
    ''' Select then move input focus to the control so that arrow keys reach
    ''' DosyaList_PreviewKeyDown.
    ''' </summary>
    Private Sub Row_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Dim Pnl As Panel = DirectCast(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)
        If Row > 0 Then
            SelectedRow = Row
            RaiseEvent RowMouseUp(e, Row)
        End If
        Focus()
        [Select]()
    End Sub

    ''' <summary>
    ''' Also attached to each card's GotFocus, so the sender may be a card focused from the
    ''' keyboard; in both cases the card is selected and RowClick is raised.
    ''' </summary>
    Private Sub Row_Click(ByVal sender As System.Object,
ByVal e As System.EventArgs)
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Dim Pnl As Panel = DirectCast(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)
        If Row > 0 Then
            SelectedRow = Row
            RaiseEvent RowClick(SelectedRow)
        End If
        Focus()
        [Select]()
    End Sub

    ''' <summary>
    ''' Selects the card first, then raises RowDoubleClick with the selected row number.
    ''' </summary>
    Private Sub Row_DoubleClick(ByVal sender As System.Object,
ByVal e As System.EventArgs)
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Dim Pnl As Panel = DirectCast(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)
        If Row > 0 Then
            SelectedRow = Row
            RaiseEvent RowDoubleClick(SelectedRow)
        End If
        Focus()
        [Select]()
    End Sub

    ''' <summary>
    ''' Entering the card already hovered does nothing. Otherwise Hover is placed 1 pixel larger
    ''' than the card on every side and sent to the back of the z-order, so it shows as a gradient
    ''' frame around the card.
    ''' </summary>
    Private Sub Row_MouseEnter(ByVal sender As System.Object,
ByVal e As System.EventArgs)
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Dim Pnl As Panel = DirectCast(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)
        If Row > 0 Then
            If m_HoverRow = Row Then Exit Sub
            m_HoverRow = Row

            Hover.SendToBack()
            Hover.Left = ListRow(Row).Left - 1
            Hover.Top = ListRow(Row).Top - 1
            Hover.Width = ListRow(Row).Width + 2
            Hover.Height = ListRow(Row).Height + 2
            Hover.Visible = True

            ' HoverChange is raised before ReDraw, and RowMouseEnter after it.
            RaiseEvent HoverChange(m_HoverRow)
            ReDraw()
            RaiseEvent RowMouseEnter(m_HoverRow)
        End If
    End Sub

    Private Sub Row_MouseLeave(ByVal sender As System.Object,
ByVal e As System.EventArgs)
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Dim Pnl As Panel = DirectCast(sender, Panel)
        Dim Row As Integer = Array.IndexOf(ListRow, Pnl)
        ' RowMouseLeave gets the row being left before m_HoverRow is reset to 0, and HoverChange
        ' then reports 0, so re-entering the same card shows the frame again.
        If Row > 0 Then
            Hover.Visible = False
            RaiseEvent RowMouseLeave(m_HoverRow)
            m_HoverRow = 0
            RaiseEvent HoverChange(m_HoverRow)
            ReDraw()
        End If
    End Sub

    ''' <summary>
    ''' Handles arrow, Home and End keys for the control itself and, through the handler wired in
    ''' Rows, for each card. Movement is clamped to 1..m_Rows: with 5 rows and row 5 selected, Down
    ''' computes 6 &lt; 5 as false and stays on 5, and Up from row 1 stays on 1. Other keys leave
    ''' the selection untouched.
    ''' </summary>
    Private Sub DosyaList_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        On Error Resume Next
        If m_Suspend Then Exit Sub
        Dim Row As Object = 0

        Select Case e.KeyCode
            Case Keys.Down
                Row = IIf((SelectedRow + 1) < m_Rows, SelectedRow + 1, m_Rows)
            Case Keys.Up
                Row = IIf((SelectedRow - 1) > 1, SelectedRow - 1, 1)
            Case Keys.End
                Row = m_Rows
            Case Keys.Home
                Row = 1
            Case Else
                Exit Sub
        End Select

        SelectedRow = Row

        Focus()
        [Select]()
    End Sub

    ''' <summary>
    ''' Fills the frame with a vertical gradient from blue at the top to the control's BackColor at
    ''' the bottom, and disposes the brush after each paint.
    ''' </summary>
    Private Sub Hover_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Hover.Paint
        On Error Resume Next
        Dim Rectangle As New Rectangle(0, 0, Hover.Width, Hover.Height)
        Dim Brush As Brush = New System.Drawing.Drawing2D.LinearGradientBrush(Rectangle, Color.Blue, Me.BackColor, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        e.Graphics.FillRectangle(Brush, Rectangle)
        Brush.Dispose()
    End Sub

End Class
