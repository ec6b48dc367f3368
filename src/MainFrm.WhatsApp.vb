' Adds menu handlers and a lookup routine to the main form. One handler checks that the case
' fields on the Genel tab are filled in, works out a document type from which BelgeMethodFrm
' button is enabled, and passes it with the selected row to InitRapor. Another forwards to the
' report-text button handler, and three open WhatsApp chats through the shell. GetOnlyTakipNo
' finds the takipno for an EvrakTree node from its tooltip, the SQLite ptt table or PDFs on disk,
' and starts a download of the node's files when none are on disk. Any number it finds is written
' back to the ptt table.
Imports System.Data.SQLite
Imports System.Drawing.Text
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome.ChromeDriverService
Imports Spire.Pdf
Imports System.Windows.Forms.ListView
Imports System.Data.SqlClient
Imports System.Text.Encoding

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the checks in a fixed order and stops at the first one that fails. A failed check shows
    ''' a message, switches to the Genel tab, focuses the field that needs input and exits without
    ''' building anything.
    ''' </summary>
    Private Sub Mn_KısmiEdimsiz_Click(sender As Object, e As EventArgs) Handles Mn_KısmiEdimsiz.Click
        ' Any runtime error in this handler is skipped, and execution goes on with the next
        ' statement instead of stopping.
        On Error Resume Next

        ' Nothing happens unless CheckLisansAlarm returns True.
        If Not CheckLisansAlarm() Then Exit Sub

        ' With And, the unit counts as missing only when both the investigation unit and the court
        ' are empty. One filled field is enough to pass.
        If txtSoruşturmaBirim.Text.Trim = "" And txtMahkeme.Text.Trim = "" Then
            MsgBox("Dosyanın ait olduğu birimi kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            TabDetay.SelectTab("Genel")
            txtSoruşturmaBirim.Focus()
            txtSoruşturmaBirim.SelectAll()
            Exit Sub
        Else
            If txtSoruşturmaNo.Text.Trim = "" And txtMahkemeNo.Text.Trim = "" Then
                MsgBox("Dosyanın soruşturma ya da esas numarasını kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                TabDetay.SelectTab("Genel")
                txtSoruşturmaNo.Focus()
                txtSoruşturmaNo.SelectAll()
                Exit Sub
            Else
                ' The date box holds mask characters, so "_" and "." are stripped before testing
                ' for empty. An untouched "__.__.____" becomes "" and fails, while "01.02.____"
                ' keeps its digits and passes.
                If ReplaceStr(ReplaceStr(txtRaporTarihi.Text, "_", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text).Trim = "" Then
                    MsgBox("Rapor tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")

                    TabDetay.SelectTab("Genel")
                    txtRaporTarihi.Focus()
                    txtRaporTarihi.SelectAll()
                    Exit Sub
                End If

                If ReplaceStr(ReplaceStr(txtGörevTarihi.Text, "_", "", 1, -1, CompareMethod.Text), ".", "", 1, -1, CompareMethod.Text).Trim = "" Then
                    MsgBox("Görevlendirme tarihini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")

                    TabDetay.SelectTab("Genel")
                    txtGörevTarihi.Focus()
                    txtGörevTarihi.SelectAll()
                    Exit Sub
                End If

                If txtSuç.Text.Trim = "" Then
                    MsgBox("Suç bilgisini kaydetmeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")

                    TabDetay.SelectTab("Genel")
                    txtSuç.Focus()
                    txtSuç.SelectAll()
                    Exit Sub
                End If

                ' Only index 4 of the result list lets the document be built. Any other selection,
                ' including none (-1), opens the drop-down for the user.
                If Not txtSonuç.SelectedIndex = 4 Then
                    MsgBox("Uzlaştırma sonuç bilgisini düzenlemeniz gerekiyor.", vbInformation, "Elreto Uzlaştırmacı Uygulaması")

                    TabDetay.SelectTab("Genel")
                    txtSonuç.Focus()
                    txtSonuç.DroppedDown = True
                    Exit Sub
                End If

            End If

        End If

        ' The three button states are set here and then decoded into BelgeTip. Exactly one enabled
        ' button maps to 0, 1 or 2, and any other combination leaves -1.
        BelgeMethodFrm.Button1.Enabled = False
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = False
        BelgeTip = -1
        ' With the states set just above, the second branch matches and BelgeTip becomes 1, so the
        ' dialog below is not shown.
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then
            BelgeTip = 0
        Else
            If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then
                BelgeTip = 1
            Else
                If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then
                    BelgeTip = 2
                End If
            End If
        End If

        If BelgeTip < 0 Then
            ' The dialog is expected to set BelgeTip. If it is still negative afterwards, the user
            ' made no choice and nothing is built.
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then
                Exit Sub
            End If
        End If

        InitRapor(DosyaList.SelectedRow, BelgeTip, 32, "")
    End Sub

    Private Sub Mn_Rapor_Click(sender As Object, e As EventArgs) Handles Mn_Rapor.Click
        ' Returns early when the menu item is disabled, so the report-text handler runs only when
        ' the item is available.
        If Not Mn_Rapor.Enabled Then Exit Sub
        BtnRaporMetni_Click(sender, New EventArgs)
    End Sub

    Private Sub Mn_WhatsAppTuran_Click(sender As Object, e As EventArgs) Handles Mn_WhatsAppEvnelor.Click
        On Error Resume Next

        ' UseShellExecute lets the shell open the URL with its registered handler. A launch
        ' failure is swallowed by On Error Resume Next, so the user sees nothing.
        Dim proc1 As ProcessStartInfo = New ProcessStartInfo
        proc1.WorkingDirectory = AppPath
        proc1.UseShellExecute = True
        proc1.FileName = "https://api.whatsapp.com/send/?phone=905550000001&text=Destek sorumlusu AHMET YILMAZ, Elreto Uzlaştırmacı Yazılımı hakkında size yardımcı olabilir.&type=phone_number&app_absent=0"
        System.Diagnostics.Process.Start(proc1)
    End Sub

    Private Sub Mn_WhatsAppYener_Click(sender As Object, e As EventArgs) Handles Mn_WhatsAppMelrelio.Click
        On Error Resume Next

        Dim proc1 As ProcessStartInfo = New ProcessStartInfo
        proc1.WorkingDirectory = AppPath
        proc1.UseShellExecute = True
        proc1.FileName = "https://api.whatsapp.com/send/?phone=905550000002&text=Yazılmcı MEHMET DEMİR, Elreto Uzlaştırmacı Yazılımı hakkında size yardımcı olabilir.&type=phone_number&app_absent=0"
        System.Diagnostics.Process.Start(proc1)
    End Sub

    Private Sub Mn_WhatsAppKöksal_Click(sender As Object, e As EventArgs) Handles Mn_WhatsAppLorroza.Click
        On Error Resume Next
        Dim proc1 As ProcessStartInfo = New ProcessStartInfo
        proc1.WorkingDirectory = AppPath
        proc1.UseShellExecute = True
        proc1.FileName = "https://api.whatsapp.com/send/?phone=905550000003&text=Pazarlama sorumlusu AYŞE KAYA, Elreto Uzlaştırmacı Yazılımı hakkında size yardımcı olabilir.&type=phone_number&app_absent=0"
        System.Diagnostics.Process.Start(proc1)
    End Sub

    ''' <summary>
    ''' Returns the takipno for gotnNode, or "" when none is found. It also returns "" when the
    ''' connectivity check fails, because control then falls straight through to Devam with FilePath
    ''' and oldPttNo both empty.
    ''' </summary>
    Private Function GetOnlyTakipNo(ByVal gotnNode As TreeNode) As String
        On Error Resume Next
        Dim od As Object
        Dim StatePath As String = ""
        Dim FilePath As String = ""
        Dim oldEvrakID As String = ""
        Dim oldPttNo As String = ""
        Dim Files As String()
        Dim Downloaded As Boolean = False

        ' IsI is a shared field, so callers elsewhere also see this check's result.
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")
        If Not IsI Then
        Else

            Dim jx() As String = Nothing
            jx = Split(gotnNode.ToolTipText, vbCrLf)
            ' Each tooltip line is read for its label. Split on ":" keeps only the text between
            ' the first and second colon, so "Evrak ID: 123" gives "123".
            For Each y In jx
                Application.DoEvents()
                ' Cancelling while DoEvents runs jumps to Devam with FilePath empty, which skips
                ' the disk scans.
                If bCancel Then GoTo Devam
                If Microsoft.VisualBasic.Left(y.Trim, Len("Evrak ID:")) = "Evrak ID:" Then
                    oldEvrakID = Split(y.Trim, ":")(1).Trim
                End If
                If Microsoft.VisualBasic.Left(y.Trim, Len("PTT Gönderi No:")) = "PTT Gönderi No:" Then
                    oldPttNo = Split(y.Trim, ":")(1).Trim
                End If
            Next

            ' Without an Evrak ID there is nothing to look up, so onEvrakDownload is cleared and
            ' the function returns "".
            If oldEvrakID = "" Then
                onEvrakDownload = False
            Else
                If oldEvrakID <> "" And oldPttNo.Trim = "" Then
                    Dim cmd As SQLiteCommand = New SQLiteCommand
                    cmd.Connection = Connection
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = "select takipno from ptt where eid=@eid limit 1"
                    cmd.Parameters.AddWithValue("@eid", oldEvrakID)
                    ' If no row matches, ExecuteScalar yields Nothing and ToString raises an
                    ' error. The error resumes past the assignment, so oldPttNo stays "".
                    oldPttNo = cmd.ExecuteScalar.ToString.Trim
                    cmd.Dispose()
                End If
                ' A number from the tooltip or the ptt table skips the disk work. FilePath is
                ' still "" here, so Devam goes straight to the insert.
                If oldPttNo.Trim <> "" Then
                    GoTo Devam
                End If

                ' Builds the node's folder path from its ancestors. A node under B under A under
                ' root gives "B", then "A\B", and the loop stops at root or at a node with no
                ' parent.
                od = gotnNode.Parent
                StatePath = FixPath(od.Text)
                Do
                    od = od.Parent
                    If od Is EvrakTree.Nodes.Item("root") Or od Is Nothing Then Exit Do
                    StatePath = FixPath(od.Text) & "\" & StatePath
                Loop

                FilePath = ""
                ' Finding any file whose name contains the ID leaves that file in FilePath. The
                ' jump then makes the Devam passes scan the existing files instead of downloading.
                Files = Directory.GetFiles(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & StatePath, "*" & oldEvrakID & "*.*", SearchOption.TopDirectoryOnly)
                For Each FilePath In Files
                    If FilePath.Trim <> "" Then
                        GoTo Devam
                    Else
                        FilePath = ""
                    End If
                Next

                FilePath = ""
                ' Path.GetDirectoryName drops the last folder, so this search looks one level
                ' above the node folder.
                Files = Directory.GetFiles(Path.GetDirectoryName(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & StatePath), "*" & oldEvrakID & "*.*", SearchOption.TopDirectoryOnly)
                For Each FilePath In Files
                    If FilePath.Trim <> "" Then
                        GoTo Devam
                    Else
                        FilePath = ""
                    End If
                Next

                ' FilePath is set to the folder so that it is non-empty. That lets the Devam
                ' passes scan whatever ends up there after this point.
                FilePath = MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & StatePath

                If oldPttNo <> "" Then
                    GoTo Devam
                End If

                ' Without a connection, or when CheckChrome fails, no download is tried. The
                ' passes still scan the folder set above.
                If Not isConnected Or Not CheckChrome(False, False) Then GoTo Devam

                ' Timers are paused for the download, and the object returned here is handed back
                ' to StartTimers so that the same timers resume.
                Dim TmToStop As Object = StopTimers()

                ' Every slot of DownloadNodes is cleared before the array is reset to a single
                ' element for the new download.
                Dim Lb As Integer = DownloadNodes.GetLowerBound(0)
                Dim Ub As Integer = DownloadNodes.GetUpperBound(0)
                For DownloadNodesK = Lb To Ub
                    DownloadNodes(DownloadNodesK) = Nothing
                Next
                DownloadNodes = Nothing
                ReDim DownloadNodes(0)

                ' The counters and RealEvrakIDPublic are reset before EvrakSaveProcess starts.
                ' This way, only an ID set during this call can drive the RealEvrakIDPublic
                ' passes.
                DownloadedCount = 0
                DownloadWillCount = GetSubNodesCount(gotnNode, False, 0, "")
                Downloading = ""
                RealEvrakIDPublic = ""
                EvrakSaveProcess(False)
                ' Downloaded enables the two RealEvrakIDPublic passes at Devam.
                Downloaded = True
                EvrakMenu.Tag = ""

                StartTimers(TmToStop)
            End If

            'Artık dosyaların kaydedilmesi bekleniyor. DownloadProcess False oluyorD.
        End If

Devam:
        ' Four passes run in order: the node folder by RealEvrakIDPublic, its parent folder, then
        ' both again by oldEvrakID. Each pass runs only while no number has been found. The
        ' RealEvrakIDPublic passes run only after a download in this call, and only when
        ' RealEvrakIDPublic is not empty.
        If FilePath.Trim <> "" Then
            If oldPttNo.Trim = "" And Downloaded And RealEvrakIDPublic.Trim <> "" Then
                FilePath = ""
                Files = Directory.GetFiles(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & StatePath, "*" & RealEvrakIDPublic & "*.*", SearchOption.TopDirectoryOnly)
                For Each FilePath In Files
                    If FilePath.Trim <> "" Then
                        ' Only PDFs are read. The extension loses its dot and is compared ignoring
                        ' case, so ".PDF" becomes "PDF" and matches "pdf". FilePath is cleared
                        ' after each file, so no path is carried into the next pass.
                        If oldPttNo = "" And StrComp(ReplaceStr(Path.GetExtension(FilePath), ".", "", 1, -1, CompareMethod.Text).Trim, "pdf", CompareMethod.Text) = 0 Then
                            If oldPttNo.Trim = "" Then
                                oldPttNo = GetTakipNo(FilePath)
                            End If
                        End If
                    End If
                    FilePath = ""
                Next
            End If

            If oldPttNo.Trim = "" And Downloaded And RealEvrakIDPublic.Trim <> "" Then
                FilePath = ""
                Files = Directory.GetFiles(Path.GetDirectoryName(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & StatePath), "*" & RealEvrakIDPublic & "*.*", SearchOption.TopDirectoryOnly)
                For Each FilePath In Files
                    If FilePath.Trim <> "" Then
                        If oldPttNo = "" And StrComp(ReplaceStr(Path.GetExtension(FilePath), ".", "", 1, -1, CompareMethod.Text).Trim, "pdf", CompareMethod.Text) = 0 Then
                            If oldPttNo.Trim = "" Then
                                oldPttNo = GetTakipNo(FilePath)
                            End If
                        End If
                    End If
                    FilePath = ""
                Next
            End If

            If oldPttNo.Trim = "" Then
                FilePath = ""
                Files = Directory.GetFiles(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & StatePath, "*" & oldEvrakID & "*.*", SearchOption.TopDirectoryOnly)
                For Each FilePath In Files
                    If FilePath.Trim <> "" Then
                        If oldPttNo = "" And StrComp(ReplaceStr(Path.GetExtension(FilePath), ".", "", 1, -1, CompareMethod.Text).Trim, "pdf", CompareMethod.Text) = 0 Then
                            If oldPttNo.Trim = "" Then
                                oldPttNo = GetTakipNo(FilePath)
                            End If
                        End If
                    End If
                    FilePath = ""
                Next
            End If

            If oldPttNo.Trim = "" Then
                FilePath = ""
                Files = Directory.GetFiles(Path.GetDirectoryName(MyDocumentsPath & "\" & FixPath(Split(EvrakTree.AccessibleDescription, "|")(0)) & "\" & StatePath), "*" & oldEvrakID & "*.*", SearchOption.TopDirectoryOnly)
                For Each FilePath In Files
                    If FilePath.Trim <> "" Then
                        If oldPttNo = "" And StrComp(ReplaceStr(Path.GetExtension(FilePath), ".", "", 1, -1, CompareMethod.Text).Trim, "pdf", CompareMethod.Text) = 0 Then
                            If oldPttNo.Trim = "" Then
                                oldPttNo = GetTakipNo(FilePath)
                            End If
                        End If
                    End If
                    FilePath = ""
                Next
            End If

        End If

        ' Stores the number paired with oldEvrakID. This also happens when the number came from
        ' the tooltip or the ptt table.
        If oldPttNo.Trim <> "" Then
            Dim cmd As SQLiteCommand = New SQLiteCommand
            cmd.Connection = Connection
            cmd.CommandType = CommandType.Text
            cmd.CommandText = "insert into ptt (eid,takipno) values (@eid,@takipno)"
            cmd.Parameters.AddWithValue("@eid", oldEvrakID)
            cmd.Parameters.AddWithValue("@takipno", oldPttNo.Trim)
            od = cmd.ExecuteNonQuery
            cmd.Dispose()
        End If

        ' Returns the number with spaces intact, though it was stored trimmed. It returns "" when
        ' no step found one.
        GetOnlyTakipNo = oldPttNo
    End Function

End Class
