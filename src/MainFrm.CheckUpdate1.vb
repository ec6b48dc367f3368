Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO
Imports System.Text

Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' Runs the same update flow as CheckUpdate, but reads the version and the executable bytes
    ''' from the ugeneral table through ConnectionWeb instead of a web page. A refusal or failure
    ''' ends at eskiSurum, which trims the title and restarts the timers, while a successful install
    ''' ends the process instead.
    ''' </summary>
    Private Sub CheckUpdate1()
        On Error Resume Next

        ' Without a connection to the host the method returns before touching the title or the
        ' timers.
        If IsInternet("uzlastirmaci.uyap.gov.tr") Then
        Else
            Exit Sub
        End If

        If InStr(1, Me.Text, " - Güncel sürüm kontrolü", vbTextCompare) > 0 Then
            Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", vbTextCompare) - 1).Trim
        End If
        Me.Text &= " - Güncel sürüm kontrolü [Veritabanı]..."
        ' aa holds the StopTimers result until eskiSurum passes it to StartTimers.
        Dim aa = StopTimers()

        Dim SerVersion As String

        Dim myVersion As String = FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe").FileVersion
        Dim sMyVersion As String = myVersion
        myVersion = Split(myVersion, ".")(0).Trim.PadLeft(4, "0") &
                    Split(myVersion, ".")(1).Trim.PadLeft(4, "0") &
                    Split(myVersion, ".")(2).Trim.PadLeft(4, "0") &
                    Split(myVersion, ".")(3).Trim.PadLeft(4, "0")

        SerVersion = ""

        ' ConnectionWeb is used as it is, so it must already be open; on a closed connection
        ' ExecuteScalar throws and the error is skipped.
        Dim comCommand As New SqlCommand
        comCommand.Connection = ConnectionWeb
        comCommand.CommandType = CommandType.Text
        comCommand.CommandText = "select top 1 EXEVersion from ugeneral"
        ' ExecuteScalar returns the first column of the first row. If the call fails, SerVersion
        ' keeps the empty string assigned above and the check below jumps to eskiSurum.
        SerVersion = comCommand.ExecuteScalar
        If SerVersion.ToString.Trim = "" Then
            GoTo eskiSurum
        End If
        ' Removes CR and LF in every combination, so a version stored with a line break still
        ' splits into clean parts.
        SerVersion = ReplaceStr(ReplaceStr(ReplaceStr(ReplaceStr(SerVersion, vbCrLf, "", 1, -1, CompareMethod.Text), vbNewLine, "", 1, -1, CompareMethod.Text), vbCr, "", 1, -1, CompareMethod.Text), vbLf, "", 1, -1, CompareMethod.Text)

        Dim sPCVersion As String = SerVersion
        SerVersion = Split(SerVersion, ".")(0).Trim.PadLeft(4, "0") &
                     Split(SerVersion, ".")(1).Trim.PadLeft(4, "0") &
                     Split(SerVersion, ".")(2).Trim.PadLeft(4, "0") &
                     Split(SerVersion, ".")(3).Trim.PadLeft(4, "0")

        ' Uses the same padded numeric comparison as for the local version; an equal or older
        ' server version only refreshes the title.
        If Val(SerVersion) <= Val(myVersion) Then
            Me.Text = "Elreto Uzlaştırmacı Uygulaması" & "... " & "(" & "Sürüm: " & My.Application.Info.Version.Major.ToString + "." + My.Application.Info.Version.Minor.ToString + "." + My.Application.Info.Version.Build.ToString + "." + My.Application.Info.Version.Revision.ToString & ")"
        Else
            Me.Text = "Elreto Uzlaştırmacı Uygulaması" & "... " & "(" & "Sürüm: " & My.Application.Info.Version.Major.ToString + "." + My.Application.Info.Version.Minor.ToString + "." + My.Application.Info.Version.Build.ToString + "." + My.Application.Info.Version.Revision.ToString & ")" & " Güncel Değil"

            Dim response = MsgBoxResult.Yes
            response = MsgBox("Veri sunucusunda, uygulamanın yeni bir güncel sürümü tespit edildi." & vbNewLine &
                              "Mevcut Sürüm: " & sMyVersion & vbNewLine &
                              "Yeni Sürüm: " & sPCVersion & vbNewLine & vbNewLine &
                              "Güncelleme yapılsın mı?",
                              MsgBoxStyle.Information + MsgBoxStyle.YesNo,
                              "Elreto Uzlaştırmacı Uygulaması")
            ' A No answer leaves the title marked as out of date and goes to eskiSurum.
            If Not response = MsgBoxResult.Yes Then GoTo eskiSurum

            Me.BackgroundImage = Nothing
            Me.Show()
            If True Then
                StatusLabel4.Image = PicLoading.Image
                StatusLabel4.Width = If(TextRenderer.MeasureText("Güncel sürüm sunucudan alınıyor...", StatusLabel4.Font).Width + 20 < 65, 65, TextRenderer.MeasureText("Güncel sürüm sunucudan alınıyor...", StatusLabel4.Font).Width + 20)
                StatusLabel4.Text = "Güncel sürüm sunucudan alınıyor..."
            End If
            Me.Refresh()
            Me.Activate()
            ' Any reader still open on rdWeb is closed before a new one is opened on the same
            ' connection below.
            If rdWeb IsNot Nothing Then
                If Not rdWeb.IsClosed Then
                    rdWeb.Close()
                End If
                rdWeb = Nothing
            End If

            Dim bytes As Byte() = Nothing
            Dim bIsCopied As Boolean = False
            ' Removes earlier executables, then deletes the whole Update folder with its contents
            ' and recreates it empty. As a result, the later existence test for the new executable
            ' can only pass once this run has written it.
            If My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") Then
                My.Computer.FileSystem.DeleteFile(AppPath & "\Update\Elreto.exe")
            End If
            If My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto_Old.exe") Then
                My.Computer.FileSystem.DeleteFile(AppPath & "\Update\Elreto_Old.exe")
            End If
            If My.Computer.FileSystem.DirectoryExists(AppPath & "\Update") Then
                My.Computer.FileSystem.DeleteDirectory(AppPath & "\Update", FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If

            If Not My.Computer.FileSystem.DirectoryExists(AppPath & "\Update") Then
                My.Computer.FileSystem.CreateDirectory(AppPath & "\Update")
            End If
            If Not IO.Directory.Exists(AppPath & "\Update") Then
                IO.Directory.CreateDirectory(AppPath & "\Update")
            End If
            If IO.File.Exists(AppPath & "\Update\Elreto.exe") Then
                IO.File.Delete(AppPath & "\Update\Elreto.exe")
            End If
            If IO.File.Exists(AppPath & "\Update\Elreto_Old.exe") Then
                IO.File.Delete(AppPath & "\Update\Elreto_Old.exe")
            End If

            Dim bufReturn As String = ""
            ' SequentialAccess lets the binary column be streamed piece by piece with GetBytes,
            ' but columns must then be read in order, version (0) before file (1). The 240-second
            ' timeout allows for a large file.
            rdWeb = (New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text, .CommandTimeout = 240, .CommandText = "select top 1 EXEVersion, EXEFile from ugeneral"}).ExecuteReader(CommandBehavior.SequentialAccess)

            If rdWeb.HasRows Then
                ' From here on, errors jump to hata, which records the message and removes a
                ' partly written file.
                On Error GoTo hata
                rdWeb.Read()
                Dim myVersionNumber = rdWeb.GetString(0)

                Dim iBufferSize As Integer = 4096
                Dim dataIndex As Long = 0
                Dim bytesRead As Long = 0
                ' GetBytes with a Nothing buffer returns the total length of the field in bytes,
                ' which sizes the array and drives the progress bar.
                Dim fieldSize As Long = rdWeb.GetBytes(1, 0, Nothing, 0, 0)

                Dim myfs As FileStream = Nothing
                Dim mywriter As BinaryWriter = Nothing

                If fieldSize > 0 Then

                    ToolStripProgressBar1.Minimum = 0
                    ToolStripProgressBar1.Maximum = 100
                    ToolStripProgressBar1.Value = 0
                    ToolStripProgressBar1.Visible = True
                    StatusStrip1.Refresh()

                    ' The array holds exactly fieldSize bytes, so each read is capped at the
                    ' remaining count: with fieldSize 10000 the reads are 4096, 4096 and 1808
                    ' bytes.
                    ReDim bytes(fieldSize - 1)
                    While dataIndex < fieldSize
                        If fieldSize - dataIndex >= iBufferSize Then
                            ' bytesRead serves as both the column offset and the array index. It
                            ' grows by the full buffer size after each read, and it only
                            ' overshoots after the last, shorter chunk, when the loop ends anyway.
                            dataIndex = dataIndex + rdWeb.GetBytes(1, bytesRead, bytes, CInt(bytesRead), iBufferSize)
                        Else
                            dataIndex = dataIndex + rdWeb.GetBytes(1, bytesRead, bytes, CInt(bytesRead), CInt(fieldSize - dataIndex))
                        End If

                        'veriyi okuduktan sonra offset değerimizi, tampon kadar artırıyoruz
                        bytesRead += iBufferSize

                        ' Shows the percentage read plus one, capped at the bar maximum of 100;
                        ' for fieldSize 10000 the bar shows 42, 83, then 101 capped to 100.
                        Dim percentage As Long = Math.Round(dataIndex / (fieldSize / 100), 0) + 1
                        ToolStripProgressBar1.Value = IIf(percentage <= ToolStripProgressBar1.Maximum, percentage, ToolStripProgressBar1.Maximum)

                        StatusStrip1.Refresh()
                    End While

                    ' The file is written in one pass only after the whole column has been read.
                    ' bIsCopied marks success, and GoTo hata1 skips the cleanup under hata.
                    If dataIndex >= fieldSize Then
                        myfs = New FileStream(AppPath & "\Update\Elreto.exe", FileMode.OpenOrCreate, FileAccess.Write)
                        mywriter = New BinaryWriter(myfs)
                        mywriter.Write(bytes)
                        mywriter.Flush()

                        mywriter.Close()
                        myfs.Close()
                        bIsCopied = True
                        On Error Resume Next
                        GoTo hata1
                    Else
                        bufReturn = "Güncel sürümün boyutu tespit edilemedi."
                    End If
                Else
                    On Error Resume Next
                End If
hata:
                ' hata is reached either by an error in the download block or by falling through
                ' when the field is empty. A message already set is kept; otherwise the VB error
                ' text and number are stored.
                If bufReturn = "" Then
                    bufReturn = Err.Description & " (" & Err.Number & ")"
                End If
                On Error Resume Next
                ' Closing the writer and stream releases the file so that the partial executable
                ' can be deleted; On Error Resume Next covers the case where they were never
                ' created.
                mywriter.Close()
                myfs.Close()
                If IO.File.Exists(AppPath & "\Update\Elreto.exe") Then
                    IO.File.Delete(AppPath & "\Update\Elreto.exe")
                End If

            Else
                ' No row came back, so there is nothing to install.
                bufReturn = "Güncel sürüm bulunamadı."
            End If
hata1:
            On Error Resume Next
            ' Cleanup shared by both outcomes: the reader is closed and the status bar returns to
            ' its idle state.
            rdWeb.Close()
            ToolStripProgressBar1.Visible = False
            StatusStrip1.Refresh()
            StatusLabel4.Image = Nothing
            StatusLabel4.Width = 65
            StatusLabel4.Text = ""
            Me.Refresh()

            ' Installation continues only when the copy finished, at least 100 bytes arrived and
            ' the file is on disk. Otherwise, a recorded message is shown and control falls
            ' through to eskiSurum.
            If Not bIsCopied Or bytes.Length < 100 Or Not IO.File.Exists(AppPath & "\Update\Elreto.exe") Then
                If bufReturn <> "" Then
                    MsgBox("Güncel sürüm alınırken hata oluştu." & vbNewLine & vbNewLine & bufReturn, vbInformation, "Elreto Uzlaştırmacı Uygulaması")
                End If
            Else

                If InStr(1, Me.Text, " - Güncel sürüm kontrolü", vbTextCompare) > 0 Then
                    Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", vbTextCompare) - 1).Trim
                End If
                Me.Text &= " - Güncel sürüm kontrolü [Güncelleniyor]..."


                ' Uses the same waits as CheckUpdate: up to 45 seconds for the file, then until
                ' FileInUse reports it free or bCancel is set.
                Dim timer1 As Date = Now

                'Bu MB yüklenene dek bekler.
                Do
                    Application.DoEvents()
                Loop Until bCancel _
                    Or My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") _
                    Or Math.Abs(DateDiff(DateInterval.Second, timer1, Now)) >= 45

                If My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") Then
                    Do
                        Application.DoEvents()
                    Loop Until bCancel Or Not FileInUse(AppPath & "\Update\Elreto.exe")
                End If
                If bCancel Then GoTo eskiSurum

                If Not My.Computer.FileSystem.FileExists(AppPath & "\Update\Elreto.exe") Then GoTo eskiSurum

                ' The version stamped in the downloaded file must equal the EXEVersion value read
                ' earlier; a mismatch leaves the current installation untouched.
                Dim serFileVersion As String = FileVersionInfo.GetVersionInfo(AppPath & "\Update\Elreto.exe").FileVersion

                serFileVersion = Split(serFileVersion, ".")(0).Trim.PadLeft(4, "0") &
                                 Split(serFileVersion, ".")(1).Trim.PadLeft(4, "0") &
                                 Split(serFileVersion, ".")(2).Trim.PadLeft(4, "0") &
                                 Split(serFileVersion, ".")(3).Trim.PadLeft(4, "0")

                If Not Val(serFileVersion) = Val(SerVersion) Then GoTo eskiSurum

                If Not My.Computer.FileSystem.DirectoryExists(AppPath & "\Update") Then
                    My.Computer.FileSystem.CreateDirectory(AppPath & "\Update")
                End If
                ChDir(AppPath & "\Update")
                My.Computer.FileSystem.CurrentDirectory = AppPath & "\Update"

                If My.Computer.FileSystem.FileExists(AppPath & "\Update\autoupdate.bat") Then
                    My.Computer.FileSystem.DeleteFile(AppPath & "\Update\autoupdate.bat")
                End If

                ' Writes the same swap script as CheckUpdate: after three seconds the running
                ' executable becomes the _Old backup in Update, and the new one is moved into
                ' AppPath and started.
                Dim sw As New StreamWriter(AppPath & "\Update\autoupdate.bat", False, Encoding.Default)
                sw.WriteLine("@echo off")
                sw.WriteLine("timeout /t 3")
                sw.WriteLine("attrib -r -s -h """ & To83(AppPath) & "\Elreto.exe""")
                sw.WriteLine("attrib -r -s -h """ & To83(AppPath) & "\Elreto_Old.exe""")
                sw.WriteLine("del """ & To83(AppPath) & "\Update\Elreto_Old.exe""")
                sw.WriteLine("move /Y """ & To83(AppPath) & "\Elreto.exe"" """ & To83(AppPath) & "\Update\Elreto_Old.exe""")
                sw.WriteLine("timeout /t 1")
                sw.WriteLine("move /Y """ & To83(AppPath) & "\Update\Elreto.exe"" """ & To83(AppPath) & "\Elreto.exe""")
                sw.WriteLine("timeout /t 1")
                sw.WriteLine("cd """ & Strings.Left(To83(AppPath), 2) & """")
                sw.WriteLine("cd """ & To83(AppPath) & """")
                sw.WriteLine("start " & To83(AppPath) & "\Elreto.exe")
                sw.WriteLine("timeout /t 1")
                sw.WriteLine("exit")
                sw.Close()

                buZaman = ""
                ' Server time as dd.mm.yyyy hh:mi:ss; if the query fails, the local-time fallback
                ' below fills buZaman in the same layout.
                buZaman = (New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text, .CommandText = "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman"}).ExecuteScalar
                If buZaman = "" Then
                    buZaman = Now.Day.ToString.PadLeft(2, "0") + "." + Now.Month.ToString.PadLeft(2, "0") + "." + Now.Year.ToString + " " + Now.Hour.ToString.PadLeft(2, "0") + ":" + Now.Minute.ToString.PadLeft(2, "0") + ":" + Now.Second.ToString.PadLeft(2, "0")
                End If
                ' Clears any earlier error so that the Err.Number test after the insert reflects
                ' only the insert.
                Err.Clear()
                ' Parameters keep the values out of the SQL text, and If(x, "") substitutes an
                ' empty string for Nothing.
                Dim comOlay As New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text, .CommandText = "insert into olay (kod,zaman,olay,version,computername,username,ip,iopen) values (@kod,@zaman,'CLOSE',@version,@computername,@username,@ip,convert(datetime,'01.01.2000',104))"}
                comOlay.Parameters.AddWithValue("@kod", If(Kodum, ""))
                comOlay.Parameters.AddWithValue("@zaman", If(buZaman, ""))
                comOlay.Parameters.AddWithValue("@version", MyVer & " > " & FileVersionInfo.GetVersionInfo(AppPath & "\Update\Elreto.exe").FileVersion)
                comOlay.Parameters.AddWithValue("@computername", If(MyComputerName, ""))
                comOlay.Parameters.AddWithValue("@username", If(MyUserName, ""))
                comOlay.Parameters.AddWithValue("@ip", If(MyIP, ""))
                comOlay.ExecuteNonQuery()
                ' A failed insert is logged and the existing CLOSE row for this code is updated
                ' instead; the update stores MyVer alone rather than the "old > new" text.
                If Err.Number <> 0 Then
                    Dim buModule As String = ""
                    WriteLog(Err, buModule & IIf(buModule <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(buModule <> "", ")", ""), "")
                    comOlay = New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text, .CommandText = "update olay set zaman=@zaman, version=@version, computername=@computername, username=@username, ip=@ip, iopen=convert(datetime,'01.01.2000',104) where kod=@kod and olay='CLOSE'"}
                    comOlay.Parameters.AddWithValue("@zaman", If(buZaman, ""))
                    comOlay.Parameters.AddWithValue("@version", If(MyVer, ""))
                    comOlay.Parameters.AddWithValue("@computername", If(MyComputerName, ""))
                    comOlay.Parameters.AddWithValue("@username", If(MyUserName, ""))
                    comOlay.Parameters.AddWithValue("@ip", If(MyIP, ""))
                    comOlay.Parameters.AddWithValue("@kod", If(Kodum, ""))
                    comOlay.ExecuteNonQuery()
                End If

                'KODUN AÇILDIĞINI SIFIRLA -----------------------------------------------------------
                Dim comOpen As New SqlCommand With {.Connection = ConnectionWeb, .CommandType = CommandType.Text, .CommandText = "update olay set iopen=convert(datetime,'01.01.2000',104) where kod=@kod and olay='OPEN'"}
                comOpen.Parameters.AddWithValue("@kod", If(Kodum, ""))
                comOpen.ExecuteNonQuery()


                ' Starts the batch file hidden; the script waits three seconds before touching the
                ' executables, which leaves time for the shutdown below.
                Dim p As New ProcessStartInfo() With {
                    .WorkingDirectory = AppPath,
                    .UseShellExecute = False,
                    .FileName = AppPath & "\Update\autoupdate.bat",
                    .CreateNoWindow = True,
                    .WindowStyle = ProcessWindowStyle.Hidden
                }
                System.Diagnostics.Process.Start(p)

                ' The SQL Server and SQLite connections are both closed and their pools cleared.
                ' Connection.State is nonzero for any state other than Closed, so the test closes
                ' the connection whenever it is not already closed.
                ConnectionWeb.Close()
                SqlConnection.ClearAllPools()
                If Connection.State Then
                    Connection.Close()
                End If
                SQLiteConnection.ClearAllPools()

                ' The nonew file is made writable and deleted, then Close and End stop the process
                ' so that the script can replace the executable.
                File.SetAttributes(AppPath & "\nonew", FileAttributes.Normal)
                File.Delete(AppPath & "\nonew")

                Me.Close()
                End

            End If
        End If
eskiSurum:
        ' eskiSurum is reached on every path except a successful install; it strips the title
        ' suffix and restarts the timers with the value saved in aa.
        If InStr(1, Me.Text, " - Güncel sürüm kontrolü", vbTextCompare) > 0 Then
            Me.Text = Mid(Me.Text, 1, InStr(1, Me.Text, " - Güncel sürüm kontrolü", vbTextCompare) - 1).Trim
        End If

        StartTimers(aa)
    End Sub

End Class
