Imports System.Drawing.Drawing2D
Imports System.Security.Permissions
Imports System.Security.Principal
Imports System.Text
Imports System.Threading
Imports System.Runtime.InteropServices, System.Runtime.CompilerServices
Imports System.Data.SQLite

Imports System.IO.Compression
Imports System.Net.Dns

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks a web page for a newer build and, if the user agrees, downloads and extracts it. It
    ''' then writes a batch script that swaps the executables, records a CLOSE event on the server
    ''' and ends the process so the script can replace the running file. Under On Error Resume Next
    ''' a failing statement is skipped, so each stage re-checks the files on disk instead of relying
    ''' on earlier calls having worked.
    ''' </summary>
    Private Sub CheckUpdate()
        On Error Resume Next

        ' When IsInternet returns False the method returns before touching the title or the
        ' timers.
        If IsInternet("uzlastirmaci.uyap.gov.tr") = False Then Exit Sub
        ' The Update subfolder under AppPath holds the archive, the extracted executable and the
        ' generated batch file, so it must exist before any of them is written there.
        If My.Computer.FileSystem.DirectoryExists(AppPath & "\Update") = False Then My.Computer.FileSystem.CreateDirectory(AppPath & "\Update")

        ' Cuts off any earlier " - Güncel sürüm kontrolü" suffix (case-insensitive search) before
        ' appending a new one, so repeated runs do not stack suffixes on the title.
        If InStr(1, Me.Text, " - Güncel sürüm kontrolü", 1) > 0 Then Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", 1) - 1).Trim
        Me.Text = String.Concat(Me.Text, " - Güncel sürüm kontrolü [Veritabanı]...")

        ' The returned value is kept until the Final1 label, where it goes back to StartTimers;
        ' the End on the successful install path leaves without reaching that label.
        Dim cTimers As Object = StopTimers()

        Dim FVC As String = ""
        Dim FVCurrent As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe").FileVersion
        Dim FVCurrent1 As Object = FVCurrent
        FVCurrent = Split(FVCurrent, ".", , CompareMethod.Binary)(0).Trim.PadLeft(4, "0"c) & Split(FVCurrent, ".", , CompareMethod.Binary)(1).Trim.PadLeft(4, "0"c) & Split(FVCurrent, ".", , CompareMethod.Binary)(2).Trim.PadLeft(4, "0"c) & Split(FVCurrent, ".", , CompareMethod.Binary)(3).Trim.PadLeft(4, "0"c)

        Dim ClickOnceUpdateOffice As String = ""
        Dim ClickOnceUpdatePage As String = ""
        ' Two anchors are read from the returned page text: the one whose link text is "Version"
        ' gives the new version number in its href, and the one naming the zip archive gives the
        ' download URL.
        ClickOnceUpdatePage = GetResultFromWeb("https://downloads.example/elreto")
        If ClickOnceUpdatePage.Trim <> "" Then
            Dim ntx5number1, ntx5part1, ntx5part2 As Object
            ntx5number1 = 0
            ' InStr with compare mode 1 is case-insensitive and returns the 1-based position of
            ' the link text, or 0 when it is absent; FVC then stays empty and no update is
            ' offered.
            ntx5number1 = InStr(1, ClickOnceUpdatePage, ">Version</a>", 1)
            If ntx5number1 > 0 Then
                ' Walks backwards one character at a time to the nearest "<a href=" before the
                ' link text, so the href of that same anchor is taken even when other links come
                ' earlier in the page.
                For ntx5part1 = ntx5number1 To 1 Step -1
                    If StrComp(Mid(ClickOnceUpdatePage, ntx5part1, 8), "<a href=", 1) = 0 Then
                        FVC = Split(ReplaceStr(Mid(ClickOnceUpdatePage, ntx5part1 + 8, ntx5number1 - ntx5part1 - 8), Chr(34), ""), "style=", , 1)(0).Trim
                        Exit For
                    End If
                Next
            End If
            ntx5number1 = 0
            ntx5number1 = InStr(1, ClickOnceUpdatePage, ">Elreto.zip</a>", 1)
            If ntx5number1 > 0 Then
                For ntx5part2 = ntx5number1 To 1 Step -1
                    If StrComp(Mid(ClickOnceUpdatePage, ntx5part2, 8), "<a href=", 1) = 0 Then
                        ' Same extraction as for the version, giving the archive URL that
                        ' DownloadProgress receives below.
                        ClickOnceUpdateOffice = Split(ReplaceStr(Mid(ClickOnceUpdatePage, ntx5part2 + 8, ntx5number1 - ntx5part2 - 8), Chr(34), ""), "style=", , 1)(0).Trim
                        Exit For
                    End If
                Next
            End If

            ' Both the version and the download URL must have been found; otherwise control falls
            ' through to Final1 without any prompt.
            If FVC.ToString.Trim <> "" Then
                If ClickOnceUpdateOffice.ToString.Trim <> "" Then
                    ' Line breaks are stripped before splitting so that a newline inside the href
                    ' cannot end up in the last version part.
                    FVC = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(FVC, vbCrLf, ""), vbCr & vbLf, ""), vbCr, ""), vbLf, "")
                    Dim FVC1 As Object = FVC
                    FVC = Split(FVC, ".", , CompareMethod.Binary)(0).Trim.PadLeft(4, "0"c) & Split(FVC, ".", , CompareMethod.Binary)(1).Trim.PadLeft(4, "0"c) & Split(FVC, ".", , CompareMethod.Binary)(2).Trim.PadLeft(4, "0"c) & Split(FVC, ".", , CompareMethod.Binary)(3).Trim.PadLeft(4, "0"c)
                    ' An equal or older server version resets the title to the plain version
                    ' caption and skips the download.
                    If Val(FVC) <= Val(FVCurrent) Then
                        Me.Text = "Elreto Uzlaştırmacı Uygulaması... (Sürüm: " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "." & My.Application.Info.Version.Build.ToString & "." & My.Application.Info.Version.Revision.ToString & ")"
                        GoTo Final1
                    End If

                    Dim question As Object
                    Me.Text = "Elreto Uzlaştırmacı Uygulaması... (Sürüm: " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "." & My.Application.Info.Version.Build.ToString & "." & My.Application.Info.Version.Revision.ToString & ") Güncel Değil"
                    question = MsgBoxResult.Yes
                    ' Both versions are shown in their raw dotted form (FVCurrent1, FVC1), not as
                    ' the padded strings used for comparison.
                    question = MsgBox("Veri sunucusunda, uygulamanın yeni bir güncel sürümü tespit edildi." & vbCrLf _
                                      & "Mevcut Sürüm: " & FVCurrent1 & vbCrLf _
                                      & "Yeni Sürüm: " & FVC1 & vbCrLf _
                                      & vbCrLf & "Güncelleme yapılsın mı?", MsgBoxStyle.YesNo + MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    If question <> MsgBoxResult.Yes Then GoTo Final1
                    BackgroundImage = Nothing
                    Me.Show()
                    Me.StatusLabel4.Image = Me.PicLoading.Image
                    ' Sizes the status label to the message width plus 20 pixels, with a minimum
                    ' of 65; 65 is also the width restored when the update fails.
                    Me.StatusLabel4.Width = IIf(TextRenderer.MeasureText("Güncel sürüm sunucudan alınıyor...", StatusLabel4.Font).Width + 20 < 65, 65, TextRenderer.MeasureText("Güncel sürüm sunucudan alınıyor...", StatusLabel4.Font).Width + 20)
                    Me.StatusLabel4.Text = "Güncel sürüm sunucudan alınıyor..."
                    Refresh()

                    Activate()
                    ' Any earlier archive is deleted so that the existence test in the wait loop
                    ' below only passes once the new download has produced the file.
                    If System.IO.File.Exists(String.Concat(AppPath, "\Update\Elreto.zip")) = True Then System.IO.File.Delete(String.Concat(AppPath, "\Update\Elreto.zip"))
                    DownloadProgress(ClickOnceUpdateOffice, AppPath & "\Update\Elreto.zip", "Güncel Sürüm", ToolStripProgressBar1, True, True, True)

                    ' Spins with DoEvents so the form keeps responding until bCancel is set, the
                    ' archive appears, or 120 seconds pass; Math.Abs keeps the elapsed count
                    ' positive if the clock moves backwards.
                    Dim tme As Object = Now
                    Do
                        Application.DoEvents()
                    Loop Until bCancel = True Or System.IO.File.Exists(AppPath & "\Update\Elreto.zip") = True Or Math.Abs(DateDiff(DateInterval.Second, CType(tme, Date), Now)) >= 120

                    If System.IO.File.Exists(AppPath & "\Update\Elreto.zip") = True Then

                        ' The old executable is removed first because ExtractToDirectory throws
                        ' when a target file already exists, and the next wait loop tests for this
                        ' file appearing.
                        If System.IO.File.Exists(AppPath & "\Update\Elreto.exe") = True Then System.IO.File.Delete(AppPath & "\Update\Elreto.exe")
                        ZipFile.ExtractToDirectory(AppPath & "\Update\Elreto.zip", AppPath & "\Update")

                        tme = Now
                        Do
                            Application.DoEvents()
                        Loop Until bCancel = True Or System.IO.File.Exists(AppPath & "\Update\Elreto.exe") = True Or Math.Abs(DateDiff(DateInterval.Second, CType(tme, Date), Now)) >= 120

                        ' Only a present extracted executable leads to Devam; otherwise the status
                        ' bar is reset and the method ends at Final1.
                        If System.IO.File.Exists(AppPath & "\Update\Elreto.exe") = True Then GoTo Devam
                    End If

                    On Error Resume Next
                    Me.ToolStripProgressBar1.Visible = False
                    Me.StatusStrip1.Refresh()
                    Me.StatusLabel4.Image = Nothing
                    Me.StatusLabel4.Width = 65
                    Me.StatusLabel4.Text = ""
                    Refresh()

                    GoTo Final1

Devam:              On Error Resume Next
                    ' Replaces the title suffix with the "updating" state.
                    If InStr(1, Me.Text, " - Güncel sürüm kontrolü", 1) > 0 Then Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", 1) - 1).Trim
                    Me.Text = String.Concat(Me.Text, " - Güncel sürüm kontrolü [Güncelleniyor]...")

                    ' Waits up to 45 more seconds for the executable, then waits until FileInUse
                    ' reports it free, with bCancel as the only other way out, so the file is not
                    ' read while it is still being written.
                    tme = Now
                    Do
                        Application.DoEvents()
                    Loop Until bCancel = True Or My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") = True Or Math.Abs(DateDiff(DateInterval.Second, CType(tme, Date), Now)) >= 45

                    If My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") = True Then
                        Do
                            Application.DoEvents()
                        Loop Until bCancel = True Or FileInUse(AppPath & "\Update\Elreto.exe") = False
                    End If

                    If bCancel = True Then GoTo Final1
                    If My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") = False Then GoTo Final1
                    ' Re-reads the version stamped in the extracted file and stops when it differs
                    ' from the one advertised on the page, so a mismatched archive is never
                    ' installed.
                    Dim FVNew As Object = System.Diagnostics.FileVersionInfo.GetVersionInfo(AppPath & "\Update\Elreto.exe").FileVersion
                    FVNew = Split(FVNew, ".", , CompareMethod.Binary)(0).Trim.PadLeft(4, "0"c) & Split(FVNew, ".", , CompareMethod.Binary)(1).Trim.PadLeft(4, "0"c) & Split(FVNew, ".", , CompareMethod.Binary)(2).Trim.PadLeft(4, "0"c) & Split(FVNew, ".", , CompareMethod.Binary)(3).Trim.PadLeft(4, "0"c)
                    If Val(FVNew) <> Val(FVC) Then
                        GoTo Final1
                    End If
                    ' Both ways of setting the working directory point at the Update folder before
                    ' the batch file is written.
                    ChDir(AppPath & "\Update")
                    My.Computer.FileSystem.CurrentDirectory = AppPath & "\Update"

                    If My.Computer.FileSystem.FileExists(AppPath & "\Update\autoupdate.bat") = True Then
                        My.Computer.FileSystem.DeleteFile(AppPath & "\Update\autoupdate.bat")
                    End If
                    ' The script waits three seconds so this process can end, then clears
                    ' attributes on the installed and backup executables. It moves the running
                    ' executable into Update as the _Old backup, moves the new one into AppPath,
                    ' changes to the path's first two characters and then the full path, and
                    ' starts the new executable. Every path is passed through To83.
                    Dim sw As New System.IO.StreamWriter(AppPath & "\Update\autoupdate.bat", False, System.Text.Encoding.Default)
                    sw.WriteLine("@echo off")
                    sw.WriteLine("timeout /t 3")
                    sw.WriteLine("attrib -r -s -h " & Chr(34) & To83(AppPath) & "\" & "Elreto.exe" & Chr(34))
                    sw.WriteLine("attrib -r -s -h " & Chr(34) & To83(AppPath) & "\" & "Elreto_Old.exe" & Chr(34))
                    sw.WriteLine("del " & Chr(34) & To83(AppPath) & "\Update\" & "Elreto_Old.exe" & Chr(34))
                    sw.WriteLine("move /Y " & Chr(34) & To83(AppPath) & "\" & "Elreto.exe" & Chr(34) & " " & Chr(34) & To83(AppPath) & "\Update\" & "Elreto_Old.exe" & Chr(34))
                    sw.WriteLine("timeout /t 1")
                    sw.WriteLine("move /Y " & Chr(34) & To83(AppPath) & "\Update\" & "Elreto.exe" & Chr(34) & " " & Chr(34) & To83(AppPath) & "\" & "Elreto.exe" & Chr(34))
                    sw.WriteLine("timeout /t 1")
                    sw.WriteLine("cd " & Chr(34) & Microsoft.VisualBasic.Left(To83(AppPath), 2) & Chr(34))
                    sw.WriteLine("cd " & Chr(34) & To83(AppPath) & Chr(34))
                    sw.WriteLine("start " & To83(AppPath) & "\" & "Elreto.exe")
                    sw.WriteLine("timeout /t 1")
                    sw.WriteLine("exit")
                    sw.Close()

                    ' Asks the server for its time as dd.mm.yyyy hh:mi:ss (SQL Server styles 104
                    ' and 108); buZaman stays empty if the call fails.
                    buZaman = ""
                    Dim Result As Boolean = False
                    Dim andbyElreto As RESULTAREO = GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
                    If andbyElreto.Status = True And andbyElreto.RowNumber > 0 Then
                        m_rdRows = New String() {}
                        m_rdRows = Split(andbyElreto.Result, vbCrLf, , CompareMethod.Binary)
                        ' The loop starts at index 1, so the first line of the CSV result is never
                        ' read as data. Blank lines are skipped, and the value from the last
                        ' non-empty line is kept; an upper bound of 0 means a single line and no
                        ' value.
                        If m_rdRows.GetUpperBound(0) > 0 Then
                            Result = True
                            For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                                If m_rdRows(i).Trim = "" Then Continue For
                                If bCancel = True Or bCancelLoad Then GoTo Final1

                                buZaman = rdElreto(i, "buzaman")
                            Next
                        End If
                    End If
                    ' Falls back to local time in the same day.month.year hour:minute:second
                    ' layout, with each part except the year zero-padded to two digits.
                    If buZaman = "" Then buZaman = Now.Day.ToString.PadLeft(2, "0"c) & "." & Now.Month.ToString.PadLeft(2, "0"c) & "." & Now.Year.ToString & " " & Now.Hour.ToString.PadLeft(2, "0"c) & ":" & Now.Minute.ToString.PadLeft(2, "0"c) & ":" & Now.Second.ToString.PadLeft(2, "0"c)

                    Result = False
                    ' Records a CLOSE event whose version text is "old > new". Single quotes in
                    ' every value are doubled so that they stay inside the SQL string literals.
                    andbyElreto = GetResultFromElreto("set", "insert into olay (kod,zaman,olay,version,computername,username,ip,iopen) values ('" & Replace(Kodum, "'", "''") & "','" & Replace(buZaman, "'", "''") & "','CLOSE','" & Replace(MyVer, "'", "''") & " > " & Replace(System.Diagnostics.FileVersionInfo.GetVersionInfo(AppPath & "\Update\Elreto.exe").FileVersion, "'", "''") & "','" & Replace(MyComputerName, "'", "''") & "','" & Replace(MyUserName, "'", "''") & "','" & Replace(MyIP, "'", "''") & "'" & ",convert(datetime," & Chr(39) & "01.01.2000" & Chr(39) & ",104))", "csv", False)
                    If andbyElreto.Status = True And andbyElreto.RowNumber > 0 Then Result = True
                    ' When the insert is not confirmed (Status false or no rows reported), the
                    ' error is logged and the existing CLOSE row for this code is updated instead.
                    If Result = False Then
                        Dim sBlock As Object = ""
                        WriteLog(Err, sBlock & IIf(sBlock <> "", "(", "") & System.Reflection.MethodInfo.GetCurrentMethod.Name & IIf(sBlock <> "", ")", ""), "")


                        Result = False
                        andbyElreto = GetResultFromElreto("set", "update olay set zaman='" & Replace(buZaman, "'", "''") & "', version='" & Replace(MyVer, "'", "''") & "', computername='" & Replace(MyComputerName, "'", "''") & "', username='" & Replace(MyUserName, "'", "''") & "', ip='" & Replace(MyIP, "'", "''") & "', iopen=convert(datetime," & Chr(39) & "01.01.2000" & Chr(39) & ",104) where kod='" & Replace(Kodum, "'", "''") & "' and olay='CLOSE'", "csv", False)
                        If andbyElreto.Status = True And andbyElreto.RowNumber > 0 Then Result = True
                    End If
                    Result = False
                    ' Resets iopen on this code's OPEN row to the same fixed datetime written into
                    ' the CLOSE row.
                    andbyElreto = GetResultFromElreto("set", "update olay set iopen=convert(datetime," & Chr(39) & "01.01.2000" & Chr(39) & ",104) where kod='" & Replace(Kodum, "'", "''") & "' and olay='OPEN'", "csv", False)
                    If andbyElreto.Status = True And andbyElreto.RowNumber > 0 Then Result = True

                    ' Runs the batch file hidden with AppPath as the working directory; it is
                    ' started before the form closes, and its three-second timeout gives this
                    ' process time to exit.
                    Dim psi As New System.Diagnostics.ProcessStartInfo With {
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = False,
                        .FileName = AppPath & "\Update\autoupdate.bat",
                        .CreateNoWindow = True,
                        .WindowStyle = ProcessWindowStyle.Hidden
                    }
                    System.Diagnostics.Process.Start(psi)

                    ' The SQLite connection is closed and its pools are cleared so that no open
                    ' handles remain. The nonew file in AppPath is then made writable and deleted,
                    ' and Close followed by End terminates the process, so Final1 is never reached
                    ' on this path.
                    If Connection.State <> ConnectionState.Closed Then Connection.Close()
                    SQLiteConnection.ClearAllPools()
                    System.IO.File.SetAttributes(AppPath & "\nonew", System.IO.FileAttributes.Normal)
                    System.IO.File.Delete(AppPath & "\nonew")
                    Me.Close()
                    End
                End If
            End If
        End If

' This is the common exit: it strips the title suffix and restarts the timers with the value saved
' at the start.
Final1: If InStr(1, Me.Text, " - Güncel sürüm kontrolü", 1) > 0 Then Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", 1) - 1).Trim

        StartTimers(cTimers)
    End Sub
End Class
