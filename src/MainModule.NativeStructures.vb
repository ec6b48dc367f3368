' Declares Win32-shaped structures and constants for window placement, points, rectangles and
' shell file information, plus a delegate type matching a thread-exception handler. The structures
' use default sequential layout, so their field order and Integer widths carry the native layout
' and must not be rearranged.
Imports Microsoft.VisualBasic.FileIO
Imports Spire.Pdf
Imports Spire.Pdf.Widget
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.Threading
Imports System.Data.SQLite

Partial Module MainModule


#Region "thrProcess"
    ''' <summary>
    ''' Has the same parameters as ThreadExceptionEventHandler.
    ''' </summary>
    Private Delegate Sub SafeApplicationThreadException(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)

#End Region

#Region "Api declarations, constants and structures"

    ''' <summary>
    ''' Win32 expects Length to hold this structure's byte size before the placement APIs read or
    ''' fill it.
    ''' </summary>
    Structure WINDOWPLACEMENT
        Public Length As Integer
        Public flags As Integer
        Public showCmd As Integer
        Public ptMinPosition As POINTAPI
        Public ptMaxPosition As POINTAPI
        Public rcNormalPosition As RECT
    End Structure

    ''' <summary>
    ''' Has the same field order and types as RECT, so the two marshal identically.
    ''' </summary>
    Structure WRECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure

    Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' Shell32's SHFILEINFO, filled by SHGetFileInfo; the string fields are fixed-size buffers.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer
        ''' <summary>
        ''' Fixed 260-character buffer (MAX_PATH); CharSet.Auto picks the character width.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=260)>
        Public szDisplayName As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValTStr, SizeConst:=80)>
        Public szTypeName As String
    End Structure

    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    ''' <summary>
    ''' Win32 message whose wParam turns a window's redrawing off or on.
    ''' </summary>
    Public Const WM_SETREDRAW As Integer = &HB

#End Region
End Module
