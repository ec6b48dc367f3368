' Lets the user choose which address or phone number of a party row in TarafList goes on
' documents, and saves that choice to the Taraf table; it also handles the party context menu and
' the layout of the Genel panel. SeçAdres and SeçTel return a stored or single candidate directly,
' or they fill AdresList inside PanelAdresSeç and run a DoEvents loop until SelRow leaves 0. The
' list's double-click and keys, and Button1 and Button2, set SelRow to 1 to accept or -1 to
' cancel, and bCancel also breaks the loop. Both functions pause the timers with StopTimers and
' pass its result back to StartTimers on each exit path they reach. The right-click handler stamps
' the clicked row number onto the menu items before the menu opens.
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "Properties"

#End Region

#Region "TarafList"
    ''' <summary>
    ''' Double-click accepts the highlighted entry: setting SelRow to 1 ends the wait loop in
    ''' SeçAdres or SeçTel.
    ''' </summary>
    Private Sub AdresList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdresList.DoubleClick
        On Error Resume Next
        SelRow = 1
    End Sub

    ''' <summary>
    ''' Enter and Escape map to the same SelRow codes as Button1 (1) and Button2 (-1). Other keys
    ''' leave SelRow at 0, so the wait continues.
    ''' </summary>
    Private Sub AdresList_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles AdresList.PreviewKeyDown
        On Error Resume Next
        If e.KeyCode = Keys.Enter Then SelRow = 1
        If e.KeyCode = Keys.Escape Then SelRow = -1
    End Sub
    ''' <summary>
    ''' lRow is a 1-based TarafList row or, when above 100, a guncelKisiKurumNo value that is first
    ''' translated to its row. Returns "" when there is no address or the loop is cancelled through
    ''' bCancel, "CANCEL" when the user cancels the picker, and otherwise the address text.
    ''' </summary>
    Private Function SeçAdres(lRow As Long) As String
        On Error Resume Next
        Dim t = StopTimers()
        ' Values up to 100 are taken as row numbers and larger ones are searched for. For example,
        ' 2345 found in the third row becomes 3. If nothing matches, lRow is left unchanged.
        If lRow > 100 Then
            For r = 1 To TarafList.Rows
                If Val(TarafList.ListObject.Rows(r - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim) = lRow Then
                    lRow = r
                    Exit For
                End If
            Next
        End If
        SeçAdres = ""
        ' An address chosen earlier takes priority, so the picker is skipped.
        If TarafList.ListObject.Rows(lRow - 1).Cells("belgeadres").Value.ToString.Trim <> "" Then
            SeçAdres = TarafList.ListObject.Rows(lRow - 1).Cells("belgeadres").Value.ToString.Trim
        Else
            Dim adresYeni = ""
            adresYeni = TarafList.ListObject.Rows(lRow - 1).Cells("adresyeni").Value.ToString.Trim
            Dim adres = ""
            adres = TarafList.ListObject.Rows(lRow - 1).Cells("adres").Value.ToString.Trim
            ' Candidates are joined with "<~>" between entries, and each entry is
            ' "type<#>address". For example, adresyeni "T1<#>X" and adres "T2<#>Y" give
            ' "T1<#>X<~>T2<#>Y", which contains the separator and so opens the picker.
            Dim CtrSeç = $"{IIf(adresYeni <> "", $"{adresYeni}<~>", "")}{adres}".ToString
            If CtrSeç = "" Then StartTimers(t) : Exit Function
            ' With a single entry, only the part after "<#>" is returned, and this path does not
            ' store it in belgeadres.
            If InStr(CtrSeç, "<~>") <= 0 Then
                SeçAdres = Split(CtrSeç, "<#>")(1)
                StartTimers(t)
            Else

                Label6.Text = $"{TarafList.ListObject.Rows(lRow - 1).Cells("kisikurumAdi").Value.ToString.Trim} için kullanılmasını istediğiniz adresi seçiniz..."
                AdresList.Columns.Clear()
                AdresList.Columns.Add("Adres Türü").Width = 150
                AdresList.Columns.Add("Adres").Width = 400
                Dim Aa As Object
                ' Each "<~>" piece becomes one row: the type before "<#>" goes in the first column
                ' and the address after it goes in the second.
                Aa = Split(CtrSeç, "<~>")
                AdresList.Items.Clear()

                For Each a In Aa
                    ' A cancel during filling returns "" without showing the panel.
                    If bCancel Then StartTimers(t) : Exit Function
                    With AdresList.Items.Add(Split(a, "<#>")(0))
                        .SubItems.Add("").Text = Split(a, "<#>")(1)
                    End With
                Next
                ' The first entry is preselected so that accepting without a click still returns
                ' an entry, because the result is read from SelectedItems(0).
                AdresList.Items(0).Selected = True
                ' The height is derived from the upper bound of the split array (entry count minus
                ' one) and the measured size of one line of text in the list font. The panel is
                ' then centred on the form.
                PanelAdresSeç.Height = Aa.GetUpperBound(0) * TextRenderer.MeasureText("A", AdresList.Font)
                PanelAdresSeç.Left = Me.Width / 2 - PanelAdresSeç.Width / 2
                PanelAdresSeç.Top = Me.Height / 2 - PanelAdresSeç.Height / 2


                PanelAdresSeç.BringToFront()
                PanelAdresSeç.Visible = True

                AdresList.Select()
                AdresList.Focus()
                ' This second StopTimers result is discarded. The t captured at entry is what
                ' StartTimers restores afterwards.
                StopTimers()
                SelRow = 0
                ' Acts as a modal wait without a dialog: DoEvents keeps the form responsive so the
                ' list handlers or Button1/Button2 can change SelRow.
                While SelRow = 0
                    Application.DoEvents()
                    If bCancel Then Exit While
                End While
                If bCancel Then PanelAdresSeç.Visible = False : StartTimers(t) : Exit Function
                StartTimers(t)
                PanelAdresSeç.Visible = False
                If SelRow = -1 Then
                    SeçAdres = "CANCEL"
                    StartTimers(t) : Exit Function
                End If
                StartTimers(t)
                ' The markers " [Dosyada]" and " [Eklenen]" are removed case-insensitively before
                ' the address is compared and saved.
                SeçAdres = ReplaceStr(ReplaceStr(AdresList.SelectedItems(0).SubItems(1).Text.Trim, " [Dosyada]", "", 1, -1, CompareMethod.Text), " [Eklenen]", "", 1, -1, CompareMethod.Text).Trim
                ' Only a changed choice is written back, matched on tcme, dosyaId and
                ' guncelKisiKurumNo. Later calls then return the saved value from the first
                ' branch.
                If TarafList.ListObject.Rows(lRow - 1).Cells("belgeadres").Value.ToString <> SeçAdres Then
                    Err.Clear()
                    Using Command As New SQLiteCommand
                        Command.Connection = Connection
                        Command.CommandType = Data.CommandType.Text
                        Command.CommandText = "update Taraf set belgeadres=@belgeadres where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                        Command.Parameters.AddWithValue("@belgeadres", SeçAdres)
                        Command.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString.Trim)
                        Command.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString.Trim)
                        Command.Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(lRow - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim)
                        Command.ExecuteNonQuery()
                    End Using
                    ' Under On Error Resume Next, a failed ExecuteNonQuery falls through to here.
                    ' Err.Clear beforehand makes Err.Number reflect only the update, so the grid
                    ' cell changes only when the update succeeded.
                    If Err.Number = 0 Then
                        TarafList.ListObject.Rows(lRow - 1).Cells("belgeadres").Value = SeçAdres
                    Else
                        Dim ErrSoft = ""
                        ' ErrSoft is empty, so the context passed to WriteLog is just the method
                        ' name.
                        WriteLog(Err, ErrSoft & IIf(ErrSoft <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(ErrSoft <> "", ")", ""), "")
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Mirrors SeçAdres for phone numbers, with the same row lookup, "&lt;~&gt;" joining and return
    ''' codes. Entries have no "&lt;#&gt;" type part, so the picker has one column, and the choice
    ''' is stored in belgetelefon.
    ''' </summary>
    Private Function SeçTel(lRow As Long) As String
        On Error Resume Next
        Dim t = StopTimers()
        If lRow > 100 Then
            For r = 1 To TarafList.Rows
                If Val(TarafList.ListObject.Rows(r - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim) = lRow Then
                    lRow = r
                    Exit For
                End If
            Next
        End If
        SeçTel = ""
        If TarafList.ListObject.Rows(lRow - 1).Cells("belgetelefon").Value.ToString.Trim <> "" Then
            SeçTel = TarafList.ListObject.Rows(lRow - 1).Cells("belgetelefon").Value.ToString.Trim
        Else
            Dim telefonYeni = ""
            telefonYeni = TarafList.ListObject.Rows(lRow - 1).Cells("telefonyeni").Value.ToString.Trim
            Dim telefon = ""
            telefon = TarafList.ListObject.Rows(lRow - 1).Cells("telefon").Value.ToString.Trim
            Dim CtrSeç = $"{IIf(telefonYeni <> "", $"{telefonYeni}<~>", "")}{telefon}".ToString
            If CtrSeç = "" Then StartTimers(t) : Exit Function
            If InStr(CtrSeç, "<~>") <= 0 Then
                ' Unlike the address case, a single number is returned whole, with only the
                ' markers removed.
                SeçTel = ReplaceStr(ReplaceStr(CtrSeç, " [Dosyada]", "", 1, -1, CompareMethod.Text), " [Eklenen]", "", 1, -1, CompareMethod.Text).Trim
                StartTimers(t)
            Else

                Label6.Text = $"{TarafList.ListObject.Rows(lRow - 1).Cells("kisikurumAdi").Value.ToString.Trim} için kullanılmasını istediğiniz telefonu seçiniz..."
                AdresList.Columns.Clear()
                AdresList.Columns.Add("Telefon").Width = 150
                Dim Aa As Object
                Aa = Split(CtrSeç, "<~>")
                AdresList.Items.Clear()

                For Each a In Aa
                    If bCancel Then StartTimers(t) : Exit Function
                    ' Each entry is added whole as one item, so the accepted text is read from the
                    ' item itself, not from a subitem.
                    AdresList.Items.Add(a)
                Next
                AdresList.Items(0).Selected = True
                PanelAdresSeç.Height = Aa.GetUpperBound(0) * TextRenderer.MeasureText("A", AdresList.Font)
                PanelAdresSeç.Left = Me.Width / 2 - PanelAdresSeç.Width / 2
                PanelAdresSeç.Top = Me.Height / 2 - PanelAdresSeç.Height / 2

                PanelAdresSeç.Visible = True
                PanelAdresSeç.BringToFront()

                AdresList.Select()
                AdresList.Focus()
                StopTimers()
                SelRow = 0
                While SelRow = 0
                    Application.DoEvents()
                    If bCancel Then Exit While
                End While
                If bCancel Then PanelAdresSeç.Visible = False : StartTimers(t) : Exit Function
                StartTimers(t)
                PanelAdresSeç.Visible = False
                If SelRow = -1 Then
                    SeçTel = "CANCEL"
                    StartTimers(t) : Exit Function
                Else
                    StartTimers(t)
                    ' The markers are stripped here as well, so the saved value compares equal on
                    ' later calls.
                    SeçTel = ReplaceStr(ReplaceStr(AdresList.SelectedItems(0).Text, " [Dosyada]", "", 1, -1, CompareMethod.Text), " [Eklenen]", "", 1, -1, CompareMethod.Text).Trim
                    If TarafList.ListObject.Rows(lRow - 1).Cells("belgetelefon").Value.ToString <> SeçTel Then
                        Err.Clear()
                        Using Command As New SQLiteCommand
                            Command.Connection = Connection
                            Command.CommandType = Data.CommandType.Text
                            Command.CommandText = "update Taraf set belgetelefon=@belgetelefon where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@guncelKisiKurumNo"
                            Command.Parameters.AddWithValue("@belgetelefon", SeçTel)
                            Command.Parameters.AddWithValue("@tcme", TarafList.ListObject.Rows(lRow - 1).Cells("tcme").Value.ToString.Trim)
                            Command.Parameters.AddWithValue("@dosyaId", TarafList.ListObject.Rows(lRow - 1).Cells("dosyaId").Value.ToString.Trim)
                            Command.Parameters.AddWithValue("@guncelKisiKurumNo", TarafList.ListObject.Rows(lRow - 1).Cells("guncelKisiKurumNo").Value.ToString.Trim)
                            Command.ExecuteNonQuery()
                        End Using
                        If Err.Number = 0 Then
                            TarafList.ListObject.Rows(lRow - 1).Cells("belgetelefon").Value = SeçTel
                        Else
                            Dim ErrSoft = ""
                            WriteLog(Err, ErrSoft & IIf(ErrSoft <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(ErrSoft <> "", ")", ""), "")
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Only right-clicks open the menu. The row number is written into each Taraf menu item's
    ''' AccessibleDescription so that the item's click handler knows which party it was opened for.
    ''' </summary>
    Private Sub TarafList_RowMouseUp(e As MouseEventArgs, lRow As Long) Handles TarafList.RowMouseUp
        On Error Resume Next
        If e.Button <> Windows.Forms.MouseButtons.Right Then Exit Sub
        Me.Mn_TarafSegbis.AccessibleDescription = lRow
        Me.Mn_TarafTalimat.AccessibleDescription = lRow
        Me.Mn_TarafTebligat.AccessibleDescription = lRow
        Me.Mn_TarafIstinabe.AccessibleDescription = lRow
        Me.Mn_TarafCezaevi.AccessibleDescription = lRow
        Me.Mn_TarafDavet.AccessibleDescription = lRow
        Me.Mn_TarafVasi.AccessibleDescription = lRow
        Me.Mn_TarafTelefon.AccessibleDescription = lRow
        ' Güncelle is enabled only when isConnected is true and IsInternet succeeds for the UYAP
        ' host. And evaluates both sides, so the network check runs on every right-click.
        Me.Mn_TarafGüncelle.Enabled = isConnected And IsInternet("uzlastirmaci.uyap.gov.tr")
        Me.TarafList.ContextMenuStrip = TarafMenu
        ' The menu opens at the mouse coordinates, relative to the clicked row's control.
        Me.TarafList.ContextMenuStrip.Show(Me.TarafList(lRow), e.X, e.Y)
    End Sub
#End Region 'TarafList

#Region "Mn_Taraf"
    ''' <summary>
    ''' Requires the license check to pass first.
    ''' </summary>
    Private Sub Mn_TarafForm_Click(sender As Object, e As EventArgs) Handles Mn_TarafForm.Click
        On Error Resume Next
        If Not CheckLisansAlarm() Then Exit Sub
        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = False
        BelgeTip = -1
        ' BelgeTip is set directly only when exactly one of the three buttons is enabled (Button1
        ' gives 0, Button2 gives 1, Button3 gives 2). With Button1 and Button2 both enabled as set
        ' above, no branch matches, so BelgeMethodFrm is always shown.
        If BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then
            BelgeTip = 0
        ElseIf Not BelgeMethodFrm.Button1.Enabled And BelgeMethodFrm.Button2.Enabled And Not BelgeMethodFrm.Button3.Enabled Then
            BelgeTip = 1
        ElseIf Not BelgeMethodFrm.Button1.Enabled And Not BelgeMethodFrm.Button2.Enabled And BelgeMethodFrm.Button3.Enabled Then
            BelgeTip = 2
        End If
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            ' If BelgeTip is still negative after the dialog closes, no form is started.
            If BelgeTip < 0 Then Exit Sub
        End If
        ' Starts the form for the selected file row and party row with the chosen document type.
        InitForm(DosyaList.SelectedRow, TarafList.SelectedRow, BelgeTip)
    End Sub

    ''' <summary>
    ''' Prints information for the file selected in DosyaList, after the license check.
    ''' </summary>
    Private Sub Mn_DosyaBilgi_Click(sender As Object, e As EventArgs) Handles Mn_DosyaBilgi.Click
        On Error Resume Next
        If Not CheckLisansAlarm() Then Exit Sub
        PrintBilgi(DosyaList.SelectedRow)
    End Sub
#End Region 'Mn_Taraf

    ''' <summary>
    ''' Right-aligns each right-column text box W = 3 pixels from Genel's client edge and places its
    ''' label directly to its left. For example, a client width of 800 and a box width of 120 give a
    ''' Left of 677. The left-column fields then stretch to 10 pixels short of Label8.
    ''' </summary>
    Private Sub Genel_Resize(sender As Object, e As EventArgs) Handles Genel.Resize
        On Error Resume Next
        ' SuspendLayout and ResumeLayout wrap the repositioning so that it is applied as one pass.
        Genel.SuspendLayout()
        Dim W As Object = 3
        txtSoruşturmaNo.Left = Genel.ClientSize.Width - txtSoruşturmaNo.Width - W
        Label19.Left = txtSoruşturmaNo.Left - Label19.Width - 0
        txtMahkemeNo.Left = Genel.ClientSize.Width - txtMahkemeNo.Width - W
        Label8.Left = txtMahkemeNo.Left - Label8.Width - 0
        txtSuçTarihi.Left = Genel.ClientSize.Width - txtSuçTarihi.Width - W
        Label35.Left = txtSuçTarihi.Left - Label35.Width - 0
        txtGörevTarihi.Left = Genel.ClientSize.Width - txtGörevTarihi.Width - W
        Label20.Left = txtGörevTarihi.Left - Label20.Width - 0
        txtEkSüreTarihi.Left = Genel.ClientSize.Width - txtEkSüreTarihi.Width - W
        Label11.Left = txtEkSüreTarihi.Left - Label11.Width - 0

        txtSoruşturmaBirim.Width = Label8.Left - txtSoruşturmaBirim.Left - 10
        txtMahkeme.Width = Label8.Left - txtMahkeme.Left - 10
        txtSuç.Width = Label8.Left - txtSuç.Left - 10
        txtSavcı.Width = Label8.Left - txtSavcı.Left - 10
        txtGönderenSavcı.Width = Label8.Left - txtGönderenSavcı.Left - 10

        ' On the result row, txtSonuç starts right after Label9 and extends to the right margin.
        Label9.Left = Me.txtRaporTarihi.Right + 10
        txtSonuç.Left = Label9.Right + 0
        txtSonuç.Width = Genel.ClientSize.Width - W - txtSonuç.Left
        ' The button is pinned to the bottom-right corner, and txtNotlar fills the space to its
        ' left and down to the bottom margin.
        BtnRaporMetni.Left = Genel.ClientSize.Width - BtnRaporMetni.Width - W
        BtnRaporMetni.Top = Genel.Height - BtnRaporMetni.Height - W
        Label19.Left = txtSoruşturmaNo.Left - Label19.Width - 0
        txtNotlar.Width = BtnRaporMetni.Left - txtNotlar.Left - 10
        txtNotlar.Height = Genel.Height - txtNotlar.Top - W
        Genel.ResumeLayout(False)
        Genel.Refresh()
        ' The first ProcessList column takes the client width minus 25, and the second is set to
        ' width 0, which hides it.
        ProcessList.Columns.Item(0).Width = ProcessList.ClientSize.Width - 25
        ProcessList.Columns.Item(1).Width = 0
    End Sub

    ''' <summary>
    ''' Cancels the picker by setting SelRow to -1, so the waiting function returns "CANCEL".
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        SelRow = -1
    End Sub

    ''' <summary>
    ''' Accepts the highlighted picker entry by setting SelRow to 1.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SelRow = 1
    End Sub

End Class
