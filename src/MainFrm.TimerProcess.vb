' Runs the form's queue of portal data updates, one job per TimerProcess tick. Each ProcessList
' item is a string of hyphen-separated fields: a label whose ending selects the Güncelle method,
' followed by that method's arguments. The head item stays in the list while it runs and is
' removed afterwards. The parties job builds four follow-up jobs per party in the same format.
' bCancel and bCancelLoad are checked before and after each job, and BtnGüncelle_Click either
' hands a first job to ProcessAdd or, when it shows İptal, sets bCancelLoad.
Imports System.Data.SqlClient
Imports Spire.Pdf
Imports System.Drawing.Imaging
Imports System.Threading
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Interactions
Imports System.Net.Mail
Imports System.IO.Compression
Imports System.Management

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form



    Private Sub TimerProcess_Tick(sender As Object, e As EventArgs)
        ' Under Resume Next a failing statement is skipped. A malformed item, such as one with too
        ' few fields for its label, therefore skips its Güncelle call and is still removed further
        ' down.
        On Error Resume Next
        ' While OnProcess is true the tick does nothing, so no second job starts over a running
        ' one.
        If OnProcess Then Exit Sub

        ' The cancel-all button stays usable while either ProcessList or DList holds items.
        btnTümİptal.Enabled = ProcessList.Items.Count > 0 Or DList.Items.Count > 0

        ' bCancel stops both timers but leaves the queue in place.
        If bCancel Then
            TimerProcess.Enabled = False
            TimerMain.Enabled = False
            Exit Sub
        End If

        ' A pending load cancel resets the button and status, stops the timer and drops the head
        ' job.
        If bCancelLoad Then
            bCancelLoad = False
            btnGüncelle.Text = "Güncelle"
            TimerProcess.Enabled = False
            StatusLabel2.Image = Nothing
            StatusLabel2.AccessibleDescription = ""
            TimerCounter.Enabled = False
            StatusLabel2.Text = ""
            ProcessList.Items(0).Remove()
            Exit Sub
        End If

        ' An empty queue resets the same UI state and stops the timer until something enables it
        ' again.
        If ProcessList.Items.Count <= 0 Then
            bCancelLoad = False
            btnGüncelle.Text = "Güncelle"
            TimerProcess.Enabled = False
            StatusLabel2.Image = Nothing
            StatusLabel2.AccessibleDescription = ""
            TimerCounter.Enabled = False
            StatusLabel2.Text = ""
            Exit Sub
        End If

        ' The head item is only read here. It stays visible as the current job until it is removed
        ' after the work.
        Dim ProcessListN As Object = ProcessList.Items(0)

        StatusLabel2.Image = PicLoading.Image
        ' The start time is kept in the label's AccessibleDescription while TimerCounter runs, and
        ' both are cleared when the job ends.
        StatusLabel2.AccessibleDescription = Now
        TimerCounter.Enabled = True
        StatusLabel2.Text = Split(ProcessListN.Text, "-")(0)

        ' Each Like pattern starts with "*", so a label may carry a prefix. For example, "Ali Veli
        ' Telefonları Güncelleniyor-111-22-33" matches the Telefonları case and calls
        ' GüncelleTarafTelefon("111", "22", "33", True). The first matching case wins.
        Select Case True
            Case Split(ProcessListN.Text, "-")(0) Like "*Durum ve Komisyon Bilgisi Güncelleniyor"
                GüncelleDurum(Split(ProcessListN.Text, "-")(1), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Özet Bilgileri Güncelleniyor"
                GüncelleOzet(Split(ProcessListN.Text, "-")(1), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*İstatistikler Güncelleniyor"
                GüncelleIstatistik(Split(ProcessListN.Text, "-")(1), Split(ProcessListN.Text, "-")(2), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Dosya Listesi Güncelleniyor"
                GüncelleDosyaları(Split(ProcessListN.Text, "-")(1), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Reddiyatlar Güncelleniyor"
                GüncelleReddiyat(Split(ProcessListN.Text, "-")(1), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Dosya Talepleri Güncelleniyor"
                GüncelleTalep(Split(ProcessListN.Text, "-")(1), Split(ProcessListN.Text, "-")(2), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Dosya Evrakları Güncelleniyor"
                GüncelleEvrak(Split(ProcessListN.Text, "-")(1), Split(ProcessListN.Text, "-")(2), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Dosya Tarafları Güncelleniyor"
                GüncelleTaraf(Split(ProcessListN.Text, "-")(1), Split(ProcessListN.Text, "-")(2), True)

                ' After the parties are updated, the file's parties for this tcMe are read back to
                ' build per-party follow-up jobs.
                Dim SQLCommand = New SQLite.SQLiteCommand
                SQLCommand.Connection = Connection
                SQLCommand.CommandType = CommandType.Text
                ' Turkish letters are mapped to ASCII in ORDER BY. SQLite's default binary
                ' ordering would otherwise put, for example, "Şahin" after every Z name; with the
                ' mapping it sorts among the S names.
                SQLCommand.CommandText = "select adi,soyadi,guncelKisiKurumNo from Taraf where tcMe=@tcMe and dosyaId=@dosyaId " &
                    "order by replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(soyadi,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u')," &
                    "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(tarafSifati,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u')," &
                    "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(kisiKurumAdi,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u')"
                SQLCommand.Parameters.AddWithValue("@tcMe", Split(ProcessListN.Text, "-")(1))
                SQLCommand.Parameters.AddWithValue("@dosyaId", Split(ProcessListN.Text, "-")(2))
                Command = SQLCommand
                ' rd is shared, so any reader still open is closed before it is reused.
                If rd IsNot Nothing Then If Not rd.IsClosed Then rd.Close()
                ' A failed query leaves Err set, and its rows are then not read: under Resume Next a
                ' failing Read would enter the loop body again and again.
                Err.Clear()
                rd = Command.ExecuteReader
                If Err.Number = 0 AndAlso rd.HasRows Then
                    Do While rd.Read

                        ' Hyphens in the name become spaces so the new label cannot break the
                        ' field split. The fields that follow are tcMe, dosyaId and
                        ' guncelKisiKurumNo, matching the four-field cases below.
                        ProcessAdd((rd("adi").ToString & " " & rd("soyadi").ToString).Replace("-", " ") & " Telefonları Güncelleniyor-" & Split(ProcessListN.Text, "-")(1) & "-" & Split(ProcessListN.Text, "-")(2) & "-" & rd("guncelKisiKurumNo").ToString)
                        ProcessAdd((rd("adi").ToString & " " & rd("soyadi").ToString).Replace("-", " ") & " Adresleri Güncelleniyor-" & Split(ProcessListN.Text, "-")(1) & "-" & Split(ProcessListN.Text, "-")(2) & "-" & rd("guncelKisiKurumNo").ToString)
                        ProcessAdd((rd("adi").ToString & " " & rd("soyadi").ToString).Replace("-", " ") & " Cezaevi Bilgisi Güncelleniyor-" & Split(ProcessListN.Text, "-")(1) & "-" & Split(ProcessListN.Text, "-")(2) & "-" & rd("guncelKisiKurumNo").ToString)
                        ProcessAdd((rd("adi").ToString & " " & rd("soyadi").ToString).Replace("-", " ") & " Vasi Bilgisi Güncelleniyor-" & Split(ProcessListN.Text, "-")(1) & "-" & Split(ProcessListN.Text, "-")(2) & "-" & rd("guncelKisiKurumNo").ToString)

                    Loop
                End If
                ' The command is disposed; rd is left for the next close check.
                Command.Dispose()
            Case Split(ProcessListN.Text, "-")(0) Like "*Telefonları Güncelleniyor"
                GüncelleTarafTelefon(Split(ProcessListN.Text, "-")(1), Split(ProcessListN.Text, "-")(2), Split(ProcessListN.Text, "-")(3), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Adresleri Güncelleniyor"
                GüncelleTarafAdres(Split(ProcessListN.Text, "-")(1), Split(ProcessListN.Text, "-")(2), Split(ProcessListN.Text, "-")(3), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Cezaevi Bilgisi Güncelleniyor"
                GüncelleTarafCezaevi(Split(ProcessListN.Text, "-")(1), Split(ProcessListN.Text, "-")(2), Split(ProcessListN.Text, "-")(3), True)
            Case Split(ProcessListN.Text, "-")(0) Like "*Vasi Bilgisi Güncelleniyor"
                GüncelleTarafVasi(Split(ProcessListN.Text, "-")(1), Split(ProcessListN.Text, "-")(2), Split(ProcessListN.Text, "-")(3), True)
        End Select

        ' The flags are checked again after the job, so a cancel set while it ran takes effect
        ' before the next tick.
        If bCancel Then
            TimerProcess.Enabled = False
            TimerMain.Enabled = False
            Exit Sub
        End If

        If bCancelLoad Then
            bCancelLoad = False
            btnGüncelle.Text = "Güncelle"
            TimerProcess.Enabled = False
            StatusLabel2.Image = Nothing
            StatusLabel2.AccessibleDescription = ""
            TimerCounter.Enabled = False
            StatusLabel2.Text = ""
            ' The head item is still the job that just ran, so removing Items(0) drops it.
            ProcessList.Items(0).Remove()
            Exit Sub
        End If
        ' Removal happens only now, after the job completed without a cancel.
        ProcessListN.Remove()
        ProcessListN = Nothing

        StatusLabel2.Image = Nothing
        StatusLabel2.AccessibleDescription = ""
        TimerCounter.Enabled = False
        StatusLabel2.Text = ""

        ' The timer is stopped only when nothing is left; otherwise the next tick takes the new
        ' head item.
        If ProcessList.Items.Count <= 0 Then
            bCancelLoad = False
            btnGüncelle.Text = "Güncelle"
            TimerProcess.Enabled = False
        End If

        btnTümİptal.Enabled = ProcessList.Items.Count > 0 Or DList.Items.Count > 0
    End Sub

    Private Sub ProcessList_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ProcessList.ColumnClick
        On Error Resume Next
        ' The list toggles between a single 24-pixel row and four rows, and the arrow in the
        ' header shows which state it is in.
        If ProcessList.Height <= 24 Then
            ProcessList.Height = 24 * 4
            ProcessList.Columns.Item(0).Text = "▼ Sıradaki Portal Veri Güncellemeleri"
        Else
            ProcessList.Height = 24
            ProcessList.Columns.Item(0).Text = "▲ Sıradaki Portal Veri Güncellemeleri"
        End If
    End Sub

    Private Sub ProcessList_ClientSizeChanged(sender As Object, e As EventArgs) Handles ProcessList.ClientSizeChanged
        'En Iyi Genişlik Hesaplama.
        On Error Resume Next
        Dim Temp As Integer = ProcessList.ClientSize.Width
        ' The first column fills the client width less 25 pixels, and the second column is kept
        ' hidden at zero width.
        ProcessList.Columns(0).Width = Temp - 25
        ProcessList.Columns(1).Width = 0
        ProcessList_LocationChanged(sender, e)
    End Sub

    Private Sub BtnGüncelle_Click(sender As Object, e As EventArgs) Handles btnGüncelle.Click
        On Error Resume Next
        ' The same button acts as cancel. When its text is İptal it sets bCancelLoad, which the
        ' process tick acts on, and calls Chrome_Cancel.
        If btnGüncelle.Text = "İptal" Then
            bCancelLoad = True
            Chrome_Cancel()
            btnGüncelle.Text = "Güncelle"
            Exit Sub
        End If
        ' The job depends on the selected tab: Tab1 queues reddiyat, and any other tab queues the
        ' file list. Both take txtTC as their only argument, so that text must not contain "-".
        Select Case TabMain.SelectedTab.TabIndex
            Case TabMain.TabPages("Tab1").TabIndex
                ProcessAdd("Reddiyatlar Güncelleniyor-" & txtTC.Text)
            Case Else
                ProcessAdd("Dosya Listesi Güncelleniyor-" & txtTC.Text)
        End Select
    End Sub

End Class
