Imports System.IO
Imports System.Net.Mail
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports Spire.Pdf
Imports Spire.Pdf.Security
Imports Spire.Pdf.Annotations
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports Spire.Pdf.Texts
Imports System.Web
Imports System.Data.SQLite
Imports Spire.Pdf.General
Imports System.Math
Imports Microsoft.Win32

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "Elreto Uzlaştırmacı VT"

    ''' <summary>
    ''' Writes the bytes stored in the resource set under "ElretoYedek" to Elreto.db in AppPath,
    ''' replacing any file already there. When the resource is missing, nothing is written and the
    ''' form stays open. Errors are skipped line by line, so a failed write is not reported
    ''' directly. The FileExists check that follows is the only test of the outcome, and it closes
    ''' the form when no file exists.
    ''' </summary>
    Private Sub CreateSQLiteDatabase()
        On Error Resume Next

        Dim DBBytes As Byte() = CType(ResourceSet.GetObject("ElretoYedek"), Byte())

        If DBBytes Is Nothing Then Exit Sub
        System.IO.File.WriteAllBytes(AppPath & "\Elreto.db", DBBytes)

        If Not My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") Then
            MsgBox("Veri tabanı dosyası oluşturulamadı.", MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Replaces dbFile with a fresh copy of Elreto.db, opens ConnectionYedek on it and empties its
    ''' tables. It then reopens Connection on Elreto.db itself. Each failing step is skipped, so the
    ''' later steps run against whatever is on disk.
    ''' </summary>
    Private Sub CreateTempSQLiteCopy(dbFile As String)
        On Error Resume Next

        ChDir(AppPath)
        My.Computer.FileSystem.CurrentDirectory = AppPath
        ' Resets the attributes, such as read-only, so that DeleteFile can remove the file.
        If My.Computer.FileSystem.FileExists(dbFile) Then System.IO.File.SetAttributes(dbFile, System.IO.FileAttributes.Normal)
        ' The copy's connection is disposed and the pools cleared before the delete, because a
        ' pooled connection can still hold the file open and make the delete fail.
        If ConnectionYedek IsNot Nothing Then
            If ConnectionYedek.State = ConnectionState.Open Then ConnectionYedek.Close()
            ConnectionYedek.Dispose()
            ConnectionYedek = Nothing
        End If
        SQLiteConnection.ClearAllPools()
        My.Computer.FileSystem.DeleteFile(dbFile)
        ' Connection has Elreto.db open, and that file is the source of the copy, so it is closed
        ' first. It is set to Nothing only further down, just before it is reopened.
        If Connection IsNot Nothing Then
            If Connection.State = ConnectionState.Open Then Connection.Close()
            SQLiteConnection.ClearAllPools()
            If Connection IsNot Nothing Then Connection.Dispose()
        End If
        ' Without the overwrite argument, CopyFile raises when dbFile still exists. The copy is
        ' therefore made only if the delete above worked. Otherwise the older file is kept and
        ' emptied below.
        My.Computer.FileSystem.CopyFile(AppPath & "\Elreto.db", dbFile)

        Dim sCaller As Object

        If My.Computer.FileSystem.FileExists(dbFile) Then
            If ConnectionYedek IsNot Nothing Then
                If ConnectionYedek.State = ConnectionState.Open Then ConnectionYedek.Close()
                If ConnectionYedek IsNot Nothing Then ConnectionYedek.Dispose()
            End If
            ConnectionYedek = Nothing
            ConnectionYedek = New SQLiteConnection("Data Source=" & dbFile & ";Version=3;Pooling=True;Max Pool Size=200;")
            ' Clearing Err makes the log entry and the message describe an Open failure rather
            ' than an error skipped earlier.
            Err.Clear()
            ConnectionYedek.Open()
            If ConnectionYedek.State <> ConnectionState.Open Then
                sCaller = ""
                ' sCaller is empty, so both IIf parts add nothing and the log key is just this
                ' method's name.
                WriteLog(Err, sCaller & IIf(sCaller <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sCaller <> "", ")", ""), "")
                MsgBox("Yedek veri dosyasına erişilemiyor..." & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
            Else

                ' Deletes every row from each of ten tables in turn, so the copy keeps its schema
                ' but no data. A failing delete, such as one on a missing table, is skipped and
                ' the remaining deletes still run.
                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from Dosya"
                    CMD.ExecuteNonQuery()
                End Using
                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from Istatistik"
                    CMD.ExecuteNonQuery()
                End Using
                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from kod"
                    CMD.ExecuteNonQuery()
                End Using

                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from Komisyon"
                    CMD.ExecuteNonQuery()
                End Using
                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from Ozet"
                    CMD.ExecuteNonQuery()
                End Using
                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from Reddiyat"
                    CMD.ExecuteNonQuery()
                End Using
                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from Savcılar"
                    CMD.ExecuteNonQuery()
                End Using
                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from Talep"
                    CMD.ExecuteNonQuery()
                End Using

                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from Taraf"
                    CMD.ExecuteNonQuery()
                End Using

                Using CMD As New SQLiteCommand()
                    CMD.Connection = ConnectionYedek
                    CMD.CommandType = CommandType.Text
                    CMD.CommandText = "delete from TC"
                    CMD.ExecuteNonQuery()
                End Using

                If Connection IsNot Nothing Then
                    If Connection.State = ConnectionState.Open Then Connection.Close()
                    SQLiteConnection.ClearAllPools()
                    If Connection IsNot Nothing Then Connection.Dispose()
                End If
                Connection = Nothing
                ' Unlike the copy's connection string, this one sets no pooling options.
                Connection = New SQLiteConnection("Data Source=" & AppPath & "\Elreto.db;Version=3;")
                Err.Clear()
                Connection.Open()
                If Connection.State <> ConnectionState.Open Then
                    sCaller = ""
                    WriteLog(Err, sCaller & IIf(sCaller <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod().Name & IIf(sCaller <> "", ")", ""), "")
                    MsgBox("Veri dosyasına erişilemiyor..." & vbCrLf & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the driver installer matching the OS bitness runs and exits with 0,
    ''' or with 3010, the Windows Installer code for success that needs a restart. It returns False
    ''' on cancel, when no installer file exists, or on any other exit code. A file missing or no
    ''' larger than 3,900,000 bytes is deleted and downloaded again.
    ''' </summary>
    Private Function CheckSQLDriver() As Boolean
        On Error Resume Next

        Dim strDownloadLink As String = "", sFile As String = "", lWaitTime1 As Object

        If Environment.Is64BitOperatingSystem Then
            strDownloadLink = "https://download.microsoft.com/download/A/9/8/A98CF446-A38E-4B0A-A967-F93FAB474AE0/en-US/18.6.0.0/x64/msoledbsql.msi"
            sFile = AppPath & "\msoledbsql64.msi"
        Else
            strDownloadLink = "https://download.microsoft.com/download/A/9/8/A98CF446-A38E-4B0A-A967-F93FAB474AE0/en-US/18.6.0.0/x86/msoledbsql.msi"
            sFile = AppPath & "\msoledbsql32.msi"
        End If
        If Not My.Computer.FileSystem.FileExists(sFile) Or My.Computer.FileSystem.GetFileInfo(sFile).Length <= 3900000 Then
            If My.Computer.FileSystem.FileExists(sFile) Then My.Computer.FileSystem.DeleteFile(sFile)
            bCancelDownload = False
            DownloadProgress(strDownloadLink, sFile, "Veri tabanı sürücüleri", ToolStripProgressBar1, True, True, True)

            ' Pumps UI messages for up to 3 seconds while waiting for the file to appear. The
            ' second loop then waits up to 3 more seconds for the file to stop being in use. A
            ' cancel flag ends either loop at once.
            lWaitTime1 = Now
            Do
                Application.DoEvents()
            Loop Until (bCancel Or bCancelDownload) Or My.Computer.FileSystem.FileExists(sFile) Or DateDiff(DateInterval.Second, lWaitTime1, Now) >= 3

            lWaitTime1 = Now
            Do
                Application.DoEvents()
            Loop Until (bCancel Or bCancelDownload) = True Or FileInUse(sFile) = False Or DateDiff(DateInterval.Second, lWaitTime1, Now) >= 3
        End If

        If bCancel Or bCancelDownload Then
            CheckSQLDriver = False
        Else
            If My.Computer.FileSystem.FileExists(sFile) Then
                Me.BackgroundImage = Nothing
                Me.Show()
                Me.Refresh()
                ' The label is as wide as its text plus 2 px, but never under 65 px, the width it
                ' returns to once the install ends.
                StatusLabel4.Width = IIf(TextRenderer.MeasureText("Veri tabanı sürücüleri kuruluyor...", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Veri tabanı sürücüleri kuruluyor...", StatusLabel4.Font).Width + 2)
                StatusLabel4.Text = "Veri tabanı sürücüleri kuruluyor..."
                ' The runas verb with UseShellExecute makes Windows ask for elevation. The
                ' arguments request an unattended install with no automatic restart.
                Dim startInfo As New ProcessStartInfo() With {
                        .Verb = "runas",
                        .Arguments = " /passive /norestart",
                        .WorkingDirectory = AppPath,
                        .UseShellExecute = True,
                        .FileName = sFile
                    }
                Dim installerProcess As System.Diagnostics.Process = System.Diagnostics.Process.Start(startInfo)
                ' Blocks the UI thread until the installer exits. If elevation is refused,
                ' Process.Start raises and the error is skipped, leaving installerProcess Nothing.
                ' The AndAlso test below then yields False.
                installerProcess.WaitForExit()

                StatusLabel4.Width = 65
                StatusLabel4.Text = ""
                CheckSQLDriver = (installerProcess IsNot Nothing AndAlso (installerProcess.ExitCode = 0 OrElse installerProcess.ExitCode = 3010))
            Else
                CheckSQLDriver = False
            End If
        End If
    End Function

#End Region

End Class
