' Handles menu, link and focus events of the main form. Party-update menu items queue text entries
' with ProcessAdd, built from the selected rows of TarafList and DosyaList. Document menu items
' settle a BelgeTip value, through BelgeMethodFrm when needed, before calling the matching Init
' routine. Link items open fixed web pages only when IsI is True, and the license link shows the
' key-entry panel. Mn_TarafInput_Click fills the party input panel and stores the selected row
' number in PanelInput.AccessibleDescription, which LoadTelAdres then reads to list that party's
' stored phones and addresses.
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Queues four entries in a fixed order: phones, addresses, prison info, then guardian info.
    ''' Under On Error Resume Next, a failure while building one entry skips only that ProcessAdd
    ''' call, and the following calls still run.
    ''' </summary>
    Private Sub Mn_TarafGüncelleTüm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_TarafGüncelleTüm.Click
        On Error Resume Next

        ' Entry layout is "<adi soyadi> <action>-<tcme>-<dosyaId>-<guncelKisiKurumNo>". Hyphens
        ' inside the name become spaces so that the hyphen is left to separate the fields. For
        ' example, adi "Ali" and soyadi "Can-Er" give "Ali Can Er Telefonları Güncelleniyor-"
        ' followed by the three ids. SelectedRow is treated as one-based, hence the -1 on every
        ' row index.
        ProcessAdd((TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("adi").Value.ToString & " " & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("soyadi").Value.ToString).Replace("-", " ") & " Telefonları Güncelleniyor" & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString & "-" & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("guncelKisiKurumNo").Value.ToString)
        ProcessAdd((TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("adi").Value.ToString & " " & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("soyadi").Value.ToString).Replace("-", " ") & " Adresleri Güncelleniyor" & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString & "-" & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("guncelKisiKurumNo").Value.ToString)
        ProcessAdd((TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("adi").Value.ToString & " " & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("soyadi").Value.ToString).Replace("-", " ") & " Cezaevi Bilgisi Güncelleniyor" & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString & "-" & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("guncelKisiKurumNo").Value.ToString)
        ProcessAdd((TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("adi").Value.ToString & " " & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("soyadi").Value.ToString).Replace("-", " ") & " Vasi Bilgisi Güncelleniyor" & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString & "-" & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("guncelKisiKurumNo").Value.ToString)
    End Sub
    ''' <summary>
    ''' Queues only the phone-update entry, in the same layout as the combined handler.
    ''' </summary>
    Private Sub Mn_TarafGüncelleTelefon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_TarafGüncelleTelefon.Click
        On Error Resume Next

        ProcessAdd((TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("adi").Value.ToString & " " & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("soyadi").Value.ToString).Replace("-", " ") & " Telefonları Güncelleniyor" & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString & "-" & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("guncelKisiKurumNo").Value.ToString)
    End Sub
    ''' <summary>
    ''' Queues only the address-update entry, in the same layout as the combined handler.
    ''' </summary>
    Private Sub Mn_TarafGüncelleAdres_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_TarafGüncelleAdres.Click
        On Error Resume Next

        ProcessAdd((TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("adi").Value.ToString & " " & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("soyadi").Value.ToString).Replace("-", " ") & " Adresleri Güncelleniyor" & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString & "-" & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("guncelKisiKurumNo").Value.ToString)
    End Sub
    ''' <summary>
    ''' Queues only the prison-info entry, in the same layout as the combined handler.
    ''' </summary>
    Private Sub Mn_TarafGüncelleCezaevi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_TarafGüncelleCezaevi.Click
        On Error Resume Next

        ProcessAdd((TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("adi").Value.ToString & " " & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("soyadi").Value.ToString).Replace("-", " ") & " Cezaevi Bilgisi Güncelleniyor" & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString & "-" & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("guncelKisiKurumNo").Value.ToString)
    End Sub
    ''' <summary>
    ''' Queues only the guardian-info entry, in the same layout as the combined handler.
    ''' </summary>
    Private Sub Mn_TarafGüncelleVasi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_TarafGüncelleVasi.Click
        On Error Resume Next

        ProcessAdd((TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("adi").Value.ToString & " " & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("soyadi").Value.ToString).Replace("-", " ") & " Vasi Bilgisi Güncelleniyor" & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("tcme").Value.ToString & "-" & DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells("dosyaId").Value.ToString & "-" & TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Cells("guncelKisiKurumNo").Value.ToString)
    End Sub

    ''' <summary>
    ''' Opens a fixed web page through the shell; nothing happens unless IsI is True.
    ''' </summary>
    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        On Error Resume Next
        If Not IsI = True Then Exit Sub
        Dim psi As New System.Diagnostics.ProcessStartInfo
        psi.WorkingDirectory = AppPath
        ' UseShellExecute must be True so that Process.Start hands the web address to the default
        ' browser instead of trying to run it as a program file.
        psi.UseShellExecute = True
        psi.FileName = "https://www.uyap.gov.tr/UYAP-Editor"
        System.Diagnostics.Process.Start(psi)

        Exit Sub
    End Sub
    ''' <summary>
    ''' Same pattern as ToolStripMenuItem4_Click, with a different fixed page.
    ''' </summary>
    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        On Error Resume Next
        If Not IsI = True Then Exit Sub
        Dim psi As New System.Diagnostics.ProcessStartInfo
        psi.WorkingDirectory = AppPath
        psi.UseShellExecute = True
        psi.FileName = "https://mevzuat.adalet.gov.tr/indir/mevzuat.asp"
        System.Diagnostics.Process.Start(psi)

        Exit Sub
    End Sub

    ''' <summary>
    ''' Same pattern as ToolStripMenuItem4_Click, with a different fixed page.
    ''' </summary>
    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        On Error Resume Next
        If Not IsI = True Then Exit Sub
        Dim psi As New System.Diagnostics.ProcessStartInfo
        psi.WorkingDirectory = AppPath
        psi.UseShellExecute = True
        psi.FileName = "https://www.google.com/chrome/index.html"
        System.Diagnostics.Process.Start(psi)

        Exit Sub
    End Sub

    ''' <summary>
    ''' Same pattern as ToolStripMenuItem4_Click, with a different fixed page.
    ''' </summary>
    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        On Error Resume Next
        If Not IsI = True Then Exit Sub
        Dim psi As New System.Diagnostics.ProcessStartInfo
        psi.WorkingDirectory = AppPath
        psi.UseShellExecute = True
        psi.FileName = "https://java.com/tr/download/"
        System.Diagnostics.Process.Start(psi)
    End Sub

    ''' <summary>
    ''' Same pattern as ToolStripMenuItem4_Click, with a different fixed page.
    ''' </summary>
    Private Sub ChromeYönetimEklentisiGerekliToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChromeYönetimEklentisiGerekliToolStripMenuItem.Click
        On Error Resume Next
        If Not IsI = True Then Exit Sub
        Dim psi As New System.Diagnostics.ProcessStartInfo
        psi.WorkingDirectory = AppPath
        psi.UseShellExecute = True
        psi.FileName = "http://chromedriver.storage.googleapis.com/index.html"
        System.Diagnostics.Process.Start(psi)

        Exit Sub
    End Sub

    ''' <summary>
    ''' Keeps txtTC on the same index as txtKim, so both lists must hold matching items in the same
    ''' order. While NoLoad is True, this syncing is skipped.
    ''' </summary>
    Private Sub TxtKim_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtKim.SelectedIndexChanged
        On Error Resume Next
        If NoLoad = True Then Exit Sub
        txtTC.SelectedIndex = txtKim.SelectedIndex
    End Sub
    ''' <summary>
    ''' Selecting the whole text on focus lets the code be copied or overwritten in one step; the
    ''' Enter handler below does the same.
    ''' </summary>
    Private Sub LblKod_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblKod.GotFocus
        LblKod.SelectionStart = 0
        LblKod.SelectAll()
    End Sub
    Private Sub LblKod_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles LblKod.Enter
        LblKod.SelectAll()
    End Sub
    ''' <summary>
    ''' Acts only while the link text is exactly "(Satın Al)"; any other text makes the click do
    ''' nothing. It resets the message and the key box, disables BtnAnahtar, and opens
    ''' PanelLisansYöntem under the link.
    ''' </summary>
    Private Sub LblLisans_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LblLisans.LinkClicked
        On Error Resume Next
        If Not LblLisans.Text = "(Satın Al)" Then Exit Sub
        Label28.ForeColor = System.Drawing.Color.CornflowerBlue
        Label28.Text = "Lisans anahtarınız varsa lütfen giriniz."
        TxtLisansAnahtar.Text = ""

        BtnAnahtar.Enabled = False
        ' Right-aligns the panel with the link. For example, with LblLisans.Right at 500 and a
        ' panel width of 200, Left becomes 300; Top is one pixel below the link.
        PanelLisansYöntem.Left = LblLisans.Right - PanelLisansYöntem.Width
        PanelLisansYöntem.Top = LblLisans.Bottom + 1
        PanelLisansYöntem.Visible = True
        ' BringToFront keeps the panel above any controls it overlaps.
        PanelLisansYöntem.BringToFront()

        TxtLisansAnahtar.Text = ""
        TxtLisansAnahtar.Focus()
    End Sub

    ''' <summary>
    ''' Runs only when CheckLisansAlarm returns True. All three BelgeMethodFrm buttons are enabled
    ''' before the BelgeTip tests below.
    ''' </summary>
    Private Sub Mn_DosyaMasraf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_DosyaMasraf.Click
        On Error Resume Next
        If Not CheckLisansAlarm() = True Then Exit Sub
        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True

        ' BelgeTip becomes 0, 1 or 2 only when exactly one of Button1 to Button3 is enabled. With
        ' all three enabled, as here, no test matches, BelgeTip stays -1, and the dialog is shown.
        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = 0
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = 1
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = 2
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            ' If BelgeTip is still negative after the dialog closes, InitMasraf is never called.
            If BelgeTip < 0 Then Exit Sub
        End If
        ' Passes DosyaList.SelectedRow as-is, not minus one, together with the settled BelgeTip.
        InitMasraf(DosyaList.SelectedRow, BelgeTip)
    End Sub
    ''' <summary>
    ''' Follows the same selection flow as Mn_DosyaMasraf_Click, with all three buttons enabled, and
    ''' ends in InitÇekilme.
    ''' </summary>
    Private Sub Mn_DosyaÇekil_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_DosyaÇekil.Click
        On Error Resume Next
        If Not CheckLisansAlarm() = True Then Exit Sub
        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True

        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = 0
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = 1
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = 2
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If
        InitÇekilme(DosyaList.SelectedRow, BelgeTip)
    End Sub

    ''' <summary>
    ''' Button3 is disabled here, but two buttons remain enabled, so no single-button test matches,
    ''' BelgeTip stays -1, and the dialog still opens.
    ''' </summary>
    Private Sub Mn_DosyaBelge_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_DosyaBelge.Click
        On Error Resume Next
        If Not CheckLisansAlarm() = True Then Exit Sub
        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = False

        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = 0
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = 1
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = 2

        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If
        ' InitBelge is reached only if BelgeTip was set to zero or above.
        InitBelge(DosyaList.SelectedRow, BelgeTip)
    End Sub

    ''' <summary>
    ''' Follows the same flow as Mn_DosyaBelge_Click, with Button1 and Button2 enabled, and ends in
    ''' InitTutanak.
    ''' </summary>
    Private Sub Mn_DosyaTutanak_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_DosyaTutanak.Click
        On Error Resume Next
        If Not CheckLisansAlarm() = True Then Exit Sub
        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = False

        BelgeTip = -1
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = 0
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = 1
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = 2

        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If
        InitTutanak(DosyaList.SelectedRow, BelgeTip)
    End Sub
    Private Sub Mn_DosyaTutanakTeslim_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_DosyaTutanakTeslim.Click
    End Sub

    ''' <summary>
    ''' Fills the input panel from the selected TarafList row, but only after CheckLisansAlarm
    ''' passes.
    ''' </summary>
    Private Sub Mn_TarafInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mn_TarafInput.Click
        On Error Resume Next
        If Not CheckLisansAlarm() = True Then Exit Sub
        ' The selected row number is kept as text in PanelInput.AccessibleDescription. Both this
        ' handler and LoadTelAdres convert it back with Val and subtract one to index TarafList
        ' rows, so it must be set before LoadTelAdres runs.
        PanelInput.AccessibleDescription = TarafList.SelectedRow
        Label27.Text = UpperText(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("kisiKurumAdi").Value.ToString, False)
        txtBaba.Text = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("baba").Value.ToString
        txtAna.Text = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("ana").Value.ToString
        txtDYeri.Text = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("doğumyeri").Value.ToString
        ' Reduces the birth date to bare text. "/" becomes ".", then ".", ":" and spaces are
        ' removed, so "05/03/1980" ends up as "05031980".
        Dim B = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("doğumtarihi").Value.ToString, "/", "."), ".", ""), ":", ""), " ", "").Trim
        ' An empty result and the two listed digit strings are all shown as an empty box.
        B = IIf(B = "" Or B = "31123000" Or B = "31123000235959", "", B)
        txtDTarihi.Text = B

        ' The new-entry boxes are cleared before the stored lists are reloaded.
        txtYeniTel.Text = ""
        txtYeniAdres.Text = ""
        LoadTelAdres()

        ' Places the panel directly to the left of Panel2, top-aligned with it.
        PanelInput.Left = Panel2.Left - PanelInput.Width
        PanelInput.Top = Panel2.Top
        PanelInput.Visible = True
        PanelInput.BringToFront()
        txtBaba.Focus()
    End Sub
    ''' <summary>
    ''' Rebuilds both lists from the current row's "telefonyeni" and "adresyeni" cells, whose
    ''' entries are separated by "&lt;~&gt;".
    ''' </summary>
    Private Sub LoadTelAdres()
        On Error Resume Next
        EklenenTelList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        EklenenTelList.Items.Clear()
        EklenenTelList.Columns.Clear()
        ' A single column is used, sized to the list width minus 20.
        EklenenTelList.Columns.Add("Telefon", "Telefon").Width = EklenenTelList.Width - 20

        Dim A As Object = Nothing, A1 = "", A2 = ""

        A1 = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("telefonyeni").Value.ToString.Trim
        ' The cell is split only when it is non-empty after trimming.
        If A1 <> "" Then A = Split(A1, "<~>")
        EklenenTelList.Items.Clear()
        For X = 0 To A.GetUpperBound(0)
            ' bCancel is checked on every entry, so a cancel request stops loading partway through
            ' the list.
            If bCancel Then Exit Sub
            A2 = ""
            A2 = A(X).ToString.Trim
            If A2 Is Nothing Or A2 Is String.Empty Then A2 = ""
            ' Entries that are blank after trimming are skipped, so "a<~><~>b" lists two phones.
            If A2 <> "" Then EklenenTelList.Items.Add(A2)
        Next
        EklenenTelList.AutoResizeColumn(0, ColumnHeaderAutoResizeStyle.ColumnContent)
        ' The first item is selected and the list is given focus.
        EklenenTelList.Items(0).Selected = True
        EklenenTelList.Select()

        EklenenAdresList.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        EklenenAdresList.Items.Clear()
        EklenenAdresList.Columns.Clear()
        EklenenAdresList.Columns.Add("Adres", "Adres").Width = EklenenAdresList.Width - 20

        Dim A3 As Object = Nothing, A4 = "", A5 = ""

        A4 = TarafList.ListObject.Rows(Val(PanelInput.AccessibleDescription) - 1).Cells("adresyeni").Value.ToString.Trim
        ' Addresses use the same "<~>" separator as phones.
        If A4 <> "" Then A3 = Split(A4, "<~>")
        EklenenAdresList.Items.Clear()
        For X = 0 To A3.GetUpperBound(0)
            ' bCancel again ends loading partway through the list.
            If bCancel Then Exit Sub
            A5 = ""
            ' Each address entry has two parts joined by "<#>", and only the second part is
            ' listed, so "x<#>y<~>p<#>q" yields "y" and "q". An entry without "<#>" makes the
            ' index fail; the statement is skipped, A5 stays empty, and nothing is added.
            A5 = Split(A3(X).ToString.Trim, "<#>")(1)
            If A5 Is Nothing Or A5 Is String.Empty Then A5 = ""
            If A5 <> "" Then EklenenAdresList.Items.Add(A5)
        Next
        EklenenAdresList.AutoResizeColumn(0, ColumnHeaderAutoResizeStyle.ColumnContent)
        ' The first address is selected and the address list takes focus last.
        EklenenAdresList.Items(0).Selected = True
        EklenenAdresList.Select()
    End Sub

End Class
