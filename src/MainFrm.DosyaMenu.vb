' Menu and button handlers on the main form act on the case file selected in DosyaList. Three
' handlers run the same chain of field checks on the "Genel" tab and then call InitRapor with the
' selected row, a BelgeTip value and a kind of 2, 4 or 5. The extension handler checks only its
' own date before calling InitUzatma. Every handler that needs a BelgeTip first sets the Enabled
' flags of BelgeMethodFrm's three buttons, then derives the shared BelgeTip field from them, and
' reads it again after the dialog closes. All handlers use On Error Resume Next, so a failing
' statement is skipped rather than stopping the handler.
Imports Microsoft.VisualBasic.FileIO

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The checks run in a fixed order: unit, file number, report date, assignment date, offence,
    ''' then result. The first one that fails shows a message, switches to the "Genel" tab, focuses
    ''' the field and exits, so InitRapor is reached only when every check passes.
    ''' </summary>
    Private Sub Mn_DosyaOlumsuz_Click(sender As Object, e As EventArgs) Handles Mn_DosyaOlumsuz.Click
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        ' Either the investigation unit or the court is enough; the check fails only when both are
        ' blank after Trim.
        If txtSoruşturmaBirim.Text.Trim = "" And txtMahkeme.Text.Trim = "" Then
            MsgBox("Dosyanın ait olduğu birimi kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSoruşturmaBirim.Focus()
            txtSoruşturmaBirim.SelectAll()
            Exit Sub
        End If

        If txtSoruşturmaNo.Text.Trim = "" And txtMahkemeNo.Text.Trim = "" Then
            MsgBox("Dosyanın soruşturma ya da esas numarasını kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSoruşturmaNo.Focus()
            txtSoruşturmaNo.SelectAll()
            Exit Sub
        End If

        ' With "_" and "." passed to ReplaceStr with an empty replacement, a date mask left at its
        ' placeholders reduces to blank and fails. For example, "__.__.____" becomes "" and is
        ' rejected, while a partly typed "01.__.____" leaves "01" and passes.
        If ReplaceStr(ReplaceStr(txtRaporTarihi.Text, "_", ""), ".", "").Trim = "" Then
            MsgBox("Rapor tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtRaporTarihi.Focus()
            txtRaporTarihi.SelectAll()
            Exit Sub
        End If

        If ReplaceStr(ReplaceStr(txtGörevTarihi.Text, "_", ""), ".", "").Trim = "" Then
            MsgBox("Görevlendirme tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtGörevTarihi.Focus()
            txtGörevTarihi.SelectAll()
            Exit Sub
        End If

        ' The Then branch is empty, so only a blank offence text reaches the Else and stops the
        ' handler.
        If Not txtSuç.Text.Trim = "" Then
        Else
            MsgBox("Suç bilgisini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSuç.Focus()
            txtSuç.SelectAll()
            Exit Sub
        End If

        ' This document is allowed only when result index 3 is selected; otherwise the drop-down
        ' is opened so the user can change it.
        If Not txtSonuç.SelectedIndex = 3 Then
            MsgBox("Uzlaştırma sonuç bilgisini düzenlemeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSonuç.Focus()
            txtSonuç.DroppedDown = True
            Exit Sub
        End If

        With BelgeMethodFrm
            .Button1.Enabled = False
            .Button2.Enabled = True
            .Button3.Enabled = False

            ' -1 means no choice has been made. With only Button2 enabled above, the chain yields
            ' 1 and the dialog is skipped. The dialog opens only when none or more than one button
            ' is enabled.
            BelgeTip = -1
            If .Button1.Enabled And Not .Button2.Enabled And Not .Button3.Enabled Then
                BelgeTip = 0
            ElseIf Not .Button1.Enabled And .Button2.Enabled And Not .Button3.Enabled Then
                BelgeTip = 1
            ElseIf Not .Button1.Enabled And Not .Button2.Enabled And .Button3.Enabled Then
                BelgeTip = 2
            End If
            If BelgeTip < 0 Then
                .ShowDialog(Me)
                ' If BelgeTip is still negative after the dialog closes, nothing is produced.
                If BelgeTip < 0 Then Exit Sub
            End If
        End With

        ' The third argument 2 separates this document from the 4 and 5 passed by the two handlers
        ' below.
        InitRapor(DosyaList.SelectedRow, BelgeTip, 2, "")
    End Sub

    ''' <summary>
    ''' Same checks and BelgeTip handling as Mn_DosyaOlumsuz_Click, except that result index 6 is
    ''' required and InitRapor receives kind 4.
    ''' </summary>
    Private Sub Mn_DosyaTeklifRapor_Click(sender As Object, e As EventArgs) Handles Mn_DosyaTeklifRapor.Click
        On Error Resume Next


        If Not CheckLisansAlarm() Then Exit Sub

        If txtSoruşturmaBirim.Text.Trim = "" And txtMahkeme.Text.Trim = "" Then
            MsgBox("Dosyanın ait olduğu birimi kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSoruşturmaBirim.Focus()
            txtSoruşturmaBirim.SelectAll()
            Exit Sub
        End If

        If txtSoruşturmaNo.Text.Trim = "" And txtMahkemeNo.Text.Trim = "" Then
            MsgBox("Dosyanın soruşturma ya da esas numarasını kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSoruşturmaNo.Focus()
            txtSoruşturmaNo.SelectAll()
            Exit Sub
        End If

        If ReplaceStr(ReplaceStr(txtRaporTarihi.Text, "_", ""), ".", "").Trim = "" Then
            MsgBox("Rapor tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtRaporTarihi.Focus()
            txtRaporTarihi.SelectAll()
            Exit Sub
        End If

        If ReplaceStr(ReplaceStr(txtGörevTarihi.Text, "_", ""), ".", "").Trim = "" Then
            MsgBox("Görevlendirme tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtGörevTarihi.Focus()
            txtGörevTarihi.SelectAll()
            Exit Sub
        End If

        If Not txtSuç.Text.Trim = "" Then
        Else
            MsgBox("Suç bilgisini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSuç.Focus()
            txtSuç.SelectAll()
            Exit Sub
        End If

        ' Index 6 is also the result required by Mn_DosyaTeklifTutanak_Click; the two handlers
        ' differ only in the kind passed to InitRapor.
        If Not txtSonuç.SelectedIndex = 6 Then
            MsgBox("Uzlaştırma sonuç bilgisini düzenlemeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSonuç.Focus()
            txtSonuç.DroppedDown = True
            Exit Sub
        End If

        With BelgeMethodFrm
            .Button1.Enabled = False
            .Button2.Enabled = True
            .Button3.Enabled = False

            BelgeTip = -1
            If .Button1.Enabled And Not .Button2.Enabled And Not .Button3.Enabled Then
                BelgeTip = 0
            ElseIf Not .Button1.Enabled And .Button2.Enabled And Not .Button3.Enabled Then
                BelgeTip = 1
            ElseIf Not .Button1.Enabled And Not .Button2.Enabled And .Button3.Enabled Then
                BelgeTip = 2
            End If
            If BelgeTip < 0 Then
                .ShowDialog(Me)
                If BelgeTip < 0 Then Exit Sub
            End If
        End With

        InitRapor(DosyaList.SelectedRow, BelgeTip, 4, "")
    End Sub

    ''' <summary>
    ''' Same checks as Mn_DosyaTeklifRapor_Click, including result index 6, but InitRapor receives
    ''' kind 5.
    ''' </summary>
    Private Sub Mn_DosyaTeklifTutanak_Click(sender As Object, e As EventArgs) Handles Mn_DosyaTeklifTutanak.Click
        On Error Resume Next
        If Not CheckLisansAlarm() Then Exit Sub

        If txtSoruşturmaBirim.Text.Trim = "" And txtMahkeme.Text.Trim = "" Then
            MsgBox("Dosyanın ait olduğu birimi kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSoruşturmaBirim.Focus()
            txtSoruşturmaBirim.SelectAll()
            Exit Sub
        End If

        If txtSoruşturmaNo.Text.Trim = "" And txtMahkemeNo.Text.Trim = "" Then
            MsgBox("Dosyanın soruşturma ya da esas numarasını kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSoruşturmaNo.Focus()
            txtSoruşturmaNo.SelectAll()
            Exit Sub
        End If

        If ReplaceStr(ReplaceStr(txtRaporTarihi.Text, "_", ""), ".", "").Trim = "" Then
            MsgBox("Rapor tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtRaporTarihi.Focus()
            txtRaporTarihi.SelectAll()
            Exit Sub
        End If

        If ReplaceStr(ReplaceStr(txtGörevTarihi.Text, "_", ""), ".", "").Trim = "" Then
            MsgBox("Görevlendirme tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtGörevTarihi.Focus()
            txtGörevTarihi.SelectAll()
            Exit Sub
        End If

        If Not txtSuç.Text.Trim = "" Then
        Else
            MsgBox("Suç bilgisini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSuç.Focus()
            txtSuç.SelectAll()
            Exit Sub
        End If

        If Not txtSonuç.SelectedIndex = 6 Then
            MsgBox("Uzlaştırma sonuç bilgisini düzenlemeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSonuç.Focus()
            txtSonuç.DroppedDown = True
            Exit Sub
        End If

        With BelgeMethodFrm
            .Button1.Enabled = False
            .Button2.Enabled = True
            .Button3.Enabled = False

            BelgeTip = -1
            If .Button1.Enabled And Not .Button2.Enabled And Not .Button3.Enabled Then
                BelgeTip = 0
            ElseIf Not .Button1.Enabled And .Button2.Enabled And Not .Button3.Enabled Then
                BelgeTip = 1
            ElseIf Not .Button1.Enabled And Not .Button2.Enabled And .Button3.Enabled Then
                BelgeTip = 2
            End If
            If BelgeTip < 0 Then
                .ShowDialog(Me)
                If BelgeTip < 0 Then Exit Sub
            End If
        End With

        ' With Button2 the only enabled button, BelgeTip reaches here as 1 without the dialog
        ' being shown.
        InitRapor(DosyaList.SelectedRow, BelgeTip, 5, "")
    End Sub

    ''' <summary>
    ''' DosyaMenu.AccessibleDescription is used as the base folder of the case. When neither
    ''' download subfolder exists, the handler returns without asking for confirmation.
    ''' </summary>
    Private Sub Mn_DosyaClear_Click(sender As Object, e As EventArgs) Handles Mn_DosyaClear.Click
        On Error Resume Next
        If Not My.Computer.FileSystem.DirectoryExists(DosyaMenu.AccessibleDescription & "\" & "Dosyadaki Tüm Evraklar") And Not My.Computer.FileSystem.DirectoryExists(DosyaMenu.AccessibleDescription & "\" & "Son Eklenen 20 Evrak") Then
            Exit Sub
        End If
        If MsgBox("Dosyanıza ait daha önceden indirmiş olduğunuz tüm evraklar silinecek. Emin misiniz?", vbQuestion + vbYesNo, "Elreto Uzlaştırmacı Uygulaması") <> vbYes Then Exit Sub

        If My.Computer.FileSystem.DirectoryExists(DosyaMenu.AccessibleDescription & "\" & "Dosyadaki Tüm Evraklar") Then
            ' Err is cleared before each delete so that Err.Number reports only that deletion. A
            ' failure on the first folder is shown but does not prevent the second from being
            ' deleted.
            Err.Clear()
            ' DeleteAllContents removes the folder together with all files and subfolders inside
            ' it.
            My.Computer.FileSystem.DeleteDirectory(DosyaMenu.AccessibleDescription & "\" & "Dosyadaki Tüm Evraklar", DeleteDirectoryOption.DeleteAllContents)
            If Err.Number <> 0 Then MsgBox("'" & "Dosyadaki Tüm Evraklar" & "' klasörü silinirken hatalar oluştu." & vbCrLf & vbCrLf & Err.Number & vbCrLf & Err.Description, vbInformation, "Elreto Uzlaştırmacı Uygulaması")
        End If

        If My.Computer.FileSystem.DirectoryExists(DosyaMenu.AccessibleDescription & "\" & "Son Eklenen 20 Evrak") Then
            Err.Clear()
            My.Computer.FileSystem.DeleteDirectory(DosyaMenu.AccessibleDescription & "\" & "Son Eklenen 20 Evrak", DeleteDirectoryOption.DeleteAllContents)
            If Err.Number <> 0 Then MsgBox("'" & "Son Eklenen 20 Evrak" & "' klasörü silinirken hatalar oluştu." & vbCrLf & vbCrLf & Err.Number & vbCrLf & Err.Description, vbInformation, "Elreto Uzlaştırmacı Uygulaması")
        End If
    End Sub

    ''' <summary>
    ''' Only the extension date is required here; the case fields checked by the report handlers are
    ''' not.
    ''' </summary>
    Private Sub Mn_DosyaEksüre_Click(sender As Object, e As EventArgs) Handles Mn_DosyaEksüre.Click
        On Error Resume Next
        If Not CheckLisansAlarm() Then Exit Sub

        If ReplaceStr(ReplaceStr(txtEkSüreTarihi.Text, "_", ""), ".", "").Trim = "" Then
            MsgBox("Ek süre talebinizin tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtEkSüreTarihi.Focus()
            txtEkSüreTarihi.SelectAll()
            Exit Sub
        End If

        With BelgeMethodFrm
            ' All three buttons are enabled, so no branch of the chain matches and BelgeTip stays
            ' -1. As a result, the dialog is always shown and the user must pick the document
            ' method.
            .Button1.Enabled = True
            .Button2.Enabled = True
            .Button3.Enabled = True

            BelgeTip = -1
            If .Button1.Enabled And Not .Button2.Enabled And Not .Button3.Enabled Then
                BelgeTip = 0
            ElseIf Not .Button1.Enabled And .Button2.Enabled And Not .Button3.Enabled Then
                BelgeTip = 1
            ElseIf Not .Button1.Enabled And Not .Button2.Enabled And .Button3.Enabled Then
                BelgeTip = 2
            End If
            If BelgeTip < 0 Then
                .ShowDialog(Me)
                If BelgeTip < 0 Then Exit Sub
            End If
        End With

        InitUzatma(DosyaList.SelectedRow, BelgeTip)
    End Sub

    ''' <summary>
    ''' The folder path is built from MyDocumentsPath and the esasNo cell of the selected row. Rows
    ''' is indexed from zero, so SelectedRow is reduced by 1.
    ''' </summary>
    Private Sub Mn_DosyaOpen_Click(sender As Object, e As EventArgs) Handles Mn_DosyaOpen.Click
        On Error Resume Next

        Dim FolderPath As Object = ""

        ' "/" cannot appear in a Windows folder name, so it is replaced; for example, "12/345"
        ' becomes the folder "12-345".
        FolderPath = MyDocumentsPath & "\" & ReplaceStr(DosyaList.ListObject.Rows(DosyaList.SelectedRow - 1).Cells.Item("esasNo").Value.ToString(), "/", "-")
        ' A folder that has not been created yet makes the handler return silently.
        If Not My.Computer.FileSystem.DirectoryExists(FolderPath) Then Exit Sub
        ' The path is wrapped in quotes so that spaces in it do not split the argument passed to
        ' explorer.
        Shell("explorer """ & FolderPath & """", AppWinStyle.NormalFocus)
    End Sub

    Private Sub UpDown1_ValueChanged(sender As Object, e As EventArgs) Handles UpDown1.ValueChanged
        On Error Resume Next
        ' While NoLoad is set, value changes are ignored and nothing is recorded.
        If NoLoad Then Exit Sub
        ' When both IsI and isConnected hold, the change is queued through ProcessAdd as text. For
        ' example, a TC text of "X" and a value of 3 produce "İstatistikler Güncelleniyor-X-3".
        ' Otherwise it is stored through AddIstatistikData, with CInt rounding the Decimal value
        ' to an Integer.
        If IsI And isConnected Then
            ProcessAdd("İstatistikler Güncelleniyor-" & txtTC.Text & "-" & UpDown1.Value)
        Else
            AddIstatistikData(txtTC.Text, CInt(UpDown1.Value))
        End If
    End Sub

    Private Sub BtnOzet_Click(sender As Object, e As EventArgs) Handles BtnOzet.Click
        On Error Resume Next
        ' A second click on the button hides the open list instead of repositioning it.
        If OzetList.Visible Then
            OzetList.Visible = False
            Exit Sub
        End If

        ' The list is placed one pixel right of the button's left edge and one pixel below it, at
        ' a fixed 650 by 190 size. BringToFront keeps it above neighbouring controls.
        OzetList.Left = BtnOzet.Left + 1
        OzetList.Top = BtnOzet.Bottom + 1
        OzetList.Width = 650
        OzetList.Height = 190
        OzetList.BringToFront()
        OzetList.Visible = True
        OzetList.Focus()
    End Sub

    Private Sub BtnGelen_Click(sender As Object, e As EventArgs) Handles BtnGelen.Click
        On Error Resume Next

        ' Button text without "(" sends control to CheckGelen and stops here. Only text containing
        ' "(" leads on to loading and showing the panel.
        If InStr(1, BtnGelen.Text, "(") <= 0 Then
            CheckGelen()
            Exit Sub
        End If

        GetDataFromWeb(GetDataType.Gelen, "", "", "")
        ' GetDataFromWeb leaves its result in ResponseTxt. "NODATA", "CANCEL" or a set bCancelLoad
        ' ends the handler before the panel is shown.
        If ResponseTxt.ToString.Trim = "NODATA" Or ResponseTxt.ToString.Trim = "CANCEL" Then Exit Sub
        If bCancelLoad Then Exit Sub
        ' The incoming cases that CheckGelen left on the button are listed under it, each with its
        ' Ret and Kabul buttons, right-aligned with it as CheckGelen places it.
        GelenlerPanel()
        ' The panel's right edge is aligned with the button's right edge.
        PanelGelen.Left = BtnGelen.Right - PanelGelen.Width
        PanelGelen.BringToFront()
        PanelGelen.Visible = True
        ' The PanelChrome tab is selected before navigating, so the incoming-jobs page loads where
        ' the user can see it.
        TabMain.SelectedTab = TabMain.TabPages("PanelChrome")
        Chrome_Navigate("https://uzlastirmaci.uyap.gov.tr/gelenisler-page", True)
    End Sub

End Class
