Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' Starts the built program (src/bin/Debug/net48) the README's way in a folder of its own, and
''' finds and answers its windows with xdotool on the test's X display.
''' </summary>
Public NotInheritable Class AppRun
    Implements IDisposable

    Public Const Title As String = "Elreto Uzlaştırmacı Uygulaması"
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "elreto-" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Program As Process

    ''' <summary>database: bytes written as Elreto.db; files: names written beside it with "YES".</summary>
    Public Sub New(database As Byte(), ParamArray files As String())
        Dim build As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "src", "bin", "Debug", "net48"))
        For Each f As String In Directory.GetFiles(build, "*", SearchOption.AllDirectories)
            Dim target As String = Path.Combine(Folder, f.Substring(build.Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target)
        Next
        If database IsNot Nothing Then File.WriteAllBytes(Path.Combine(Folder, "Elreto.db"), database)
        For Each f As String In files
            File.WriteAllText(Path.Combine(Folder, f), "YES")
        Next
        Dim psi As New ProcessStartInfo("mono", "Elreto.exe") With {.WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        psi.EnvironmentVariables("LANG") = "tr_TR.UTF-8"
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        psi.EnvironmentVariables("TEMP") = Folder
        Program = Process.Start(psi)
        Program.BeginOutputReadLine()
    End Sub

    ''' <summary>The id of the program's window with this exact title, once it shows.</summary>
    Public Function WaitForWindow(windowTitle As String, seconds As Integer) As String
        Dim until As Date = Now.AddSeconds(seconds)
        Do While Now < until And Not Program.HasExited
            For Each id As String In Xdotool("search --name Elreto").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                If Xdotool("getwindowname " & id).Trim = windowTitle Then Return id
            Next
            Threading.Thread.Sleep(500)
        Loop
        Return Nothing
    End Function

    Public Sub PressEnter(windowId As String)
        Xdotool("windowfocus " & windowId & " key Return")
    End Sub

    ''' <summary>Types the text into the control that has the focus in the main window (on a try,
    ''' its title tells the trial's days left, "Deneme"), then leaves it with Tab.</summary>
    Public Sub TypeAndTab(text As String)
        Xdotool("search --name Deneme windowfocus %1 type --delay 50 " & text)
        Xdotool("key Tab")
    End Sub

    Public Function Query(sql As String, Optional file As String = "Elreto.db") As String
        Using c As New SQLiteConnection("Data Source=" & Path.Combine(Folder, file) & ";Version=3;Read Only=True;")
            c.Open()
            Using cmd As New SQLiteCommand(sql, c)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Private Shared Function Xdotool(args As String) As String
        Dim psi As New ProcessStartInfo("xdotool", args) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>The seed database that the program ships, with these statements run on it.</summary>
    Public Shared Function SeedWith(ParamArray statements As String()) As Byte()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, Global.Elreto.My.Resources.ElretoYedek)
        Using c As New SQLiteConnection("Data Source=" & file & ";Version=3;")
            c.Open()
            For Each sql As String In statements
                Using cmd As New SQLiteCommand(sql, c)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        SQLiteConnection.ClearAllPools()
        Dim bytes As Byte() = IO.File.ReadAllBytes(file)
        IO.File.Delete(file)
        Return bytes
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Program.HasExited Then Program.Kill()
        Program.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
