' Prepares the process at startup and decides whether the main form may run. Main fixes the
' working directory to the executable's folder, swaps in a pre-build driver executable and reads a
' restart counter from TEMP. It then calls CheckDLL, which compares library files against a
' name=version list held in ResourceSet and may write bundled interop files; when any check
' reports a change, it restarts through a generated batch file instead of opening the form. State
' is shared through module fields: AppPath and RestartCount must be set by Main before CheckDLL
' reads them, and AllVersionArrayResource must be filled before GetDLLVersion is used.
' CheckStatusCode and ToUrl are standalone web helpers; To83 supplies space-free paths for the
' restart script.
Imports System.Runtime.InteropServices
Imports System.IO.Compression
Imports System.IO
Imports System.Security
Partial Module MainModule
    'Program Resources
#Region "Resources"
#End Region
    Public Sub Main()
        ' Any failing step, such as a locked file or a failed move, is skipped and startup goes on
        ' to the next line, so a file error here never stops the form from opening.
        On Error Resume Next
        ModeDemo = My.Computer.Keyboard.CtrlKeyDown ' Ctrl tuşu basılıysa demo moduna geçilecek. Ctrl tuşuna bastıktan sonra demo mod kapanıncaya ne kadar olduğuna bakılmaz.

        AppPath = IO.Path.GetDirectoryName(Application.ExecutablePath)
        ' The trailing backslash is removed so every later AppPath & "\name" has exactly one
        ' separator; for a root folder "C:\" becomes "C:" and "C:\chromedriver.exe" is still built
        ' correctly.
        If Mid(AppPath, Len(AppPath), 1) = "\" Then
            AppPath = Mid(AppPath, 1, Len(AppPath) - 1)
        End If
        ' Both calls set the process working directory, so relative paths used later resolve
        ' against the executable's folder rather than the folder the program was launched from.
        ChDir(AppPath)
        My.Computer.FileSystem.CurrentDirectory = AppPath
        ' A pre-build copy of the driver replaces the current one. The existing target is deleted
        ' first because File.Move throws when the destination already exists.
        If IO.File.Exists(AppPath & "\chromedriverbeforebuild.exe") Then
            If IO.File.Exists(AppPath & "\chromedriver.exe") Then IO.File.Delete(AppPath & "\chromedriver.exe")
            IO.File.Move(AppPath & "\chromedriverbeforebuild.exe", AppPath & "\chromedriver.exe")
        End If
        ' ChromeDriverExe is set whether or not the rename happened, so it always names the file
        ' in the application folder.
        ChromeDriverExe = AppPath & "\chromedriver.exe"


        ' RestartCount is carried across restarts in a counter file in TEMP. CheckDLL increments
        ' and rewrites it before each restart and deletes it when nothing changed. Val turns
        ' unreadable text into 0, so a damaged file counts as no restarts; text "2" gives 2.
        RestartCount = 0
        If IO.File.Exists(Environ("TEMP") & "\ElretoRestartCount") Then
            Dim vtxt = IO.File.ReadAllText(Environ("TEMP") & "\ElretoRestartCount").Trim
            RestartCount = Val(IO.File.ReadAllText(Environ("TEMP") & "\ElretoRestartCount").Trim)
        End If

        ' The library check must finish before any form is shown, because it can write files in
        ' AppPath and end the process through ReStartMe.
        Dim r As Boolean = CheckDLL(AppPath)
        ' Any DWFRM instance still alive after the check is closed, disposed and the field cleared
        ' before the main form starts.
        If DWFRM IsNot Nothing Then
            DWFRM.Close()
            DWFRM.Dispose()
            DWFRM = Nothing
        End If
        ' The attributes are reset to Normal first because File.Delete throws on a read-only file.
        If IO.File.Exists(AppPath & "\ElretoGüncelle.exe") Then
            IO.File.SetAttributes(AppPath & "\ElretoGüncelle.exe", IO.FileAttributes.Normal)
            IO.File.Delete(AppPath & "\ElretoGüncelle.exe")
        End If
        ' When the check reports a change, the main form is not run; only the message is shown and
        ' Main returns, which ends the program.
        If r Then
            MsgBox("Eklenti güncellemesi tamamlandı. Uygulama kapatılacak. Ardından tekrar açabilirsiniz", vbInformation, "Elreto Uzlaştırmacı Uygulaması")
        Else
            ' Visual styles must be enabled before the first form is created so its controls are
            ' drawn themed; Application.Run blocks until MainFrm closes.
            Application.EnableVisualStyles()
            Application.Run(MainFrm)
        End If
    End Sub
    ''' <summary>
    ''' Empty or whitespace-only input returns "" without encoding. Other input is form-encoded with
    ''' the original spacing kept, so "a b" becomes "a+b" and " a" becomes "+a".
    ''' </summary>
    Public Function ToUrl(uStr As String) As String
        If uStr.Trim = "" Then
            Return ""
        End If
        Return System.Web.HttpUtility.UrlEncode(uStr)
    End Function
    ''' <summary>
    ''' Runs the request on a worker task while the UI thread keeps pumping messages, and returns
    ''' True only for HTTP 200. GetResponse throws for error status codes and network failures; the
    ''' Catch turns those into False.
    ''' </summary>
    Public Function CheckStatusCode(iUrl As String) As Boolean
        Dim thr As System.Threading.Thread = Nothing
        Dim cReq As Net.WebRequest = Nothing
        Dim cStatusCode As Boolean = False
        ' bCancelLoad is cleared so a cancel from an earlier call cannot end this wait at once.
        ' bCancel is not cleared here, so if it is still set the loop exits on its first pass.
        bCancelLoad = False
        Using tsk As Threading.Tasks.Task = Threading.Tasks.Task.Run(Sub()
                                                                         Try
                                                                             Dim req = Net.HttpWebRequest.Create(iUrl)
                                                                             ' The request is stored outside the lambda so the UI
                                                                             ' thread can abort it when a cancel arrives.
                                                                             cReq = req
                                                                             Dim res As Net.HttpWebResponse = req.GetResponse()
                                                                             cStatusCode = (res.StatusCode = 200)
                                                                             req.Abort()
                                                                             req = Nothing
                                                                             res.Close()
                                                                             res.Dispose()
                                                                             res = Nothing
                                                                         Catch ex As Exception
                                                                             cStatusCode = False
                                                                         End Try
                                                                     End Sub)
            ' DoEvents keeps the form responsive and lets cancel handlers set bCancel or
            ' bCancelLoad while the worker blocks in GetResponse.
            Do
                Application.DoEvents()
            Loop Until bCancel Or bCancelLoad Or tsk.IsCompleted
            ' Abort makes the blocked GetResponse throw, the Catch ends the task, and Wait then
            ' returns. Waiting is needed because disposing a task that has not completed throws.
            If bCancel Or bCancelLoad Then
                If cReq IsNot Nothing Then cReq.Abort()
                tsk.Wait()
            End If
        End Using
        ' After a cancel this is False unless a 200 response had already arrived before the abort.
        Return cStatusCode
    End Function
    ''' <summary>
    ''' GetShortPathName fills a 250-space buffer and returns the number of characters written, and
    ''' Left keeps just those. For example, a path containing "Program Files" comes back in its 8.3
    ''' form without spaces. When the call fails it returns 0 and the result is "".
    ''' </summary>
    Public Function To83(lPath As String) As String
        Dim ShortPath As String
        ShortPath = Space(250)
        Dim RetVal As Integer
        RetVal = GetShortPathName(lPath, ShortPath, 250)
        To83 = Left(ShortPath, RetVal)
    End Function
    ''' <summary>
    ''' Writes a batch file that waits 3 seconds, starts the program again and exits, then ends this
    ''' process. The delay gives the process time to exit before the new instance starts.
    ''' </summary>
    Public Sub ReStartMe()
        On Error Resume Next
        ' Dir is given the hidden, system and read-only flags so an existing script is found
        ' whatever its attributes. Any error from the second delete after the first has succeeded
        ' is ignored under Resume Next.
        If Dir(AppPath & "\autoupdate.bat", FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive).Trim <> "" Then
            File.Delete(AppPath & "\autoupdate.bat")
            Kill(AppPath & "\autoupdate.bat")
        End If
        ' Encoding.Default writes the system ANSI code page, so no UTF-8 byte-order mark is placed
        ' before "@echo off". False overwrites any leftover script.
        Dim s = New StreamWriter(AppPath & "\autoupdate.bat", False, System.Text.Encoding.Default)
        s.WriteLine("@echo off")
        s.WriteLine("timeout /t 3")
        ' The short path is used so the start command needs no quotes even when AppPath contains
        ' spaces.
        s.WriteLine("start " & To83(AppPath & "\Elreto.exe"))
        s.WriteLine("timeout /t 1")
        s.WriteLine("exit")
        s.Close()
        ' With UseShellExecute off and CreateNoWindow on, the batch runs without a visible console
        ' window. WorkingDirectory makes the restarted program begin in AppPath.
        Dim p As New ProcessStartInfo With {
            .WorkingDirectory = AppPath,
            .UseShellExecute = False,
            .FileName = AppPath & "\autoupdate.bat",
            .CreateNoWindow = True,
            .WindowStyle = ProcessWindowStyle.Hidden
        }
        Process.Start(p)
        ' Application.Exit closes the forms, and End then terminates the process at once, so no
        ' caller code runs after a restart is scheduled.
        Application.Exit()
        End
    End Sub
    ' Check if there are any application-specific library updates
    Public Function CheckDLL(Optional dFolder As String = "") As Boolean
        ' Errors in any single check or write are skipped. Every check is a separate If, so all
        ' files are examined in one pass. A True from any of them sets result, and nothing resets
        ' it to False.
        On Error Resume Next
        ' An empty folder argument falls back to AppPath, which Main must already have set.
        If dFolder.Trim = "" Then dFolder = AppPath
        Dim waitStart As Object
        Dim result As Boolean = False
        ' AllVersions starts empty on each run. The resource text is split into one name=version
        ' line per element, and GetDLLVersion searches these lines later.
        AllVersions = ""
        AllVersionArrayResource = Split(ResourceSet.GetString("AllVersions").Trim, vbNewLine)
        ' Each call receives the folder and a file name relative to it. Only the returned Boolean
        ' matters here, and the order of the calls does not change result.
        If CheckDLLIOFile(dFolder, "System.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.Compression.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.Compression.FileSystem.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.Compression.ZipFile.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.FileSystem.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.FileSystem.DriveInfo.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.FileSystem.Primitives.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.FileSystem.Watcher.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.IsolatedStorage.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.MemoryMappedFiles.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.Pipes.dll") Then result = True
        If CheckDLLIOFile(dFolder, "System.IO.UnmanagedMemoryStream.dll") Then result = True
        If CheckDLLINFile(dFolder, "EntityFramework.dll") Then result = True
        If CheckDLLINFile(dFolder, "EntityFramework.SqlServer.dll") Then result = True
        If CheckDLLINFile(dFolder, "EntityFramework.SqlServer.xml") Then result = True
        If CheckDLLINFile(dFolder, "EntityFramework.xml") Then result = True
        If CheckDLLINFile(dFolder, "Microsoft.CSharp.dll") Then result = True
        If CheckDLLINFile(dFolder, "Microsoft.mshtml.dll") Then result = True
        If CheckDLLINFile(dFolder, "Microsoft.Win32.Primitives.dll") Then result = True
        If CheckDLLINFile(dFolder, "netstandard.dll") Then result = True
        If CheckDLLINFile(dFolder, "PresentationFramework.dll") Then result = True
        If CheckDLLINFile(dFolder, "Spire.Pdf.dll") Then result = True
        If CheckDLLINFile(dFolder, "Spire.Pdf.xml") Then result = True
        If CheckDLLINFile(dFolder, "System.AppContext.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.CodeDom.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Collections.Concurrent.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Collections.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Collections.NonGeneric.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Collections.Specialized.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ComponentModel.Annotations.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ComponentModel.Composition.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ComponentModel.DataAnnotations.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ComponentModel.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ComponentModel.EventBasedAsync.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ComponentModel.Primitives.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ComponentModel.TypeConverter.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Configuration.ConfigurationManager.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Configuration.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Configuration.Install.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Console.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Core.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Data.Common.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Data.DataSetExtensions.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Data.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Data.SqlClient.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Data.SQLite.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Data.SQLite.EF6.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Data.SQLite.Linq.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Data.SQLite.xml") Then result = True
        If CheckDLLINFile(dFolder, "System.Deployment.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.Contracts.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.Debug.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.FileVersionInfo.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.Process.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.StackTrace.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.TextWriterTraceListener.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.Tools.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.TraceSource.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Diagnostics.Tracing.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.DirectoryServices.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Drawing.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Drawing.Primitives.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Dynamic.Runtime.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Globalization.Calendars.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Globalization.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Globalization.Extensions.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Linq.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Linq.Expressions.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Linq.Parallel.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Linq.Queryable.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Management.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.Http.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.NameResolution.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.NetworkInformation.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.Ping.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.Primitives.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.Requests.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.Security.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.Sockets.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.WebHeaderCollection.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.WebSockets.Client.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Net.WebSockets.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Numerics.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ObjectModel.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Reflection.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Reflection.Extensions.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Reflection.Primitives.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Resources.Reader.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Resources.ResourceManager.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Resources.Writer.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.CompilerServices.VisualC.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.Extensions.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.Handles.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.InteropServices.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.InteropServices.RuntimeInformation.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.Numerics.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.Serialization.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.Serialization.Formatters.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.Serialization.Json.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.Serialization.Primitives.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Runtime.Serialization.Xml.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Security.Claims.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Security.Cryptography.Algorithms.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Security.Cryptography.Csp.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Security.Cryptography.Encoding.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Security.Cryptography.Primitives.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Security.Cryptography.X509Certificates.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Security.Principal.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Security.SecureString.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Text.Encoding.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Text.Encoding.Extensions.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Text.RegularExpressions.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Threading.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Threading.Overlapped.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Threading.Tasks.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Threading.Tasks.Parallel.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Threading.Thread.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Threading.ThreadPool.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Threading.Timer.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Transactions.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.ValueTuple.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Web.ApplicationServices.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Web.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Windows.Forms.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Xml.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Xml.Linq.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Xml.ReaderWriter.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Xml.XDocument.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Xml.XmlDocument.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Xml.XmlSerializer.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Xml.XPath.dll") Then result = True
        If CheckDLLINFile(dFolder, "System.Xml.XPath.XDocument.dll") Then result = True
        If CheckDLLINFile(dFolder, "WebDriver.dll") Then result = True
        If CheckDLLINFile(dFolder, "WebDriver.Extensions.dll") Then result = True
        If CheckDLLINFile(dFolder, "WebDriver.Support.dll") Then result = True
        If CheckDLLINFile(dFolder, "WebDriver.Support.xml") Then result = True
        If CheckDLLINFile(dFolder, "WebDriver.xml") Then result = True
        If CheckDLLINFile(dFolder, "WindowsBase.dll") Then result = True


        'Check file in x64 folder is existing
        If CheckDLLINFile(dFolder, "x64\SQLite.Interop.dll") Then
            result = True
        Else
            If Not IO.File.Exists(dFolder & "\x64\SQLite.Interop.dll") Then ' dFolder da kayıtlı değilse, dosya bulunamadı manasına gelir.
                Dim bArrayX64 As Byte()
                ' GetObject gives Nothing when the resource is absent; in that case nothing is
                ' written and the existence check that follows leaves result unchanged.
                bArrayX64 = ResourceSet.GetObject("SQLite_Interop64")
                If bArrayX64 IsNot Nothing Then
                    ' The file is written under AppPath while the existence checks use dFolder.
                    ' With the default dFolder these are the same folder.
                    If Not IO.Directory.Exists(AppPath & "\x64") Then IO.Directory.CreateDirectory(AppPath & "\x64")
                    IO.File.WriteAllBytes(AppPath & "\x64\SQLite.Interop.dll", bArrayX64)
                    bArrayX64 = Nothing
                    bArrayX64 = Nothing
                End If
                If IO.File.Exists(dFolder & "\x64\SQLite.Interop.dll") Then result = True
            End If
        End If
        ' Check file in x86 folder is existing
        If CheckDLLINFile(dFolder, "x86\SQLite.Interop.dll") Then
            result = True
        Else
            If Not IO.File.Exists(dFolder & "\x86\SQLite.Interop.dll") Then ' dFolder da kayıtlı değilse, dosya bulunamadı manasına gelir.
                Dim bArrayX86 As Byte()
                bArrayX86 = ResourceSet.GetObject("SQLite_Interop86")
                If bArrayX86 IsNot Nothing Then
                    If Not IO.Directory.Exists(AppPath & "\x86") Then IO.Directory.CreateDirectory(AppPath & "\x86")
                    IO.File.WriteAllBytes(AppPath & "\x86\SQLite.Interop.dll", bArrayX86)
                    bArrayX86 = Nothing
                    bArrayX86 = Nothing
                End If
                If IO.File.Exists(dFolder & "\x86\SQLite.Interop.dll") Then result = True
            End If
        End If
        ' The check form is closed and OnCheckDLL cleared before any restart or message, so
        ' neither is left set when the process ends.
        CheckDLLFrm.Close()
        OnCheckDLL = False
        If result Then
            ' A limit of three restarts in a row stops an endless restart loop. For example, a
            ' counter file holding 2 becomes 3 and triggers one more restart; a counter already at
            ' 3 shows this message and exits instead.
            If RestartCount >= 3 Then
                MsgBox("Gerekli dinamik bağlantı dosyaları güncellenemedi." & vbNewLine & vbNewLine &
                       "Uygulama klasöründe Update isimli bir klasör görüyorsanız, içindeki Elreto_Old.exe isimli dosyayı uygulama klasöründeki Elreto.exe dosyası ile değiştirin ve ismini tekrar Elreto.exe olarak düzenleyin. Ardından uygulamayı tekrar çalıştırın.", vbCritical, Application.ProductName & " (" & Application.ProductVersion & ")")
                Application.Exit()
                End
            End If
            ' The new count is saved before ReStartMe ends the process, so the next instance reads
            ' it in Main.
            RestartCount += 1
            IO.File.WriteAllText(Environ("TEMP") & "\ElretoRestartCount", RestartCount.ToString.Trim)
            ReStartMe()
        Else
            ' When nothing changed, the counter file is removed so the next start begins at 0.
            IO.File.Delete(Environ("TEMP") & "\ElretoRestartCount")
            ' This runs only under a debugger and only when CheckDLLVersion has collected
            ' versions. AllVersions then holds name=digits lines taken from the files on disk.
            If Diagnostics.Debugger.IsAttached And AllVersions.Trim <> "" Then
                IO.File.Delete(AppPath & "\AllVersions.txt")
                ' This waits until the old file is gone, or at most 5 seconds, before writing the
                ' new one.
                waitStart = Now : Do : Application.DoEvents() : Loop Until Not File.Exists(AppPath & "\AllVersions.txt") Or DateDiff(DateInterval.Second, waitStart, Now) >= 5
                IO.File.WriteAllText(AppPath & "\AllVersions.txt", AllVersions)
            End If
        End If
    End Function
    ' Get library version from resource file
    Public Function GetDLLVersion(dFileName As String) As String
        ' Searches the resource lines one by one. The part before "=" is compared
        ' case-insensitively with the file name, and the part after it is cut at the first space
        ' with all dots removed. For example, "WebDriver.dll=3.141.0 x" gives "31410". When no
        ' line matches or the list is empty, the result is "".
        On Error Resume Next
        If AllVersionArrayResource.Length <= 0 Then Return ""
        For x = AllVersionArrayResource.GetLowerBound(0) To AllVersionArrayResource.GetUpperBound(0)
            If StrComp(AllVersionArrayResource(x).Split("=")(0).Trim, dFileName.Trim, vbTextCompare) = 0 Then
                Return AllVersionArrayResource(x).Split("=")(1).Split(" ")(0).Trim.Replace(".", "").Trim.Replace(" ", "").Trim
            End If
        Next
        Return ""
    End Function
    ' Version check function for dynamic library files in use
    Public Function CheckDLLVersion(dFile As String) As Boolean
        ' Returns False only when the file is missing. Without a reference version or a file
        ' version it returns True, so nothing is updated; otherwise it compares the two digit
        ' strings as numbers.
        On Error Resume Next
        ' Dir returns "" when no file matches. Because the attribute flags are passed, hidden and
        ' system files still count as present.
        If Dir(dFile, FileAttribute.ReadOnly Or FileAttribute.Hidden Or FileAttribute.System Or FileAttribute.Archive).Trim = "" Then Return False
        Dim ResourceVersion = "", FileVersion As String = ""
        ' Under a debugger the reference version is read from the same file that is compared
        ' below, so every existing file counts as current, and its name and digits are added to
        ' AllVersions.
        If Diagnostics.Debugger.IsAttached Then
            ResourceVersion = FileVersionInfo.GetVersionInfo(dFile).FileVersion.Trim
            ResourceVersion = ResourceVersion.Split(" ")(0).Trim.Replace(".", "").Trim.Replace(" ", "").Trim
            AllVersions &= IIf(AllVersions.Trim <> "", vbNewLine, "") & IO.Path.GetFileName(dFile).Trim & "=" & ResourceVersion
        Else
            ' Outside a debugger the reference comes from the resource list, matched by file name
            ' without the folder.
            ResourceVersion = GetDLLVersion(IO.Path.GetFileName(dFile)).Trim
        End If
        If ResourceVersion.Trim = "" Then Return True ' Resource bulunamadı veya resource yoksa yükseltme yok kabulüyle güncel hbul edilecek.
        FileVersion = FileVersionInfo.GetVersionInfo(dFile).FileVersion.Trim
        FileVersion = FileVersion.Split(" ")(0).Trim.Replace(".", "").Trim.Replace(" ", "").Trim
        If FileVersion.Trim = "" Then Return True ' Dosya versionu yoksa yükseltme yok kabulüyle güncel bulunacka.
        ' Val compares the digit strings as numbers, so leading zeros make no difference.
        Return Val(FileVersion.Trim) = Val(ResourceVersion.Trim)
    End Function
End Module
