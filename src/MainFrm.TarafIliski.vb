' Runs the Panel7 editor that links a temsilci, vasi or vekil to a party, plus several toolbar and
' menu handlers of the main form. TarafIlişki fills Panel7 from the selected TarafList row. It
' stores that row's 1-based number in Panel7.AccessibleDescription and the relation type in
' Panel7.Tag, and Button7, Button3 and ListVVT read both back, so TarafIlişki must run before
' them. Saving writes a "<#>"-separated string to the matching Taraf column, copies it into the
' grid cell, and calls AddTarafData while keeping the TarafList selection. The other handlers
' toggle a dropdown, open a portal page in the Chrome tab, forward to Mn_PTTtakip_Click, and call
' InitTutanakTeslim or InitTutanakTeslimMüzekkere once BelgeTip is set.
Imports System.Data.SQLite
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.IO.Compression.ZipFile
Imports System.Net.Sockets
Imports System.Management
Imports Spire.Pdf
Imports System.Web
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ektip must be "temsilci", "vasi" or "vekil"; Button7 dispatches on this same text through
    ''' Panel7.Tag, so any other value opens the panel with empty fields and a save that changes
    ''' nothing.
    ''' </summary>
    Private Sub TarafIlişki(ektip As String)
        On Error Resume Next

        ' Exits before the panel state is touched, so a failed check leaves Panel7 as it was.
        If CheckLisansAlarm() = False Then Exit Sub

        ' Clearing first matters because of On Error Resume Next: when a stored value has fewer
        ' "<#>" fields than the index read below, that assignment is skipped and the box stays
        ' empty instead of keeping the previous party's data.
        txtEkAd.Text = ""
        txtEkTC.Text = ""
        txtEkAdres.Text = ""
        txtEkTel.Text = ""

        ' SelectedRow is 1-based, which is why every later read uses Val(...) - 1. Example:
        ' SelectedRow 3 is stored as "3" and addresses ListObject.Rows(2).
        Panel7.AccessibleDescription = TarafList.SelectedRow


        Panel7.Tag = ektip
        Label36.Text = UpperText(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("tarafSifati").Value.ToString, True) & " " & UpperText(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("kisiKurumAdi").Value.ToString, False) & " (" & UpperText(ektip, False) & " ilişkilendiriliyor...)"
        Select Case ektip
            Case "temsilci"
                ' temsilci and vekil values hold four fields in the order name, TC, address,
                ' phone, matching the string Button7 builds.
                txtEkAd.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("temsilci").Value.ToString, "<#>")(0).Trim
                txtEkTC.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("temsilci").Value.ToString, "<#>")(1).Trim
                txtEkAdres.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("temsilci").Value.ToString, "<#>")(2).Trim
                txtEkTel.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("temsilci").Value.ToString, "<#>")(3).Trim
                Button3.Text = "Kanuni Temsilci Kaydını Kaldır"
            Case "vasi"
                ' vasi values are saved as nine fields with only indexes 4 (name) and 5 (TC)
                ' filled, as in "<#><#><#><#>NAME<#>TC<#><#><#>". That is why indexes 4 and 5 are
                ' read here and address and phone stay blank.
                txtEkAd.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("vasi").Value.ToString, "<#>")(4).Trim
                txtEkTC.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("vasi").Value.ToString, "<#>")(5).Trim
                txtEkAdres.Text = ""
                txtEkTel.Text = ""
                Button3.Text = "Vasi Kaydını Kaldır"
            Case "vekil"
                txtEkAd.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("vekil").Value.ToString, "<#>")(0).Trim
                txtEkTC.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("vekil").Value.ToString, "<#>")(1).Trim
                txtEkAdres.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("vekil").Value.ToString, "<#>")(2).Trim
                txtEkTel.Text = Strings.Split(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("vekil").Value.ToString, "<#>")(3).Trim
                Button3.Text = "Vekil Kaydını Kaldır"
        End Select

        ' Docks the panel flush against the left edge of Panel2 at the same height.
        Panel7.Left = Panel2.Left - Panel7.Width
        Panel7.Top = Panel2.Top

        ' Fills the pick list with every other party of the grid, which ListVVT_DoubleClick uses
        ' to copy a party's details into the fields.
        ListVVT.Items.Clear()
        For tX As Integer = 0 To TarafList.ListObject.Rows.Count - 1
            ' Skips every row whose tcNo equals the selected party's. This keeps the party from
            ' being offered as its own relation, and it also hides other rows that share the same
            ' tcNo.
            If TarafList.ListObject.Rows(tX).Cells.Item("tcNo").Value.ToString <> TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells.Item("tcNo").Value.ToString Then
                Dim Li As ListViewItem = ListVVT.Items.Add(TarafList.ListObject.Rows(tX).Cells.Item("kisiKurumAdi").Value.ToString)
                Li.SubItems.Add(TarafList.ListObject.Rows(tX).Cells.Item("tcNo").Value.ToString)
                ' Takes the first "<~>" entry of adres and then its second "<#>" field. Appending
                ' "<#>" guarantees that field exists: "A<#>B<~>C" gives "B", while plain "A"
                ' becomes "A<#>" and gives "".
                Li.SubItems.Add(Strings.Split(Strings.Split(TarafList.ListObject.Rows(tX).Cells.Item("adres").Value.ToString, "<~>")(0) & "<#>", "<#>")(1).Trim)
                ' Takes the first "<~>" phone entry and removes the "[Dosyada]" marker without
                ' regard to case.
                Li.SubItems.Add(ReplaceStr(Strings.Split(TarafList.ListObject.Rows(tX).Cells.Item("telefon").Value.ToString, "<~>")(0).Trim, "[Dosyada]", "", 1, -1, CompareMethod.Text).Trim)
                Li.SubItems.Add(TarafList.ListObject.Rows(tX).Cells.Item("tarafSifati").Value.ToString)

                ' Sub-items 5 and 6 hold belgeadres and belgetelefon; ListVVT_DoubleClick prefers
                ' these over the parsed address and phone.
                Li.SubItems.Add(TarafList.ListObject.Rows(tX).Cells.Item("belgeadres").Value.ToString)
                Li.SubItems.Add(TarafList.ListObject.Rows(tX).Cells.Item("belgetelefon").Value.ToString)
                Li.SubItems.Add(TarafList.ListObject.Rows(tX).Cells.Item("guncelKisiKurumNo").Value.ToString)
                ' Sub-item 8 is the 1-based grid row number, passed to SeçAdres and SeçTel on
                ' double-click.
                Li.SubItems.Add((tX + 1).ToString.Trim)

            End If

        Next
        Panel7.Visible = True
        Panel7.BringToFront()
        txtEkAd.Focus()
    End Sub


    Private Sub Mn_TarafTemsilciSeç_Click(sender As Object, e As EventArgs) Handles Mn_TarafTemsilciSeç.Click
        TarafIlişki("temsilci")
    End Sub

    Private Sub Mn_TarafVasiSeç_Click(sender As Object, e As EventArgs) Handles Mn_TarafVasiSeç.Click
        TarafIlişki("vasi")
    End Sub

    Private Sub Mn_TarafVekilSeç_Click(sender As Object, e As EventArgs) Handles Mn_TarafVekilSeç.Click
        TarafIlişki("vekil")
    End Sub

    ''' <summary>
    ''' Cancel path: nothing is written, but AddTarafData is still called with the selected
    ''' DosyaList row's tcme and dosyaId. The TarafList selection is saved and restored around that
    ''' call.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        On Error Resume Next

        Dim i As Object = TarafList.SelectedRow
        AddTarafData(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
        TarafList.SelectedRow = i

        Panel7.Visible = False
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        ' Save path for all three relation types, dispatched on Panel7.Tag.
        On Error Resume Next
        ' Apostrophes are removed from all four inputs, so the stored "<#>" strings never contain
        ' them.
        txtEkAd.Text = ReplaceStr(txtEkAd.Text, "'", "", 1, -1, CompareMethod.Text)
        txtEkTC.Text = ReplaceStr(txtEkTC.Text, "'", "", 1, -1, CompareMethod.Text)
        txtEkAdres.Text = ReplaceStr(txtEkAdres.Text, "'", "", 1, -1, CompareMethod.Text)
        txtEkTel.Text = ReplaceStr(txtEkTel.Text, "'", "", 1, -1, CompareMethod.Text)
        Select Case Panel7.Tag
            Case "temsilci"
                Dim tt As String = ""
                ' If both name and TC are blank, tt stays "" and the update clears the column.
                ' Button3 relies on this to remove a relation.
                If txtEkAd.Text.Trim <> "" Or txtEkTC.Text.Trim <> "" Then
                    tt = UpperText(txtEkAd.Text.Trim, False) & "<#>" & txtEkTC.Text.Trim & "<#>" & txtEkAdres.Text.Trim & "<#>" & txtEkTel.Text.Trim
                End If
                ' Resets Err so that the checks after the update reflect only what failed from
                ' here on under On Error Resume Next.
                Err.Clear()
                ' The row is identified by tcme, dosyaId and guncelKisiKurumNo taken from the grid
                ' row saved in AccessibleDescription.
                Using myCmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Taraf set temsilci=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kurumNo"}
                    myCmd.Parameters.AddWithValue("@deger", tt)
                    myCmd.Parameters.AddWithValue("@tcme", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("tcme").Value))
                    myCmd.Parameters.AddWithValue("@dosyaId", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("dosyaId").Value))
                    myCmd.Parameters.AddWithValue("@kurumNo", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value))
                    myCmd.ExecuteNonQuery()
                End Using
                ' The grid cell is changed only when the update raised no error, so the grid and
                ' the database show the same value.
                If Err.Number = 0 Then TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("temsilci").Value = tt
            Case "vasi"
                Dim tt As String = ""
                If txtEkAd.Text.Trim <> "" Or txtEkTC.Text.Trim <> "" Then
                    ' Name and TC go to fields 4 and 5 of a nine-field string, the positions
                    ' TarafIlişki reads back for vasi.
                    tt = "<#><#><#><#>" & UpperText(txtEkAd.Text.Trim, False) & "<#>" & txtEkTC.Text.Trim & "<#><#><#>"
                End If
                Err.Clear()
                Using myCmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Taraf set vasi=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kurumNo"}
                    myCmd.Parameters.AddWithValue("@deger", tt)
                    myCmd.Parameters.AddWithValue("@tcme", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("tcme").Value))
                    myCmd.Parameters.AddWithValue("@dosyaId", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("dosyaId").Value))
                    myCmd.Parameters.AddWithValue("@kurumNo", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value))
                    myCmd.ExecuteNonQuery()
                End Using
                If Err.Number = 0 Then TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("vasi").Value = tt
            Case "vekil"
                Dim tt As String = ""
                If txtEkAd.Text.Trim <> "" Or txtEkTC.Text.Trim <> "" Then
                    tt = UpperText(txtEkAd.Text.Trim, False) & "<#>" & txtEkTC.Text.Trim & "<#>" & txtEkAdres.Text.Trim & "<#>" & txtEkTel.Text.Trim
                End If
                Err.Clear()
                Using myCmd As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "update Taraf set vekil=@deger where tcme=@tcme and dosyaId=@dosyaId and guncelKisiKurumNo=@kurumNo"}
                    myCmd.Parameters.AddWithValue("@deger", tt)
                    myCmd.Parameters.AddWithValue("@tcme", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("tcme").Value))
                    myCmd.Parameters.AddWithValue("@dosyaId", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("dosyaId").Value))
                    myCmd.Parameters.AddWithValue("@kurumNo", Convert.ToString(TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("guncelKisiKurumNo").Value))
                    myCmd.ExecuteNonQuery()
                End Using
                If Err.Number = 0 Then TarafList.ListObject.Rows(Val(Panel7.AccessibleDescription) - 1).Cells("vekil").Value = tt
        End Select
        ' On a failure the message is shown and the method returns before the reload, so Panel7
        ' stays open with the user's input.
        If Err.Number <> 0 Then
            MsgBox("Kayıt güncellenirken bir hata oluştu." & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
            Exit Sub
        End If

        ' After a successful save the same reload as Button6 runs, keeping the TarafList
        ' selection, and then the panel closes.
        Dim i As Object = TarafList.SelectedRow
        AddTarafData(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString, DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString)
        TarafList.SelectedRow = i

        Panel7.Visible = False
    End Sub

    ''' <summary>
    ''' Copies the double-clicked party into the edit fields. The address is chosen in this order:
    ''' belgeadres if present, otherwise SeçAdres for that grid row, otherwise the parsed list
    ''' address when SeçAdres returns "CANCEL".
    ''' </summary>
    Private Sub ListVVT_DoubleClick(sender As Object, e As EventArgs) Handles ListVVT.DoubleClick
        On Error Resume Next


        Dim adr As String = ""
        If ListVVT.SelectedItems.Item(0).SubItems(5).Text.Trim <> "" Then
            adr = ListVVT.SelectedItems.Item(0).SubItems(5).Text.Trim
        Else
            adr = SeçAdres(Val(ListVVT.SelectedItems.Item(0).SubItems(8).Text.Trim))
            If adr.ToString = "CANCEL" Then adr = ListVVT.SelectedItems.Item(0).SubItems(2).Text.Trim
        End If


        ' The phone follows the same order: belgetelefon, then SeçTel, then the list phone on
        ' "CANCEL".
        Dim tel As String = ""
        If ListVVT.SelectedItems.Item(0).SubItems(6).Text.Trim <> "" Then
            tel = ListVVT.SelectedItems.Item(0).SubItems(6).Text.Trim
        Else
            tel = SeçTel(Val(ListVVT.SelectedItems.Item(0).SubItems(8).Text.Trim))
            If tel = "CANCEL" Then tel = ListVVT.SelectedItems.Item(0).SubItems(3).Text.Trim
        End If

        txtEkAd.Text = ListVVT.SelectedItems.Item(0).Text
        txtEkTC.Text = ListVVT.SelectedItems.Item(0).SubItems(1).Text
        txtEkAdres.Text = adr
        txtEkTel.Text = tel
    End Sub


    ''' <summary>
    ''' Removes the relation by clearing all four fields and running the normal save, which writes
    ''' "" to the column selected by Panel7.Tag.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        On Error Resume Next
        txtEkAd.Text = ""
        txtEkTC.Text = ""
        txtEkAdres.Text = ""
        txtEkTel.Text = ""

        Button7_Click(Nothing, Nothing)
    End Sub

    Private Sub BtnWhatsApp_ButtonClick(sender As Object, e As EventArgs) Handles BtnWhatsApp.ButtonClick
        On Error Resume Next
        ' A Nothing Tag is replaced with "" so the ToString calls below can run. "opened" and
        ' "closed" then record which way the next click toggles the dropdown.
        If BtnWhatsApp.Tag Is Nothing Then BtnWhatsApp.Tag = ""
        If BtnWhatsApp.Tag.ToString = "" Or BtnWhatsApp.Tag.ToString = "closed" Then
            BtnWhatsApp.Tag = "opened"
            BtnWhatsApp.ShowDropDown()
        Else
            BtnWhatsApp.Tag = "closed"
            BtnWhatsApp.HideDropDown()
        End If
    End Sub

    Private Sub BtnPortalSwitch_Click(sender As Object, e As EventArgs) Handles BtnPortalSwitch.Click
        On Error Resume Next
        ' Any failed check (host reachable, isConnected, Chrome available) ends the handler before
        ' the tab switches.
        If IsInternet("uzlastirmaci.uyap.gov.tr") = False Or isConnected = False Or CheckChrome(False, False) = False Then Exit Sub
        TabMain.SelectTab("PanelChrome")
        ' Refreshing repaints the Chrome tab before the navigation call runs.
        TabMain.Refresh()
        PanelChrome.Refresh()


        IHtml = Chrome_Navigate("https://uzlastirmaci.uyap.gov.tr/dosyalarim-page", True)
        If IHtml.ToString = "CANCEL" Then Exit Sub

    End Sub

    Private Sub BtnPTTSorgula_Click(sender As Object, e As EventArgs) Handles BtnPTTSorgula.Click
        Mn_PTTtakip_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Three buttons are enabled, so none of the single-button cases below applies and BelgeTip
    ''' stays -1. A BelgeTip value of 0, 1 or 2 is preset only when exactly one button is enabled.
    ''' </summary>
    Private Sub Mn_DosyaTutanakTeslimTutanak_Click(sender As Object, e As EventArgs) Handles Mn_DosyaTutanakTeslimTutanak.Click
        On Error Resume Next

        If CheckLisansAlarm() = False Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True

        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 0
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 1
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then
            BelgeTip = 2
        End If

        ' On a single-line If, both statements after Then belong to the condition, so the second
        ' check runs only after the dialog closes. If BelgeTip is still negative at that point,
        ' nothing is generated.
        If BelgeTip < 0 Then BelgeMethodFrm.ShowDialog(Me) : If BelgeTip < 0 Then Exit Sub

        ' Passes the 1-based DosyaList row together with the chosen BelgeTip.
        InitTutanakTeslim(DosyaList.SelectedRow, BelgeTip)

    End Sub

    ''' <summary>
    ''' Same BelgeTip selection as the handler above, followed by a call to
    ''' InitTutanakTeslimMüzekkere.
    ''' </summary>
    Private Sub Mn_DosyaTutanakTeslimMüzekkere_Click(sender As Object, e As EventArgs) Handles Mn_DosyaTutanakTeslimMüzekkere.Click
        On Error Resume Next

        If CheckLisansAlarm() = False Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True

        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 0
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 1
        ElseIf BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then
            BelgeTip = 2
        End If

        If BelgeTip < 0 Then BelgeMethodFrm.ShowDialog(Me) : If BelgeTip < 0 Then Exit Sub

        InitTutanakTeslimMüzekkere(DosyaList.SelectedRow, BelgeTip)
    End Sub


End Class
