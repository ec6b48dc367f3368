' Asks curl, through an authenticated HTTP proxy, for a URL's response headers and returns the
' number in its Content-Length header, or 0 if none is found. The proxy user name and password
' come from the ugeneral table via GetResultFromElreto and rdElreto. curl's output and error text
' are written to a scratch file in the curl folder named after the URL's file name, then read back
' and deleted. QuoteArg wraps the credentials and URL so each reaches curl as a single argument.
Option Strict Off
Option Explicit On

Imports System
Imports System.IO
Imports System.Data.OleDb
Imports System.Math
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Data.SQLite


Partial Module MainModule

    Public Function GetURLSizeProxy(ByVal URL As String) As Long
        ' Any failing step is skipped rather than raised, so ret stays 0 unless the header is
        ' actually parsed.
        On Error Resume Next
        Dim i, l
        Dim r As New RESULTAREO
        Dim psi As System.Diagnostics.ProcessStartInfo = Nothing
        Dim myProcess As System.Diagnostics.Process = Nothing
        Dim ret As Long = 0
        Dim adminusername As String = ""
        Dim adminpassword As String = ""
        Dim s As String = Path.GetFileName(URL)
        If s.Trim = "" Then
            s = "Content-Length.contentlength"
        Else : s = ReplaceStr(s, Path.GetExtension(s), ".contentlength", 1, -1, CompareMethod.Text).Trim
        End If
        Dim t As Boolean = False

        r = New RESULTAREO
        r = GetResultFromElreto("get", "select top 1 adminusername from ugeneral", "csv", False)
        If r.Status And r.RowNumber > 0 Then
            ' Row 0 of the CSV result is treated as the header line, so reading starts at index 1.
            ReDim m_rdRows(-1) : m_rdRows = Split(r.Result, vbCrLf)
            If m_rdRows.GetUpperBound(0) > 0 Then
                t = True
                For idx As Integer = 1 To m_rdRows.GetUpperBound(0)
                    If m_rdRows(idx).Trim = "" Then Continue For
                    ' Exit Function here returns the default 0.
                    If bCancel Or bCancelLoad Then Exit Function
                    adminusername = rdElreto(idx, "adminusername")
                Next
            End If
        End If

        t = False
        r = New RESULTAREO
        r = GetResultFromElreto("get", "select top 1 adminpassword from ugeneral", "csv", False)
        If r.Status And r.RowNumber > 0 Then
            ReDim m_rdRows(-1) : m_rdRows = Split(r.Result, vbCrLf)
            If m_rdRows.GetUpperBound(0) > 0 Then
                t = True
                For idx As Integer = 1 To m_rdRows.GetUpperBound(0)
                    If m_rdRows(idx).Trim = "" Then Continue For
                    If bCancel Or bCancelLoad Then Exit Function
                    adminpassword = rdElreto(idx, "adminpassword")
                Next
            End If
        End If

        ' curl runs only when both credentials are non-blank; otherwise the result is 0.
        If Not adminusername.Trim = "" And Not adminpassword.Trim = "" Then
            ' Removing a leftover file keeps an earlier run's headers from being parsed if this
            ' run writes nothing.
            If File.Exists(AppPath & "\curl\" & s) Then File.Delete(AppPath & "\curl\" & s)
            psi = New System.Diagnostics.ProcessStartInfo
            psi.FileName = AppPath & "\curl\curl.exe"
            psi.WorkingDirectory = AppPath & "\curl"
            ' -sI sends a silent HEAD request, so only response headers come back. The 5-second
            ' limit covers connecting, and the 30-second limit covers the whole request.
            psi.Arguments = "--connect-timeout 5 --max-time 30 -H ""User-Agent: Mozilla/5.0 (Windows NT 10.0; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/120.0.6099.217 Safari/537.36"" --proxy ""http://10.201.61.60:80"" --proxy-user " & QuoteArg(adminusername & ":" & adminpassword) & " -sI " & QuoteArg(URL)
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            psi.RedirectStandardError = True
            psi.CreateNoWindow = True
            psi.WindowStyle = ProcessWindowStyle.Hidden
            myProcess.Dispose() : myProcess = Nothing : myProcess = New System.Diagnostics.Process : myProcess.StartInfo = psi
            myProcess.Start()
            ' Stderr is drained asynchronously while stdout is read to the end, so a full pipe
            ' cannot stall curl.
            Dim errTask As System.Threading.Tasks.Task(Of String) = myProcess.StandardError.ReadToEndAsync()
            Dim outText As String = myProcess.StandardOutput.ReadToEnd()
            myProcess.WaitForExit()
            File.WriteAllText(AppPath & "\curl\" & s, outText & errTask.Result)
            myProcess.Dispose() : myProcess = Nothing

            If File.Exists(AppPath & "\curl\" & s) Then
                Dim rq As String = File.ReadAllText(AppPath & "\curl\" & s).Trim
                Dim contentlength As String = ""
                If rq <> "" Then
                    ' Example: for "Content-Length: 1234" followed by CRLF, i points at "C".
                    ' Skipping the 14-character name plus the colon leaves " 1234" up to the CR,
                    ' which is trimmed to "1234".
                    i = 0 : i = InStr(1, rq, "Content-Length", CompareMethod.Text)
                    If i > 0 Then
                        l = 0 : l = InStr(i, rq, vbCrLf)
                        ' Trim can remove the final CRLF, so a header on the last line runs to the
                        ' end of the text.
                        If l = 0 Then l = Len(rq) + 1
                        If l > 0 Then contentlength = ReplaceStr(ReplaceStr(Mid(rq, i + 15, l - i - 15), vbCrLf, "", 1, -1, CompareMethod.Text).Trim, ":", "", 1, -1, CompareMethod.Text).Trim
                    End If
                    ' Val reads only the leading numeric part, and text with no number gives 0.
                    If contentlength <> "" Then ret = Val(contentlength)
                End If
            End If

        End If

        ' Deleting the scratch file on the way out keeps the curl folder clear for the next call.
        If File.Exists(AppPath & "\curl\" & s) Then File.Delete(AppPath & "\curl\" & s)

        Return ret
    End Function

    ''' <summary>
    ''' Strips double quotes, then wraps the value in quotes. Trailing backslashes are doubled so
    ''' the closing quote is not escaped: C:\dir\ becomes "C:\dir\\".
    ''' </summary>
    Private Function QuoteArg(ByVal value As String) As String
        Dim v As String = If(value, "").Replace("""", "")
        Dim n As Integer = 0
        ' Counts the backslashes at the end of the value.
        Do While n < v.Length AndAlso v(v.Length - 1 - n) = "\"c
            n += 1
        Loop
        Return """" & v & New String("\"c, n) & """"
    End Function

End Module
