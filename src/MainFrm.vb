' Declares the main form's controls, shared state fields and Win32 and GDI+ interop signatures for
' the other parts of the MainFrm partial class; nothing runs here. The form's code shares one
' Selenium Chrome service and driver, one SQLite data adapter feeding several DataSets, a SQL
' Server data reader and a browser cookie snapshot. The interop declarations cover finding and
' embedding external windows, changing window styles, reading pixels, shell file information and
' icons, and MCI commands.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices.ComTypes
Imports System.Threading
Imports System.Web
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Interactions
Imports OpenQA.Selenium.Support.UI
Imports Spire.Pdf
Imports Spire.Pdf.General
Imports System.Runtime.InteropServices
Imports System.Net.Mime.MediaTypeNames

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Designer-generated forms use this container to hold non-control components so they are
    ''' disposed together with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in other parts of the class attach to these controls, and
    ''' assigning a new instance to a field moves those handlers to it.
    ''' </summary>
    Friend WithEvents Mn_BilgiCopy As ToolStripMenuItem
    Friend WithEvents Mn_BilgiSeperator1 As ToolStripSeparator
    Friend WithEvents Mn_BilgiTC As ToolStripMenuItem
    Friend WithEvents PanelBilgi As Panel
    Friend WithEvents TxtBilgi As TextBox
    Friend WithEvents TxtBilgiTitle As TextBox
    Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Friend WithEvents HSplit1 As Splitter
    Friend WithEvents BtnBilgilerim As Button
    Friend WithEvents Panel3 As Panel
    Friend WithEvents TxtTelefonum As MaskedTextBox
    Friend WithEvents Label29 As Label
    Friend WithEvents TxtAdresim As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Imzam As PictureBox
    Friend WithEvents BtnImza As Button
    Friend WithEvents Mn_TarafGüncelleTüm As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As ToolStripSeparator
    Friend WithEvents Mn_TarafGüncelleTelefon As ToolStripMenuItem
    Friend WithEvents Mn_TarafGüncelleAdres As ToolStripMenuItem
    Friend WithEvents Mn_TarafGüncelleCezaevi As ToolStripMenuItem
    Friend WithEvents Mn_TarafGüncelleVasi As ToolStripMenuItem
    Friend WithEvents Label30 As Label
    Friend WithEvents Label31 As Label
    Friend WithEvents ProfilePhoto As PictureBox
    Friend WithEvents BtnRequestAnahtar As Button
    Friend WithEvents RequestList As ListBox
    Friend WithEvents RequestMenu As ContextMenuStrip
    Friend WithEvents Mn_RequestOnay As ToolStripMenuItem
    Friend WithEvents Mn_RequestRed As ToolStripMenuItem
    Friend WithEvents chkManual As CheckBox
    Friend WithEvents ReddiyatMenu As ContextMenuStrip
    Friend WithEvents Mn_ReddiyatCopy As ToolStripMenuItem
    Friend WithEvents Mn_ReddiyatAll As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents BtnWhatsApp As ToolStripSplitButton
    Friend WithEvents BtnLesson As ToolStripSplitButton
    Friend WithEvents Mn_LisansMetni As ToolStripMenuItem
    Friend WithEvents Mn_KVKK As ToolStripMenuItem
    Friend WithEvents Mn_WhatsAppTuran As ToolStripMenuItem
    Friend WithEvents Mn_WhatsAppMelrelio As ToolStripMenuItem
    Friend WithEvents Mn_WhatsAppLorroza As ToolStripMenuItem
    Friend WithEvents BtnAdmin As ToolStripSplitButton
    Friend WithEvents Mn_GetAnahtar As ToolStripMenuItem
    Friend WithEvents StatusLabel1 As ToolStripStatusLabel
    Friend WithEvents StatusLabel2 As ToolStripStatusLabel
    Friend WithEvents StatusLabel5 As ToolStripStatusLabel
    Friend WithEvents ToolStripDropDownButton1 As ToolStripDropDownButton
    Friend WithEvents ToolStripMenuItem4 As ToolStripMenuItem
    Friend WithEvents DestekEvnelorBrimetecBAŞARToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents YazılımcıYenerALDAZOToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PazarlamaLorrozaKARAGÖZToolStripMenuItem As ToolStripMenuItem


    Private ND As TreeNode
    Private ND1 As TreeNode
    Private ND2 As TreeNode
    Private ND3 As TreeNode
    Private ND4 As TreeNode
    Private ND5 As TreeNode

    ''' <summary>
    ''' The service hosts the chromedriver process and the driver sends browser commands through it;
    ''' both are Public so code outside the form can drive the same browser session.
    ''' </summary>
    Public service As ChromeDriverService
    Public driver As ChromeDriver
    Public ChromeDriverVersion As String
    ''' <summary>
    ''' MAX_PATH (260) is the classic Windows path buffer length, used when sizing fixed string
    ''' buffers for API calls.
    ''' </summary>
    Public Const MAX_PATH As Long = 260

    Public Const SHGFI_LARGEICON = &H0 ' 'Large icon
    Public Const SHGFI_SMALLICON = &H1 ' 'Small icon

    Public Const SHGFI_DISPLAYNAME = &H200
    Public Const SHGFI_EXETYPE = &H2000
    Public Const SHGFI_SYSICONINDEX = &H4000
    Public Const SHGFI_SHELLICONSIZE = &H4
    Public Const SHGFI_TYPENAME = &H400
    Public Const ILD_TRANSPARENT = &H1

    ''' <summary>
    ''' The combined mask is &amp;H4000 Or &amp;H2000 Or &amp;H200 Or &amp;H400 Or &amp;H4 =
    ''' &amp;H6604; because SHGFI_SYSICONINDEX is set, SHGetFileInfo returns a system image list
    ''' handle and puts the icon index in the structure.
    ''' </summary>
    Public Const BASIC_SHGFI_FLAGS As Int32 = SHGFI_SYSICONINDEX Or SHGFI_EXETYPE Or SHGFI_DISPLAYNAME Or SHGFI_TYPENAME Or SHGFI_SHELLICONSIZE



    Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Long, ByVal hWndInsertAfter As Long, ByVal x As Long, ByVal y As Long, ByVal cx As Long, ByVal cy As Long, ByVal wFlags As Long) As Long
    Private Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Long, lpRect As RECT) As Long
    ''' <summary>
    ''' A DC from GetWindowDC must be released with ReleaseDC on the same window handle after
    ''' GetPixel reads from it, or the device context leaks.
    ''' </summary>
    Private Declare Function GetWindowDC Lib "user32" (ByVal hwnd As Long) As Long
    Private Declare Function GetPixel Lib "gdi32" (ByVal hdc As Long, ByVal x As Long, ByVal y As Long) As Long
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Long, ByVal hdc As Long) As Long

    ''' <summary>
    ''' HandleRef keeps the managed path object alive until the native call returns; flatness sets
    ''' how closely curves are approximated when GDI+ flattens the path into its outline.
    ''' </summary>
    <DllImport("gdiplus.dll")> _
    Public Shared Function GdipWindingModeOutline(ByVal path As HandleRef, ByVal matrix As IntPtr, ByVal flatness As Single) As Integer
    End Function


    ''' <summary>
    ''' The ANSI entry point is used; a caller that wants a reply must pass a preallocated string of
    ''' at least uReturnLength characters.
    ''' </summary>
    Private Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
    ''' <summary>
    ''' ShellExecute returns a value greater than 32 on success and 32 or less on failure.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Long, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Long) As Long
    ''' <summary>
    ''' Draws entry i of an image list, such as the system list returned by SHGetFileInfo, onto a
    ''' device context; ILD_TRANSPARENT can be passed as flags.
    ''' </summary>
    Private Declare Function ImageList_Draw Lib "comctl32" (ByVal himl As Long, ByVal i As Long, ByVal hDCDest As Long, ByVal x As Long, ByVal y As Long, ByVal flags As Long) As Long
    ''' <summary>
    ''' Frees icon handles produced with SHGFI_ICON or GetHicon. Calling it on an index or an
    ''' image-list handle is not valid.
    ''' </summary>
    Friend Declare Function DestroyIcon Lib "user32" (ByVal hIcon As Long) As Long
    ''' <summary>
    ''' cbFileInfo must be the marshalled size of SHFILEINFO, and the ByRef structure receives the
    ''' display name, type name and icon index that the flags request.
    ''' </summary>
    Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
    ''' <summary>
    ''' Several SendMessage aliases share one entry point with different parameter types, so callers
    ''' can pass handles as IntPtr or plain Integer values without conversion.
    ''' </summary>
    Private Declare Function SendMessageThis Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
    Private Declare Auto Function FindWindow Lib "user32" (ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr

    ''' <summary>
    ''' FindWindowEx searches the children of hwndParent that come after hwndChildAfter; it returns
    ''' IntPtr.Zero when nothing matches, and a Nothing class or title matches any.
    ''' </summary>
    Private Declare Auto Function FindWindowEx Lib "user32" (ByVal hwndParent As IntPtr, ByVal hwndChildAfter As IntPtr, <MarshalAs(UnmanagedType.LPTStr)> ByVal lpszClass As String, <MarshalAs(UnmanagedType.LPTStr)> ByVal lpszWindow As String) As IntPtr

    Private Declare Auto Function SendMessageF Lib "user32" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Private Declare Auto Function SendMessageMe Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

    ''' <summary>
    ''' Calls through the name SendMessageW reach the ANSI SendMessageA entry point.
    ''' </summary>
    Private Declare Function SendMessageW Lib "user32" Alias "SendMessageA" (ByVal hwnd As Long, ByVal wMsg As Long, ByVal wParam As Long, lParam As VariantType) As Long


    ''' <summary>
    ''' The process id comes back through the ByRef parameter, while the return value is the id of
    ''' the thread that created the window.
    ''' </summary>
    Private Declare Auto Function GetWindowThreadProcessId Lib "user32.dll" (ByVal hwnd As IntPtr, ByRef lpdwProcessId As Integer) As Integer

    Private Declare Auto Function GetDesktopWindow Lib "user32.dll" () As IntPtr

    Private Declare Function apiGetSystemMetrics Lib "user32" Alias "GetSystemMetrics" (ByVal nIndex As Integer) As Integer

    Private Declare Function MoveWindow Lib "user32.dll" (ByVal hwnd As Long, ByVal x As Long, ByVal y As Long, ByVal nWidth As Long, ByVal nHeight As Long, ByVal bRepaint As Long) As Long


    Private Declare Function GetParent Lib "user32.dll" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' SetParent moves a window under a new parent; together with MoveWindow and style changes it
    ''' can host an external window inside this form.
    ''' </summary>
    Public Declare Function SetParent Lib "user32.dll" (ByVal hWndChild As Long, ByVal hWndNewParent As Long) As Long

    ''' <summary>
    ''' To change one style bit, read the current value with GetWindowLong, alter the bit, then
    ''' write it back with SetWindowLong.
    ''' </summary>
    Private Declare Function SetWindowLong Lib "user32.dll" _
    Alias "SetWindowLongA" (ByVal hwnd As Long, _
    ByVal nIndex As Long, ByVal dwNewLong As Long) As Long

    Private Declare Function GetWindowLong Lib "user32.dll" _
        Alias "GetWindowLongA" (ByVal hwnd As Long, _
        ByVal nIndex As Long) As Long

    Private Declare Function GetWindow Lib "user32.dll" _
        (ByVal hwnd As Long, ByVal wCmd As Long) _
        As Long


    ''' <summary>
    ''' These are GetSystemMetrics indices: border width (5), border height (6) and small caption
    ''' height (51).
    ''' </summary>
    Private Const SM_CXBORDER = 5
    Private Const SM_CYBORDER = 6
    Private Const SM_CYSMCAPTION = 51
    Private Const WS_VISIBLE As Long = &H10000000
    Private Const WS_BORDER As Long = &H800000
    ''' <summary>
    ''' Index -20 selects the extended style; WS_VISIBLE and WS_BORDER are bits of the ordinary
    ''' window style.
    ''' </summary>
    Private Const GWL_EXSTYLE As Long = (-20)


    Private UygunDriver As String
    Private UygunLink As String
    Private ChromeDriver() As String
    Private ChromeDriverLink() As String
    Private LiARR() As LiType

    ''' <summary>
    ''' A single adapter serves every DataSet, so the select command set before each Fill decides
    ''' which query fills which DataSet.
    ''' </summary>
    Private DataAdapter As SQLiteDataAdapter
    Private DataSetDosya As DataSet
    Private DataSet As DataSet
    Private DataSetTaraf As DataSet
    Private DataSetTalep As DataSet
    Private isInit As Boolean

    Private ResponseTxt As String

    Private ResponseReader As IO.Stream
    Private remoteFileSize As Long

    Private OldX As Long
    Private OldY As Long
    Private DownloadNodes() As TreeNode
    ''' <summary>
    ''' A SqlConnection allows only one open reader by default, so this reader must be closed before
    ''' its connection runs another command.
    ''' </summary>
    Private rdWeb As SqlDataReader



    ''' <summary>
    ''' OpenQA.Selenium is imported, so Cookie here is the Selenium type; the collection is a
    ''' read-only copy of the browser's cookies taken when it was read.
    ''' </summary>
    Public AllCook As System.Collections.ObjectModel.ReadOnlyCollection(Of Cookie)
    Private arrEXE As Byte()

End Class
