' Holds the program's shared state: database connections, Win32 declarations, user and path
' settings, cancel flags and sync flags, all as public module fields that any code can read or
' overwrite. It also holds three routines that work on that state. JSonParse turns a JSON string
' into tab-indented text. rdElreto reads a cell from the semicolon-delimited rows kept in
' m_rdRows. DownloadAllChromeDrivers fetches the public chromedriver bucket listing and downloads
' each version's archive, checking bCancel and bCancelLoad between steps so another part of the
' program can stop it.
Imports System.IO
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Data.SqlTypes
Imports System.ComponentModel
Imports System.Threading
Imports System.Net
Imports System.Web
Imports System.Runtime.InteropServices
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports Spire.Pdf
Imports System.Data.SQLite
Imports System.IO.Compression
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports System.Xml.Serialization
Imports OpenQA.Selenium.Firefox
Partial Module MainModule

    ''' <summary>
    ''' EM_SETCUEBANNER (0x1501) is the edit-control message that sets placeholder text; it needs
    ''' Unicode text, which the private LPWStr SendMessage overload supplies.
    ''' </summary>
    Private Const EM_SETCUEBANNER As Integer = 5377
    Public DWFRM As Windows.Forms.Form
    ''' <summary>
    ''' The SW_ set mixes ShowWindow commands with WM_SHOWWINDOW status codes (SW_PARENTOPENING,
    ''' SW_OTHERZOOM and the like) and ScrollWindowEx flags (SW_SCROLLCHILDREN, SW_INVALIDATE,
    ''' SW_ERASE), so equal numbers here mean different things depending on which API receives them.
    ''' </summary>
    Public Const SW_SHOWDEFAULT As Integer = 10
    Public Const SW_SHOWMAXIMIZED As Integer = 3
    Public Const SW_SHOWMINIMIZED As Integer = 2
    Public Const SW_SHOWNA As Integer = 8
    Public Const SW_SHOWNOACTIVATE As Integer = 4
    Public Const SW_SHOWMINNOACTIVE As Integer = 7
    Public Const SW_SHOW As Integer = 5
    Public Const SW_SCROLLCHILDREN As Integer = 1
    Public Const SW_RESTORE As Integer = 9
    Public Const SW_PARENTOPENING As Integer = 3
    Public Const SW_PARENTCLOSING As Integer = 1
    Public Const SW_OTHERZOOM As Integer = 2
    Public Const SW_OTHERUNZOOM As Integer = 4
    Public Const SW_NORMAL As Integer = 1
    Public Const SW_MINIMIZE As Integer = 6
    Public Const SW_MAXIMIZE As Integer = 3
    Public Const SW_MAX As Integer = 10
    Public Const SW_INVALIDATE As Integer = 2
    Public Const SW_HIDE As Integer = 0
    Public Const SW_ERASE As Integer = 4
    Public Const SW_SHOWNORMAL As Integer = 1
    ''' <summary>
    ''' Sending WM_SYSCOMMAND with SC_MINIMIZE (0xF020) or SC_MAXIMIZE (0xF030) to a window has the
    ''' same effect as clicking its title-bar buttons.
    ''' </summary>
    Public Const WM_SYSCOMMAND As Integer = 274
    Public Const SC_MINIMIZE As Integer = 61472
    Public Const SC_MAXIMIZE As Integer = 61488
    ''' <summary>
    ''' SRCCOPY is the BitBlt raster operation that copies source pixels unchanged.
    ''' </summary>
    Public Const SRCCOPY As Integer = 13369376
    Public Const WM_GETTEXT As Integer = 13
    Public Const WM_SETTEXT As Integer = 12
    Public Const WM_GETTEXTLENGTH As Integer = 14
    Public Const WM_KEYDOWN As Long = 256
    Public Const WM_KEYUP As Long = 257
    Public Const WM_CHAR As Integer = 258
    Public wWord As Object
    Public wDoc As Object
    ''' <summary>
    ''' Each connection and command is a single shared instance, so every caller uses the same
    ''' object and sees its open or closed state.
    ''' </summary>
    Public Connection As SQLiteConnection
    Public ConnectionYedek As SQLiteConnection
    Public ConnectionWeb As SqlConnection
    Public CommandWeb As SqlCommand
    Public Command As SQLiteCommand
    Public Command1 As SQLiteCommand
    Public Command2 As SQLiteCommand
    Public ElretoResponse As RESULTAREO
    Public AllVersionArrayResource() As String
    Public Const curl3264LengthLimit As Long = 3303240
    Public IlIlceler() As ILILCE
    Public Const mTimeOut As Long = 30

    ''' <summary>
    ''' The "A" alias uses ANSI strings; the caller must pass lpString already filled to cch
    ''' characters, and the return value is the number of characters copied into it.
    ''' </summary>
    Public Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal cch As Integer) As Integer
    Public Declare Auto Function GetShortPathName Lib "kernel32.dll" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer

    ''' <summary>
    ''' Marshalling lParam as LPWStr sends Unicode text; this overload is chosen over the IntPtr one
    ''' below by its Integer and String parameter types.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Private Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, <MarshalAs(UnmanagedType.LPWStr)> ByVal lParam As String) As Integer
    End Function

    Private Declare Function FindWindowEx Lib "user32" Alias "FindWindowExA" (ByVal hWnd1 As IntPtr, ByVal hWnd2 As IntPtr, ByVal lpsz1 As String, ByVal lpsz2 As String) As IntPtr
    Public Declare Function SetFocus Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer
    Public Declare Function GetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Integer
    Public Declare Function SetWindowPlacement Lib "user32" (ByVal hwnd As IntPtr, ByRef lpwndpl As WINDOWPLACEMENT) As Integer
    Public Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Public Declare Function GetWindowRect Lib "user32" (ByVal Hwnd As Integer, ByRef lpRect As RECT) As Integer
    Public Declare Function MoveWindow Lib "user32" (ByVal Hwnd As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Integer) As Integer
    Public Declare Function SHGetFolderPath Lib "shell32.dll" Alias "SHGetFolderPathA" (ByVal hwnd As Long, ByVal csidl As Long, ByVal hToken As Long, ByVal dwFlags As Long, ByVal pszPath As String) As Long
    Public Declare Function DrawText Lib "user32.dll" Alias "DrawTextA" (ByVal hdc As Long, ByVal lpStr As String, ByVal nCount As Long, ByRef lpRect As RECT, ByVal wFormat As Long) As Long
    Public Declare Function GetDC Lib "user32" (ByVal hwnd As Long) As Long

    ''' <summary>
    ''' rfid is passed as a pointer to the GUID, pszPath receives the folder path, and a return of 0
    ''' (S_OK) means success.
    ''' </summary>
    <DllImport("shell32.dll")>
    Public Function SHGetKnownFolderPath(<MarshalAs(UnmanagedType.LPStruct)> ByVal rfid As Guid, ByVal dwFlags As UInteger, ByVal hToken As IntPtr, <MarshalAs(UnmanagedType.LPWStr)> ByRef pszPath As StringBuilder) As Integer
    End Function

    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Integer) As Integer
    Public Declare Function GetWindow Lib "user32.dll" (ByVal hwnd As Long, ByVal wCmd As Long) As Long
    ''' <summary>
    ''' PostMessage queues the message and returns at once, unlike SendMessage, which waits until
    ''' the target window has processed it.
    ''' </summary>
    Public Declare Auto Function PostMessage Lib "user32.dll" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Public Declare Function SendMessageSTRING Lib "user32.dll" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer
    Public Declare Function RedrawWindow Lib "user32.dll" (ByVal hWnd As Long, ByVal lprcUpdate As Long, ByVal hrgnUpdate As Long, ByVal fuRedraw As Long) As Long
    ''' <summary>
    ''' InternetGetConnectedState reports only whether the machine has a connection configured; it
    ''' does not contact any host.
    ''' </summary>
    Public Declare Function InternetGetConnectedState Lib "wininet.dll" (ByVal lpdwFlags As Long, ByVal dwReserved As Long) As Boolean

    Public ImzaValue As System.Drawing.Image = Nothing
    Public LoginState As String = ""
    Public ImzaLastDirectory As String = ""
    ''' <summary>
    ''' Starts as Nothing, so it has to be assigned before any call on it.
    ''' </summary>
    Public Generator As System.Random = Nothing
    ''' <summary>
    ''' This GUID is the known-folder id for the Downloads folder and is meant to be passed as rfid
    ''' to SHGetKnownFolderPath.
    ''' </summary>
    Public FolderDownloads As New Guid("374DE290-123F-4565-9164-39C4925E467B")
    ''' <summary>
    ''' Loaded once when the module initialises; createIfNotExists and tryParents both True let it
    ''' fall back to parent cultures when the current culture has no resources.
    ''' </summary>
    Public ResourceSet As System.Resources.ResourceSet = My.Resources.ResourceManager.GetResourceSet(System.Globalization.CultureInfo.CurrentCulture, True, True)
    Public AceProvider As String = ""
    Public SqlProvider As String = ""
    Public MyPass As String = ""
    Public ActiveDosyaRow As Long = 0
    Public MyAdmin As Boolean = True
    Public DownloadPath As String = ""
    Public AppPath As String = ""
    Public Isim As String = ""
    Public Sicil As String = ""
    Public Adresim As String = ""
    Public Telefonum As String = ""
    Public WordVer As String = ""
    Public UYAPVer As String = ""
    ''' <summary>
    ''' -1 is the starting value, below any non-negative type number.
    ''' </summary>
    Public BelgeTip As Integer = -1
    Public JPGFormattedText As String = ""
    Public MyComputerName As String = ""
    Public MyUserName As String = ""
    Public MyIP As String = ""
    Public LibreExe As String = ""
    Public WordExe As String = ""
    ''' <summary>
    ''' DownloadAllChromeDrivers checks bCancel and bCancelLoad before each fetch and before each
    ''' file, so setting either one stops it at the next check.
    ''' </summary>
    Public bCancel As Boolean = False
    Public bCancelLoad As Boolean = False
    Public bCancelDownload As Boolean = False
    Public DLLFileList As String = ""
    Public LisansAlarm As Integer = 0
    ''' <summary>
    ''' MyKaynak reads this value to choose its source label.
    ''' </summary>
    Public SqlConnectionType As SQLTYPE = SQLTYPE.SQLNONE
    Public MyChanges As String = ""
    Public ModeDemo As Boolean = False
    Public DialogIsOpen As Boolean = False
    Public Kodum As String = ""
    Public KVKKOnay As Boolean = False
    ''' <summary>
    ''' m_rdFields is overwritten by every rdElreto call with the header row of m_rdRows.
    ''' </summary>
    Public m_rdFields As String = ""
    Public m_rdRow As String = ""
    ''' <summary>
    ''' Row 0 holds the field names and later rows hold data, each row a ";"-separated string that
    ''' rdElreto splits on every read.
    ''' </summary>
    Public m_rdRows As String() = New String() {}
    Public ElretoDBToUyapDB As Boolean = False
    Public FirstSync As Boolean = False
    Public SyncComplete As Boolean = False
    Public InSync As Boolean = False
    Public isAdalet As Boolean = False
    Public AllVersions As String = ""
    Public OnNavigate As Boolean = False
    Public OnScriptExecute As Boolean = False
    Public CreateDLLZip As Boolean = False
    Public OnOpeningChrome As Boolean = False
    Public AdminUsername As String = ""
    Public AdminPassword As String = ""
    Public RestartCount As Integer = 0
    Public ChromeDriverExe As String = ""
    Public OnCheckDLL As Boolean = False
    Public CheckDLLFrm As System.Windows.Forms.Form = Nothing
    Public CheckDLLLbl As System.Windows.Forms.Label = Nothing
    Public CheckDLLLblTitle As System.Windows.Forms.Label = Nothing

    ''' <summary>
    ''' Works by text replacement, not by parsing: brackets and quote-comma sequences anywhere in
    ''' the text, including inside string values, are treated as structure.
    ''' </summary>
    Public Function JSonParse(ByVal JSonText As String) As String
        ' No error escapes; after a failed step the function carries on and returns whatever
        ' result holds at the end.
        On Error Resume Next
        ' indent is an Object so it can be combined late-bound with the Object that IIf returns.
        Dim indent As Object
        Dim result As String = ""
        If JSonText.Trim = "" Then Return ""
        ' Puts a line break before each bracket and brace, and after "{" or "," when a quote
        ' follows; {"a":1,"b":[2]} becomes the lines {, "a":1, "b":, [2, ], }.
        result = Replace(Replace(Replace(Replace(Replace(Replace(Replace(JSonText, """,""", """," & vbCrLf & """"), "[", vbCrLf & "["), "{", vbCrLf & "{"), "}", vbCrLf & "}"), "]", vbCrLf & "]"), "{""", "{" & vbCrLf & """"), ",""", "," & vbCrLf & """").Trim
        ' Splitting on CR alone leaves a leading LF on every piece but the first; the Trim checks
        ' ignore it and the Replace calls on the next lines strip it.
        Dim lines() As String = result.Split(CChar(vbCr))
        result = ""
        indent = 0
        For n As Integer = lines.GetLowerBound(0) To lines.GetUpperBound(0)
            If lines(n).Trim = "" Then Continue For
            ' A line that starts with a closer is indented one level less than the current depth
            ' so it lines up with its opener; in the example, [2 gets one tab, then ] gets 2-1 = 1
            ' tab and } gets 0.
            result = result & IIf(result <> "", vbCrLf, "") & StrDup(indent - IIf(lines(n).Trim.Substring(0, 1) = "]" Or lines(n).Trim.Substring(0, 1) = "}", 1, 0), ControlChars.Tab) & lines(n).Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "")
            If lines(n).Trim.Substring(0, 1) = "[" Or lines(n).Trim.Substring(0, 1) = "{" Then
                indent = indent + 1
            ElseIf lines(n).Trim.Substring(0, 1) = "]" Or lines(n).Trim.Substring(0, 1) = "}" Then
                indent = indent - 1
            End If
        Next
        ' A second pass, from 10 tabs down to 0, joins a "key:" line with the bracket line below
        ' it and collapses split empty [] and {}; "b":, CRLF, tab, [2 becomes "b": [2. Lines
        ' nested deeper than 10 tabs are not joined.
        Dim level As Integer = 10
        Do
            result = Replace(Replace(Replace(Replace(Replace(Replace(Replace(result, ":" & vbCrLf & StrDup(level, ControlChars.Tab) & "[", ": ["), ":" & vbCrLf & StrDup(level, ControlChars.Tab) & "{", ": {"), "[" & vbCrLf & StrDup(level, ControlChars.Tab) & "]", "[]"), "{" & vbCrLf & StrDup(level, ControlChars.Tab) & "}", "{}"), ":""" & vbCrLf & StrDup(level, ControlChars.Tab) & "[", ":""["), vbCrLf & StrDup(level, ControlChars.Tab) & "]"",", "]"","), "[" & vbCrLf & StrDup(level, ControlChars.Tab) & "]", "[]").Trim
            level = level - 1
        Loop While level >= 0
        result = Replace(result, "\n", " ").Trim
        result = Replace(result, "\u003d", "").Trim
        result = Replace(result, "\u003e", "").Trim
        Return result
    End Function

    ''' <summary>
    ''' Col may be a numeric index or a field name, matched to row 0 after trimming and ignoring
    ''' case. Row counts the header as row 0, so data starts at 1; with m_rdRows = {"X;Y", "a;b"},
    ''' rdElreto(1, "y") finds Y at index 1 and returns "b".
    ''' </summary>
    Public ReadOnly Property rdElreto(ByVal Row As Object, ByVal Col As Object) As String
        Get
            ' An empty m_rdRows gives "" for any Row and Col.
            If m_rdRows.Length <= 0 Then
                rdElreto = ""
            Else
                m_rdFields = ""
                m_rdFields = m_rdRows(0)
                If Not IsNumeric(Col) Then
                    Dim fields() As String = Split(m_rdFields, ";")
                    For n As Integer = 0 To fields.Length - 1
                        If StrComp(fields(n).Trim, Col.ToString.Trim, CompareMethod.Text) = 0 Then
                            Col = n
                            Exit For
                        End If
                    Next
                End If
                ' There is no error handler here, so a field name that matches nothing (Col stays
                ' text and CInt fails) or an out-of-range Row or Col throws to the caller.
                rdElreto = Split(m_rdRows(CInt(Row)), ";")(CInt(Col))
            End If
        End Get
    End Property

    Public ReadOnly Property MyKaynak As String
        Get
            ' Only SQLUYAP gives "ADALET"; SQLADSL and every other type give "MERKEZ".
            Return IIf(SqlConnectionType = SQLTYPE.SQLADSL, "MERKEZ", IIf(SqlConnectionType = SQLTYPE.SQLUYAP, "ADALET", "MERKEZ"))
        End Get
    End Property

    ''' <summary>
    ''' Lists the version folders in the public chromedriver bucket, downloads each one's win32 zip
    ''' into dFolder as chromedriver_&lt;version&gt;.zip, and reports how many it got.
    ''' </summary>
    Public Sub DownloadAllChromeDrivers(ByVal dFolder As String)
        ' Failures are skipped rather than thrown; each fetch attempt counts as failed only if
        ' Items is still blank afterwards.
        On Error Resume Next
        ' The whole routine is skipped unless IsInternet reports that host reachable.
        If Not (IsInternet("uzlastirmaci.uyap.gov.tr")) Then Exit Sub
        If bCancel = True Or bCancelLoad = True Then Exit Sub
        Dim sRet As Object
        Dim Items As String = ""
        Dim Buff As String = ""
        '<ListBucketResult>
        '<Prefix />
        '<CommonPrefixes>
        '<Prefix>102.0.5005.77/</Prefix>
        '</CommonPrefixes>
        ' ....
        Err.Clear()
        If bCancel = True Or bCancelLoad = True Then Exit Sub
        ' This is the first of four fallbacks, each run only while Items is still blank:
        ' HttpWebRequest through the default proxy, WebClient through the same proxy,
        ' HttpWebRequest with no proxy, then WebClient with no proxy and default credentials.
        If Items.Trim = "" Then
            Dim hRequest As HttpWebRequest = DirectCast(WebRequest.Create("https://chromedriver.storage.googleapis.com/?delimiter=/&prefix="), HttpWebRequest)
            hRequest.Proxy = WebRequest.DefaultWebProxy
            hRequest.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials
            ' These timeouts are in milliseconds, so 100000 allows 100 seconds.
            hRequest.Timeout = 100000
            hRequest.ReadWriteTimeout = 100000
            hRequest.ContinueTimeout = 100000
            hRequest.MaximumResponseHeadersLength = HttpWebRequest.DefaultMaximumResponseHeadersLength

            Err.Clear()

            ' GetResponse throws on HTTP error statuses; Resume Next then skips ahead with Items
            ' still blank, so the next fallback runs.
            Using hResponse As HttpWebResponse = DirectCast(hRequest.GetResponse(), HttpWebResponse)
                If hResponse.StatusCode = HttpStatusCode.OK Then
                    Using sStream As Stream = hResponse.GetResponseStream()
                        Using sReader As New StreamReader(sStream)
                            Items = ""
                            Items = sReader.ReadToEnd()
                        End Using
                    End Using
                End If
            End Using

            Dim ss As String = Err.Description

            ' Abort releases the request whether or not it succeeded.
            hRequest.Abort()
        End If

        If bCancel = True Or bCancelLoad = True Then Exit Sub
        If Items.Trim = "" Then
            Using webClient As New System.Net.WebClient()
                Dim defaultWebProxy As System.Net.IWebProxy = System.Net.WebRequest.DefaultWebProxy
                defaultWebProxy.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
                webClient.Proxy = defaultWebProxy

                Err.Clear()
                Items = ""
                Items = webClient.DownloadString("https://chromedriver.storage.googleapis.com/?delimiter=/&prefix=")

                Dim ss As String = Err.Description
            End Using

            Dim ss0 As String = Err.Description
        End If

        If bCancel = True Or bCancelLoad = True Then Exit Sub
        If Items.Trim = "" Then
            '<ListBucketResult>
            '<Prefix />
            '<CommonPrefixes>
            '<Prefix>102.0.5005.77/</Prefix>
            '</CommonPrefixes>
            ' ....
            Dim hRequest As HttpWebRequest = DirectCast(WebRequest.Create("https://chromedriver.storage.googleapis.com/?delimiter=/&prefix="), HttpWebRequest)
            ' Setting Proxy to Nothing connects directly, for networks where the default proxy
            ' blocks the call.
            hRequest.Proxy = Nothing
            hRequest.Timeout = 100000
            hRequest.ReadWriteTimeout = 100000
            hRequest.ContinueTimeout = 100000
            hRequest.MaximumResponseHeadersLength = HttpWebRequest.DefaultMaximumResponseHeadersLength

            Err.Clear()

            Using hResponse As HttpWebResponse = DirectCast(hRequest.GetResponse(), HttpWebResponse)
                If hResponse.StatusCode = HttpStatusCode.OK Then
                    Using sStream As Stream = hResponse.GetResponseStream()
                        Using sReader As New StreamReader(sStream)
                            Items = ""
                            Items = sReader.ReadToEnd()
                        End Using
                    End Using
                End If
            End Using

            Dim ss As String = Err.Description

            hRequest.Abort()
        End If

        If bCancel = True Or bCancelLoad = True Then Exit Sub
        If Items.Trim = "" Then
            Using webClient As New System.Net.WebClient()
                webClient.UseDefaultCredentials = True
                webClient.Proxy = Nothing

                Err.Clear()
                Items = ""
                Items = webClient.DownloadString("https://chromedriver.storage.googleapis.com/?delimiter=/&prefix=")
            End Using

            Dim ss0 As String = Err.Description
        End If

        If bCancel = True Or bCancelLoad = True Then Exit Sub
        If Items <> "" And Items IsNot Nothing Then
            '<ListBucketResult>
            '<Prefix />
            '<CommonPrefixes>
            '<Prefix>102.0.5005.77/</Prefix>
            '</CommonPrefixes>
            ' ....

            Dim Ret2 As String = Mid(Items, InStr(1, Items, "<CommonPrefixes>"))
            ' Everything before the first <CommonPrefixes> is dropped, and splitting on the
            ' closing tag gives one chunk per version folder plus a trailing chunk.
            Dim retA() As String = Split(Ret2, "</CommonPrefixes>")
            For Each aItem As String In retA
                If bCancel = True Or bCancelLoad = True Then Exit Sub
                sRet = ""
                ' Removing the tags and every "/" turns
                ' "<CommonPrefixes><Prefix>102.0.5005.77/</Prefix>" into "102.0.5005.77", which
                ' names both the folder in the URL and the local file.
                sRet = ReplaceStr(aItem, "</CommonPrefixes>", "", 1, -1, CompareMethod.Text)
                sRet = ReplaceStr(sRet, "<CommonPrefixes>", "", 1, -1, CompareMethod.Text)
                sRet = ReplaceStr(sRet, "</Prefix>", "", 1, -1, CompareMethod.Text)
                sRet = ReplaceStr(sRet, "<Prefix>", "", 1, -1, CompareMethod.Text)
                sRet = ReplaceStr(sRet, "/", "", 1, -1, CompareMethod.Text)
                sRet = ReplaceStr(sRet, "</ListBucketResult>", "", 1, -1, CompareMethod.Text)
                sRet = ReplaceStr(sRet, "<ListBucketResult>", "", 1, -1, CompareMethod.Text).Trim
                ' The trailing chunk ends up empty and is skipped, as are entries equal to "icons"
                ' or "ListBucketResult".
                If sRet <> "" And sRet <> "icons" And sRet <> "ListBucketResult" Then
                    ' Files already present are not fetched again, so a repeat run downloads only
                    ' versions that are new.
                    If File.Exists(dFolder & "\chromedriver_" & sRet & ".zip") = False Then
                        ' If CreateDirectory leaves no folder, MkDir is tried as a second attempt;
                        ' downloads go ahead only once the folder exists.
                        If Directory.Exists(dFolder) = False Then
                            Directory.CreateDirectory(dFolder)
                            If Directory.Exists(dFolder) = False Then MkDir(dFolder)
                        End If
                        If Directory.Exists(dFolder) = True Then
                            'download 
                            '   https://chromedriver.storage.googleapis.com/103.0.5060.4/chromedriver_win32.zip
                            '   file to chromedriver_103.0.5060.4.zip

                            Dim urlFile As String = "https://chromedriver.storage.googleapis.com/" & sRet & "/chromedriver_win32.zip"
                            Dim FilesPath As String = dFolder & "\chromedriver_" & sRet & ".zip"
                            Dim sTITLE As String = "chromedriver_" & sRet & ".zip"

                            ' Only downloads that return True are added to Buff, one version per
                            ' line.
                            If DownloadProgress(urlFile, FilesPath, sTITLE, Nothing, False, False, False) = True Then
                                'OK
                                Buff = Buff & IIf(Buff <> "", vbCrLf, "") & sRet
                            End If
                        End If
                    End If
                End If
            Next aItem
        End If

        ' The message appears only if at least one file was downloaded; the count is the number of
        ' lines in Buff, which is the number of versions fetched in this run.
        If (Buff.Trim() <> "") Then
            MsgBox(Split(Buff, vbCrLf).Count & " adet yayınlanan CHROMEDRIVER sürümü tespit edildi ve indirildi." & vbCrLf & vbCrLf & dFolder & vbCrLf & vbCrLf & Buff, vbInformation)
        End If

    End Sub
End Module
