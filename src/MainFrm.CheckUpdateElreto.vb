Imports System.Data.SQLite
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.Xml
Imports System.Data.OleDb
Imports System.Text
Imports Spire.Pdf
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Management
Imports System.IO.Compression
Imports System.Globalization.CultureInfo
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.ApplicationServices
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks whether a newer build is published and, if the user agrees, downloads it into the
    ''' Update folder. It then writes a batch file that swaps the executables once this process
    ''' exits, logs a CLOSE event, starts the batch and ends the application. Every other path ends
    ''' at extaIt, which restores the title and the timers.
    ''' </summary>
    Private Sub CheckUpdateElreto()
        ' Under On Error Resume Next, a statement that fails is abandoned and the next one runs.
        ' For example, a version with fewer than four dotted parts leaves its variable holding its
        ' previous value.
        On Error Resume Next
        ' Exits before the title or the timers are touched, so this early exit has no state to
        ' restore.
        If IsInternet("uzlastirmaci.uyap.gov.tr") = False Then Exit Sub
        ' Removes any earlier " - Güncel sürüm kontrolü" suffix so that repeated calls do not
        ' stack suffixes in the title.
        If InStr(1, Me.Text, " - Güncel sürüm kontrolü", CompareMethod.Text) > 0 Then
            Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", CompareMethod.Text) - 1).Trim
        End If
        Me.Text = Me.Text & " - Güncel sürüm kontrolü [Veritabanı]..."


        ' The timer state returned here is handed back to StartTimers at extaIt.
        Dim bTimer2 = StopTimers()
        Dim sSunucu As String = ""

        ' The local version is read from the running executable's file version resource.
        Dim sEXEVersion As String = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe").FileVersion
        Dim sMyEXEVersion = sEXEVersion : sEXEVersion = Split(sEXEVersion, ".")(0).Trim.PadLeft(4, "0") &
            Split(sEXEVersion, ".")(1).Trim.PadLeft(4, "0") & Split(sEXEVersion, ".")(2).Trim.PadLeft(4, "0") & Split(sEXEVersion, ".")(3).Trim.PadLeft(4, "0")


        sSunucu = ""
        ' The old temporary copy is deleted first, so a failed download cannot leave an earlier
        ' version.txt to be read.
        If File.Exists(Path.GetTempPath & "\version.txt") = True Then File.Delete(Path.GetTempPath & "\version.txt")
        Dim b = DownloadFileFromWeb("http://updates.example/Files/version.txt", Path.GetTempPath & "\version.txt")
        If File.Exists(Path.GetTempPath & "\version.txt") = True Then
            sSunucu = ReplaceStr(File.ReadAllText(Path.GetTempPath & "\version.txt"), " ", "", , , CompareMethod.Text).Trim
        End If

        ' If the web file gave nothing, the version is read from the database instead. Removing
        ' the CSV header "EXEVersion" and the spaces leaves only the value.
        If sSunucu.ToString.Trim = "" Then
            sSunucu = ReplaceStr(ReplaceStr(GetResultFromElreto("get", "select top 1 EXEVersion from ugeneral", "csv", False).Result, "EXEVersion", "", , , CompareMethod.Text), " ", "", , , CompareMethod.Text).Trim
        End If
        ' When both sources are empty, no comparison is made and control falls through to extaIt.
        If sSunucu.ToString.Trim = "" Then
        Else
            ' Line breaks are stripped so that splitting on dots yields clean parts.
            sSunucu = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(sSunucu, vbCrLf, "", , , CompareMethod.Text), vbCr & vbLf, "", , , CompareMethod.Text), vbCr, "", , , CompareMethod.Text), vbLf, "", , , CompareMethod.Text), " ", "", , , CompareMethod.Text)
            ' The server version is packed the same way as the local one. sTemp keeps its dotted
            ' form for the message.
            Dim sTemp = sSunucu : sSunucu = Split(sSunucu, ".")(0).Trim.PadLeft(4, "0") &
            Split(sSunucu, ".")(1).Trim.PadLeft(4, "0") & Split(sSunucu, ".")(2).Trim.PadLeft(4, "0") & Split(sSunucu, ".")(3).Trim.PadLeft(4, "0")
            ' If packing produced nothing, the database is asked a second time, and the method
            ' gives up if that is also empty.
            If sSunucu.ToString.Trim = "" Then
                sSunucu = ""
                sSunucu = ReplaceStr(ReplaceStr(GetResultFromElreto("get", "select top 1 EXEVersion from ugeneral", "csv", False).Result, "EXEVersion", "", , , CompareMethod.Text), " ", "", , , CompareMethod.Text).Trim
                If sSunucu.ToString.Trim = "" Then GoTo extaIt
                sSunucu = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(sSunucu, vbCrLf, "", , , CompareMethod.Text), vbCr & vbLf, "", , , CompareMethod.Text), vbCr, "", , , CompareMethod.Text), vbLf, "", , , CompareMethod.Text), " ", "", , , CompareMethod.Text)
                sTemp = sSunucu : sSunucu = Split(sSunucu, ".")(0).Trim.PadLeft(4, "0") &
            Split(sSunucu, ".")(1).Trim.PadLeft(4, "0") & Split(sSunucu, ".")(2).Trim.PadLeft(4, "0") & Split(sSunucu, ".")(3).Trim.PadLeft(4, "0")
            End If

            ' An equal or lower server number counts as current, so the title only shows the
            ' version.
            If Val(sSunucu) <= Val(sEXEVersion) Then
                'güncel
                Me.Text = "Elreto Uzlaştırmacı Uygulaması... (Sürüm: " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "." & My.Application.Info.Version.Build.ToString & "." & My.Application.Info.Version.Revision.ToString & ")"
            Else
                Me.Text = "Elreto Uzlaştırmacı Uygulaması... (Sürüm: " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "." & My.Application.Info.Version.Build.ToString & "." & My.Application.Info.Version.Revision.ToString & ") Güncel Değil"
                Dim f = MsgBoxResult.Yes
                f = MsgBox("Veri sunucusunda, uygulamanın yeni bir güncel sürümü tespit edildi." & vbCrLf & "Mevcut Sürüm: " & sMyEXEVersion & vbCrLf & "Yeni Sürüm: " & sTemp & vbCrLf & vbCrLf & "Güncelleme yapılsın mı?", vbInformation + vbYesNo, "Elreto Uzlaştırmacı Uygulaması")
                ' Any answer other than Yes abandons the update.
                If f <> MsgBoxResult.Yes Then GoTo extaIt
                'guncelleme yapılacak
                If Not My.Computer.FileSystem.DirectoryExists(AppPath & "\Update") Then My.Computer.FileSystem.CreateDirectory(AppPath & "\Update")
                ' Removing both files first means that the existence check after the download
                ' reflects only this download.
                If My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") Then My.Computer.FileSystem.DeleteFile(AppPath & "\Update\Elreto.exe")
                If My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto_Old.exe") Then My.Computer.FileSystem.DeleteFile(AppPath & "\Update\Elreto_Old.exe")
                BackgroundImage = Nothing
                Me.Show()
                Me.StatusLabel4.Image = PicLoading.Image
                ' The status label is sized to its text plus 2 pixels, with a minimum width of 65.
                StatusLabel4.Width = IIf(TextRenderer.MeasureText("Güncel sürüm sunucudan alınıyor...", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Güncel sürüm sunucudan alınıyor...", StatusLabel4.Font).Width + 2)
                StatusLabel4.Text = "Güncel sürüm sunucudan alınıyor..."
                Me.Refresh()
                Activate()

                ' The new executable is saved beside the running one, in the Update folder.
                b = DownloadFileFromWeb("http://updates.example/Files/Elreto.exe", AppPath & "\Update\Elreto.exe")

                Me.StatusLabel4.Image = Nothing : StatusLabel4.Width = 65 : StatusLabel4.Text = "" : Me.Refresh()
                ' Without a downloaded file there is nothing to install.
                If Not File.Exists(AppPath & "\Update\Elreto.exe") Then GoTo extaIt

                If InStr(1, Me.Text, " - Güncel sürüm kontrolü", CompareMethod.Text) > 0 Then
                    Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", CompareMethod.Text) - 1).Trim
                End If
                Me.Text = Me.Text & " - Güncel sürüm kontrolü [Güncelleniyor]..."
                ' Waits until a cancel request, the file appearing, or 45 seconds having passed,
                ' whichever comes first.
                Dim timerA = Now
                Do
                    Application.DoEvents()
                Loop Until bCancel = True Or My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") = True Or Math.Abs(DateDiff(DateInterval.Second, timerA, Now)) >= 45
                If My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") = True Then
                    ' Waits until FileInUse reports the file free. There is no time limit, so only
                    ' bCancel can end this wait otherwise.
                    Do
                        Application.DoEvents()
                    Loop Until bCancel = True Or FileInUse(AppPath & "\Update\Elreto.exe") = False
                End If
                If bCancel = True Then GoTo extaIt
                If Not My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") Then GoTo extaIt

                ' The downloaded file must carry exactly the advertised server version, packed the
                ' same way, before it replaces anything.
                Dim myEXEVersion = FileVersionInfo.GetVersionInfo(AppPath & "\Update\Elreto.exe").FileVersion
                myEXEVersion = Split(myEXEVersion, ".")(0).Trim.PadLeft(4, "0") &
            Split(myEXEVersion, ".")(1).Trim.PadLeft(4, "0") & Split(myEXEVersion, ".")(2).Trim.PadLeft(4, "0") & Split(myEXEVersion, ".")(3).Trim.PadLeft(4, "0")
                If Val(myEXEVersion) <> Val(sSunucu) Then GoTo extaIt


                If Not My.Computer.FileSystem.DirectoryExists(AppPath & "\Update") Then My.Computer.FileSystem.CreateDirectory(AppPath & "\Update")
                ChDir(AppPath & "\Update")
                My.Computer.FileSystem.CurrentDirectory = AppPath & "\Update"

                If My.Computer.FileSystem.FileExists(AppPath & "\Update\autoupdate.bat") Then My.Computer.FileSystem.DeleteFile(AppPath & "\Update\autoupdate.bat")
                ' The batch waits 3 seconds so this process can exit. It moves the running exe to
                ' Update\Elreto_Old.exe, moves the new exe into AppPath, changes to that drive and
                ' folder, and starts the new exe.
                Dim sw As New System.IO.StreamWriter(AppPath & "\Update\autoupdate.bat", False, System.Text.Encoding.Default)
                sw.WriteLine("@echo off")
                sw.WriteLine("timeout /t 3")
                sw.WriteLine("attrib -r -s -h " & Chr(34) & To83(AppPath) & "\Elreto.exe" & Chr(34))
                sw.WriteLine("attrib -r -s -h " & Chr(34) & To83(AppPath) & "\Elreto_Old.exe" & Chr(34))
                sw.WriteLine("del " & Chr(34) & To83(AppPath) & "\Update\Elreto_Old.exe" & Chr(34))
                sw.WriteLine("move /Y " & Chr(34) & To83(AppPath) & "\Elreto.exe" & Chr(34) & " " & Chr(34) & To83(AppPath) & "\Update\Elreto_Old.exe" & Chr(34))
                sw.WriteLine("timeout /t 1")
                sw.WriteLine("move /Y " & Chr(34) & To83(AppPath) & "\Update\Elreto.exe" & Chr(34) & " " & Chr(34) & To83(AppPath) & "\Elreto.exe" & Chr(34))
                sw.WriteLine("timeout /t 1")
                ' Strings.Left(..., 2) takes the drive part, such as "C:", before the cd into the
                ' folder itself.
                sw.WriteLine("cd " & Chr(34) & Strings.Left(To83(AppPath), 2) & Chr(34))
                sw.WriteLine("cd " & Chr(34) & To83(AppPath) & Chr(34))
                sw.WriteLine("start " & To83(AppPath) & "\Elreto.exe")
                sw.WriteLine("timeout /t 1")
                sw.WriteLine("exit")
                sw.Close()

                buZaman = ""
                ' Gets the server time as dd.mm.yyyy hh:mi:ss (styles 104 and 108). If that is
                ' empty, the local clock is formatted in the same layout.
                buZaman = (New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text, .CommandText = "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman"}).ExecuteScalar
                If buZaman = "" Then buZaman = Now.Day.ToString.PadLeft(2, "0") & "." & Now.Month.ToString.PadLeft(2, "0") & "." & Now.Year.ToString & " " & Now.Hour.ToString.PadLeft(2, "0") & ":" & Now.Minute.ToString.PadLeft(2, "0") & ":" & Now.Second.ToString.PadLeft(2, "0")

                ' Clearing Err here means that the check below reacts only to a failure of the
                ' insert.
                Err.Clear()
                Dim cmdOlay As New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text,
                    .CommandText = "insert into olay (kod,zaman,olay,version,computername,username,ip,iopen) values (@kod,@zaman,'CLOSE',@version,@computername,@username,@ip,convert(datetime,'01.01.2000',104))"}
                cmdOlay.Parameters.AddWithValue("@kod", Kodum & "")
                cmdOlay.Parameters.AddWithValue("@zaman", buZaman & "")
                ' The version field records the change as "<old> > <new>" using the downloaded
                ' file's version.
                cmdOlay.Parameters.AddWithValue("@version", MyVer & " > " & FileVersionInfo.GetVersionInfo(AppPath & "\Update\Elreto.exe").FileVersion)
                cmdOlay.Parameters.AddWithValue("@computername", MyComputerName & "")
                cmdOlay.Parameters.AddWithValue("@username", MyUserName & "")
                cmdOlay.Parameters.AddWithValue("@ip", MyIP & "")
                cmdOlay.ExecuteNonQuery()
                ' When the insert fails, the error is logged and the existing CLOSE row for this
                ' kod is updated instead. Here the version field holds only MyVer.
                If Err.Number <> 0 Then
                    Dim who = ""
                    WriteLog(Err, who & IIf(who <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name &
                             IIf(who <> "", ")", ""), "")
                    cmdOlay = New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text,
                        .CommandText = "update olay set zaman=@zaman, version=@version, computername=@computername, username=@username, ip=@ip, iopen=convert(datetime,'01.01.2000',104) where kod=@kod and olay='CLOSE'"}
                    cmdOlay.Parameters.AddWithValue("@zaman", buZaman & "")
                    cmdOlay.Parameters.AddWithValue("@version", MyVer & "")
                    cmdOlay.Parameters.AddWithValue("@computername", MyComputerName & "")
                    cmdOlay.Parameters.AddWithValue("@username", MyUserName & "")
                    cmdOlay.Parameters.AddWithValue("@ip", MyIP & "")
                    cmdOlay.Parameters.AddWithValue("@kod", Kodum & "")
                    cmdOlay.ExecuteNonQuery()
                End If
                ' OPEN rows for this kod get iopen set to the same fixed datetime as the CLOSE
                ' entry.
                Dim cmdOpen As New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text, .CommandText = "update olay set iopen=convert(datetime,'01.01.2000',104) where kod=@kod and olay='OPEN'"}
                cmdOpen.Parameters.AddWithValue("@kod", Kodum & "")
                cmdOpen.ExecuteNonQuery()

                ' The batch runs without a window, with AppPath as its working directory.
                Dim upPro As New ProcessStartInfo With {
                    .WorkingDirectory = AppPath,
                    .UseShellExecute = False,
                    .FileName = AppPath & "\Update\autoupdate.bat",
                    .CreateNoWindow = True,
                    .WindowStyle = ProcessWindowStyle.Hidden
                }
                System.Diagnostics.Process.Start(upPro)

                ' Connections are closed and their pools cleared so that none stay open while the
                ' process ends and its files are replaced.
                ConnectionWeb.Close()
                SqlConnection.ClearAllPools()

                If Connection.State <> System.Data.ConnectionState.Closed Then Connection.Close()
                SQLiteConnection.ClearAllPools()

                ' End terminates the process right after Close, so the batch's moves run against
                ' an executable that is no longer running.
                Me.Close()
                End
            End If
        End If
        'update
extaIt:
        ' Reached by every path that does not end the program: the title suffix is removed and the
        ' saved timer state is restored.
        If InStr(1, Me.Text, " - Güncel sürüm kontrolü", CompareMethod.Text) > 0 Then
            Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", CompareMethod.Text) - 1).Trim
        End If
        StartTimers(bTimer2)
    End Sub

    ''' <summary>
    ''' Passing True sends WM_SETREDRAW with 0, which stops the window from repainting. Passing
    ''' False sends -1 to resume repainting and then calls RedrawWindow. Calls are expected in pairs
    ''' so that a window is not left frozen.
    ''' </summary>
    Public Sub FreezeWindow(ByVal hWnd As Long, Optional ByVal boolAction As Boolean = True)
        If boolAction = True Then
            SendMessage(hWnd, WM_SETREDRAW, 0&, 0&)
        Else
            SendMessage(hWnd, WM_SETREDRAW, -1&, 0&)
            RedrawWindow(hWnd, 0&, 0&, 129&)
        End If
    End Sub

    ''' <summary>
    ''' An in-place quicksort of vArray(l) through vArray(R), ascending by Val. Every swap is
    ''' mirrored in ChromeDriverLink, so that array must cover the same indexes and stays aligned
    ''' with vArray.
    ''' </summary>
    Private Sub SortChromeVersion(ByVal vArray() As String, ByVal l As Long, ByVal R As Long)
        Dim i As Long, j As Long, v
        i = l
        j = R
        ' The pivot index comes from floating division converted to Long, which rounds halves to
        ' even. For example, l=0 and R=3 gives 1.5, which becomes index 2.
        v = Val(vArray(((l + R) / 2)))
        While (i <= j)
            ' The i < R and j > l limits keep both scans inside the current range.
            While Val(vArray(i)) < v And i < R : i = i + 1 : End While
            While v < Val(vArray(j)) And j > l : j = j - 1 : End While
            If i <= j Then
                Dim iV = vArray(i) : vArray(i) = vArray(j) : vArray(j) = iV
                iV = ChromeDriverLink(i) : ChromeDriverLink(i) = ChromeDriverLink(j) : ChromeDriverLink(j) = iV
                i = i + 1 : j = j - 1
            End If
        End While
        ' Each side of the partition is sorted recursively, and a side with fewer than two
        ' elements is skipped.
        If l < j Then SortChromeVersion(vArray, l, j)
        If i < R Then SortChromeVersion(vArray, i, R)
    End Sub

End Class
