' Checks a license-alarm value and, when it marks an expired 30-day trial or 1-year license,
' brings the form up, shows the application code in a message and calls the licensing link handler
' before returning False. A second routine walks the top level of AppPath on a background task. It
' hides every file except two listed names, and every folder whose name starts with Download or
' ChromeUserData. The form keeps handling messages while that task works, and the first failure it
' meets is passed to Err and logged after the task has finished.
Imports System.Data.SQLite
Imports Spire.Pdf
Imports System.IO
Imports System.IO.Compression
Imports System.Runtime.InteropServices
Imports System.Web.HttpUtility
Imports System.Management

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

#Region "Lisans Alarmı Hesaplamaları"
    ''' <summary>
    ''' Returns False only when LisansAlarm is exactly 30 or 365; any other value, including 0,
    ''' gives True. On Error Resume Next means a failing step is skipped and the rest of the branch
    ''' still runs.
    ''' </summary>
    Public Function CheckLisansAlarm() As Boolean
        '30 günlük veya 1 yıllık lisans alarm kontrolleri
        On Error Resume Next
        If LisansAlarm = 30 Then
            ' Clearing the background, showing and refreshing before MsgBox lets the modal message
            ' appear over a drawn form. The size handler is called directly with Nothing arguments
            ' to redo the panel layout first.
            Me.BackgroundImage = Nothing
            Me.Show()
            Me.Refresh()
            PanelT_ClientSizeChanged(Nothing, Nothing)
            MsgBox("30 günlük deneme sürümü kullanım hakkınız bitmiştir. Uygulamayı kullanmaya devam etmek istiyorsanız lütfen lisanslama işlemi yapınız." & vbCrLf & vbCrLf & _
                   "UYGULAMA KODU: " & vbCrLf & Kodum & vbCrLf & _
                   "(Uygulama kodunuz hafızaya alınmıştır)", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            ' Runs the licensing link handler directly, with no sender or event args, once the
            ' message is closed.
            LblLisans_LinkClicked(Nothing, Nothing)
            CheckLisansAlarm = False
        ElseIf LisansAlarm = 365 Then
            Me.BackgroundImage = Nothing
            Me.Show()
            Me.Refresh()
            PanelT_ClientSizeChanged(Nothing, Nothing)
            MsgBox("1 yıllık lisans kullanım hakkınız bitmiştir. Uygulamayı kullanmaya devam etmek istiyorsanız lütfen lisanslama işlemi yapınız." & vbCrLf & vbCrLf & _
                   "UYGULAMA KODU: " & vbCrLf & Kodum & vbCrLf & _
                   "(Uygulama kodunuz hafızaya alınmıştır)", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
            LblLisans_LinkClicked(Nothing, Nothing)
            CheckLisansAlarm = False
        Else
            CheckLisansAlarm = True
        End If
    End Function
#End Region
#Region "Gizli Dosya ve Klasörleri Oluştur"
    Private Sub HiddenContents()
        Dim HiddenDetector As Object
        Dim TaskError As Exception = Nothing
        ' The task writes TaskError from another thread, and it is read only after the task has
        ' been awaited below.
        Using Compuilations As Task = Task.Run(Sub()
                                                   Dim Files As String() = Directory.GetFiles(AppPath, "*", SearchOption.TopDirectoryOnly)
                                                   For FileIndex = 0 To Files.Length - 1
                                                       Dim FilePath As String = Files(FileIndex)
                                                       Try
                                                           ' Both names are compared after Trim and UpperText,
                                                           ' so the match depends on UpperText producing these
                                                           ' exact upper-case forms.
                                                           If UpperText(Path.GetFileName(FilePath).Trim, False) = "ELRETO.EXE" Or UpperText(Path.GetFileName(FilePath).Trim, False) = "ELRETO.PDB" Then
                                                               ' Assigning a single flag replaces every other
                                                               ' attribute, so a read-only or archive flag on the
                                                               ' file is cleared as well.
                                                               File.SetAttributes(FilePath, FileAttributes.Normal)
                                                           Else
                                                               File.SetAttributes(FilePath, FileAttributes.Hidden)
                                                           End If
                                                       Catch ex As Exception
                                                           ' Only the first failure is kept; later ones are
                                                           ' dropped and the loop goes on.
                                                           If TaskError Is Nothing Then TaskError = ex
                                                       End Try
                                                   Next
                                                   Dim Directries As String() = Directory.GetDirectories(AppPath, "*", SearchOption.TopDirectoryOnly)
                                                   For DirIndex = 0 To Directries.Length - 1
                                                       Dim DirPath As String = Directries(DirIndex)
                                                       ' InStr with CompareMethod.Text is case-insensitive
                                                       ' and is matched against the folder name alone, so
                                                       ' names that start with these, such as "Downloads",
                                                       ' are hidden too.
                                                       Dim DirName As String = "\" & Path.GetFileName(DirPath.Trim)
                                                       ' The leading backslash ties the match to the start
                                                       ' of the name: for "MyDownloads" DirName is
                                                       ' "\MyDownloads", which holds no "\Download", so
                                                       ' that folder stays visible.
                                                       If InStr(1, DirName, "\Download", CompareMethod.Text) > 0 Or InStr(1, DirName, "\ChromeUserData", CompareMethod.Text) > 0 Then
                                                           Dim f As New DirectoryInfo(DirPath)
                                                           Try
                                                               f.Attributes = FileAttributes.Hidden
                                                           Catch ex As Exception
                                                               If TaskError Is Nothing Then TaskError = ex
                                                           End Try
                                                       End If
                                                   Next
                                               End Sub)
            ' DoEvents keeps the form responsive while the task runs. bCancel only ends this loop
            ' and does not stop the task, which is still awaited before it is disposed.
            Do
                Application.DoEvents()
            Loop Until bCancel Or Compuilations.IsCompleted
            ' Disposing a Task that has not finished throws, so this wait must come before End
            ' Using, including when bCancel ended the loop early.
            DirectCast(Compuilations, IAsyncResult).AsyncWaitHandle.WaitOne()
        End Using
        ' SetProjectError loads the kept exception into Err, so the Err.Number check below also
        ' covers failures inside the task.
        If TaskError IsNot Nothing Then Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(TaskError)
        If Err.Number <> 0 Then
            HiddenDetector = ""
            ' With HiddenDetector empty, both IIf calls give "", so the logged context is just the
            ' method name, "HiddenContents".
            WriteLog(Err, HiddenDetector & IIf(HiddenDetector <> "", "(", "") & System.Reflection.MethodBase.GetCurrentMethod.Name & IIf(HiddenDetector <> "", ")", ""), "")
        End If
    End Sub
#End Region
End Class
