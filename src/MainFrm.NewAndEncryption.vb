Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Diagnostics.Process
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.IO.Directory
Imports System.IO.Path
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Threading
Imports edoc_tr
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices.RuntimeHelpers

Partial Public Class MainFrm
	Inherits System.Windows.Forms.Form

	Dim MyToolTip As New ToolTip With {.IsBalloon = True}
	''' <summary>
	''' Bound 13 gives 14 slots, indexes 0 to 13, the same count as TipPath.
	''' </summary>
	Dim TipPanel(13) As Panel
	Dim TipPath(13) As GraphicsPath
	Private WithEvents DosyaList As New DosyaList With {.Visible = True}
	Private WithEvents TarafList As New TarafList With {.Visible = True}

	Private CancelSelectedIndex As Boolean = False
	Public JSESSIONID As String = ""

	''' <summary>
	''' Converts typographic points to pixels at 96 DPI (96/72). For example, 12 pt times 4/3 gives
	''' 16 px.
	''' </summary>
	Dim PtoP As Double = 4 / 3
	''' <summary>
	''' Pixels per millimetre at 96 DPI, about 3.78. For example, 10 mm gives about 37.8 px.
	''' </summary>
	Dim PtoM As Double = 96 / 25.4

	Dim MainERR As String = ""

	''' <summary>
	''' Each of these three arrays has one slot, index 0. OpenChrome fills cOptions(0) with the
	''' browser options, Guids(0) with the unique window title, and MeHWND(0) with the handle of the
	''' window it finds by that title.
	''' </summary>
	Public cOptions(0) As ChromeOptions
	Public MeHWND(0) As Long
	Public Guids(0) As String
	Public DataStructureMain As String = ""
	Public DataStructureLocal As String = ""

	Dim shinfo As New SHFILEINFO
	''' <summary>
	''' Standard Win32 index for reading or writing a window's style through GetWindowLong or
	''' SetWindowLong.
	''' </summary>
	Dim GWL_STYLE As Integer = -16
	''' <summary>
	''' OpenChrome reads both paths from the registry only while either is still empty, so values
	''' set beforehand are kept only when both are filled.
	''' </summary>
	Public ChromePath As String = ""
	Public ChromeProfilePath As String = ""
	Dim ChromeDriverServiceName As String = ""
	Dim WindowHandle0 As String = ""
	Dim WindowHandle1 As String = ""
	Dim ChromeDriverRun As Integer = 0
	Dim ChromeIsApp As Boolean = False

	Public Sub New()
		InitializeComponent()
		AddHandler Application.ApplicationExit, AddressOf OnApplicationExit
	End Sub

	''' <summary>
	''' ColorTranslator.FromOle reads the value as 0x00BBGGRR, the layout GetPixel returns, so red
	''' comes from the low byte.
	''' </summary>
	Public Shared Function GetPixelColor(ByVal hdc As Long, ByVal X As Integer, ByVal Y As Integer) As Color
		Return ColorTranslator.FromOle(CInt(GetPixel(hdc, X, Y)))
	End Function

	Private Sub OnApplicationExit(ByVal sender As Object, e As EventArgs)
		On Error Resume Next
	End Sub
	Private Sub GetExeFromWeb(ByVal Local As String)
		On Error Resume Next
	End Sub
	''' <summary>
	''' The key comes from the MD5 of the ASCII password, and ECB mode uses no IV, so the same text
	''' and password always give the same Base64 output. Characters outside ASCII become '?' before
	''' encryption.
	''' </summary>
	Public Shared Function Encrypt(ByVal text As String, ByVal password As String) As String
		Dim RDAOB As New RijndaelManaged
		Dim MD5OB As New MD5CryptoServiceProvider

		Dim key_32_bytes(31) As Byte
		Dim md5Bytes() As Byte

		md5Bytes = MD5OB.ComputeHash(ASCIIEncoding.ASCII.GetBytes(password))

		' The 16 hash bytes fill key indexes 0 to 15.
		Array.Copy(md5Bytes, 0, key_32_bytes, 0, 16)
		' The second copy starts at index 15, so index 15 ends up as hash byte 0 and indexes 16 to
		' 30 hold bytes 1 to 15. Index 31 stays zero.
		Array.Copy(md5Bytes, 0, key_32_bytes, 15, 16)

		RDAOB.Key = key_32_bytes
		RDAOB.Mode = CipherMode.ECB

		Dim ict As ICryptoTransform = RDAOB.CreateEncryptor
		Dim tBytes() As Byte = ASCIIEncoding.ASCII.GetBytes(text)
		Dim rBytes() As Byte = ict.TransformFinalBlock(tBytes, 0, tBytes.Length)
		Return Convert.ToBase64String(rBytes)
	End Function
	''' <summary>
	''' Reverses Encrypt only with the same password, because the key is derived in the same way.
	''' The input must be valid Base64, and a wrong password usually fails the padding check and
	''' throws.
	''' </summary>
	Public Shared Function Decrypt(ByVal text As String, ByVal password As String) As String
		Dim RDAOB As New RijndaelManaged
		Dim MD5OB As New MD5CryptoServiceProvider

		Dim key_32_bytes(31) As Byte

		Dim md5Bytes() As Byte

		md5Bytes = MD5OB.ComputeHash(ASCIIEncoding.ASCII.GetBytes(password))

		Array.Copy(md5Bytes, 0, key_32_bytes, 0, 16)
		Array.Copy(md5Bytes, 0, key_32_bytes, 15, 16)

		RDAOB.Key = key_32_bytes
		RDAOB.Mode = CipherMode.ECB

		Dim ict As ICryptoTransform = RDAOB.CreateDecryptor

		Dim tBytes() As Byte = Convert.FromBase64String(text)
		Dim rBytes() As Byte = ict.TransformFinalBlock(tBytes, 0, tBytes.Length)

		' Bytes above 127 decode as '?', so only ASCII text comes back unchanged.
		Return ASCIIEncoding.ASCII.GetString(rBytes)
	End Function
	''' <summary>
	''' Reads the whole file into memory and encrypts it with the same key scheme as Encrypt,
	''' writing raw bytes without Base64.
	''' </summary>
	Private Shared Sub EncryptFile(ByVal eFile As String, ByVal password As String, Optional ByVal nFile As String = "")
		Dim RDAOB As New RijndaelManaged
		Dim MD5OB As New MD5CryptoServiceProvider

		Dim key_32_bytes(31) As Byte
		Dim md5Bytes() As Byte

		md5Bytes = MD5OB.ComputeHash(ASCIIEncoding.ASCII.GetBytes(password))

		Array.Copy(md5Bytes, 0, key_32_bytes, 0, 16)
		Array.Copy(md5Bytes, 0, key_32_bytes, 15, 16)

		RDAOB.Key = key_32_bytes
		RDAOB.Mode = CipherMode.ECB

		Dim ict As ICryptoTransform = RDAOB.CreateEncryptor
		Dim tBytes() As Byte = File.ReadAllBytes(eFile)
		Dim rBytes() As Byte
		rBytes = ict.TransformFinalBlock(tBytes, 0, tBytes.Length)
		' Without an output name the file itself is replaced.
		File.WriteAllBytes(IIf(nFile = "", eFile, nFile), rBytes)
	End Sub
	''' <summary>
	''' Undoes EncryptFile when given the same password. With no nFile, the encrypted file is
	''' overwritten by the plain bytes.
	''' </summary>
	Private Shared Sub DecryptFile(ByVal eFile As String, ByVal password As String, Optional ByVal nFile As String = "")
		Dim RDAOB As New RijndaelManaged
		Dim MD5OB As New MD5CryptoServiceProvider

		Dim key_32_bytes(31) As Byte

		Dim md5Bytes() As Byte

		md5Bytes = MD5OB.ComputeHash(ASCIIEncoding.ASCII.GetBytes(password))

		Array.Copy(md5Bytes, 0, key_32_bytes, 0, 16)
		Array.Copy(md5Bytes, 0, key_32_bytes, 15, 16)

		RDAOB.Key = key_32_bytes
		RDAOB.Mode = CipherMode.ECB

		Dim ict As ICryptoTransform = RDAOB.CreateDecryptor
		Dim tBytes() As Byte = File.ReadAllBytes(eFile)
		Dim rBytes() As Byte
		rBytes = ict.TransformFinalBlock(tBytes, 0, tBytes.Length)
		File.WriteAllBytes(IIf(nFile = "", eFile, nFile), rBytes)
	End Sub
	Dim TimerSize As New System.Windows.Forms.Timer
	''' <summary>
	''' These timers start disabled with intervals of 1000, 500 and 1000 ms, and they tick only once
	''' enabled.
	''' </summary>
	Dim TimerMain As New System.Windows.Forms.Timer With {.Enabled = False, .Interval = 1000}
	Dim TimerProcess As New System.Windows.Forms.Timer With {.Enabled = False, .Interval = 500}
	Dim TimerCounter As New System.Windows.Forms.Timer With {.Enabled = False, .Interval = 1000}
	Dim gLbl() As Label = Nothing, gRed() As System.Windows.Forms.Button = Nothing, gKab() As System.Windows.Forms.Button = Nothing
	Dim IsI As Boolean = False
	Dim PasswordTimeOut As Boolean = False
	Private WithEvents DosyaSource As New BindingSource
	Private WithEvents TarafSource As New BindingSource
	Dim AllowResponse As Boolean = False
	Dim SelRow As Integer = 0
	''' <summary>
	''' Bound 4 gives five flags, indexes 0 to 4.
	''' </summary>
	Dim isBusyNav(4) As Boolean
	Dim AçıkDosya As Long = 0, KapalıDosya As Long = 0, dSonuç0 As Long = 0, dSonuç1 As Long = 0, dSonuç2 As Long = 0, dSonuç3 As Long = 0, dSonuç4 As Long = 0, dSonuç5 As Long = 0, dSonuç6 As Long = 0
	Dim isTimeOut As Boolean = False
	Dim NoLoad As Boolean = False
	Dim isFirstOpen As Boolean = False
	Dim FirstOnLoad As Boolean = False
	Dim OnSelect As Boolean = False
	Dim sTime As Double = 0
	Dim isConnected As Boolean = False
	Dim FirstNode As String = "", IHtml As String = ""
	Dim isDownloadBegin As Boolean = False, isDownloadComplete As Boolean = False
	Dim CancelConnect As Boolean = False
	Dim CancelConnectManual As Boolean = False
	Dim OnProcess As Boolean = False
	Dim OnSelectedLoadTaraf As Boolean = False
	Dim OnSelectedLoadEvrak As Boolean = False
	Dim OnSelectedLoadTalep As Boolean = False
	Dim OnConnect As Boolean = False
	Dim DownloadedCount As Long = 0, DownloadWillCount As Long = 0
	Dim onEvrakDownload As Boolean = False
	Dim errorDownload As Boolean = False
	Dim DWEND As Boolean = False
	Dim TextHWND As Integer = 0
	Dim ShowingChromeError As Boolean = False
	Dim Downloading As String = ""
	Dim ShowAlert As Boolean = True
	Dim ShowLesson As Boolean = False
	Dim SegbisTarihSaatReturn As String = ""
	Dim ActiveTab As Long = 0
	''' <summary>
	''' Bound 14 gives 15 label and text box pairs, indexes 0 to 14.
	''' </summary>
	Dim lblDetay(14) As Label, txtDetay(14) As TextBox
	Dim UpdateAddress() As String = {"http://updates.example/Elreto/Elreto.txt"}

	Private rd As SQLiteDataReader = Nothing, rm As SQLiteDataReader = Nothing
	Dim MyVer As String = ""
	''' <summary>
	''' HarflerTR holds the Turkish alphabet in upper and lower case plus a space. Harfler adds Q, X
	''' and W in both cases.
	''' </summary>
	Dim HarflerTR As String = "ABCÇDEFGĞHIİJKLMNOÖPRSŞTUÜVYZabcçdefgğhıijklmnoöprsştuüvyz "
	Dim Harfler As String = "ABCÇDEFGĞHIİJKLMNOÖPRSŞTUÜVYZabcçdefgğhıijklmnoöprsştuüvyzQXWqxw "
	Dim Rakamlar As String = "0123456789"
	''' <summary>
	''' 33 characters: the ten digits, then A to Z without Q, W and X.
	''' </summary>
	Dim kodtable As String = "0123456789ABCDEFGHIJKLMNOPRSTUVYZ"
	Dim Lisans As Boolean = False
	Dim buZaman As String = ""
	Dim IlkZaman As String = ""
	Dim LisansZaman As String = ""
	Dim Sahip As String = ""
	Dim Zaman As String = ""
	Dim Kaynak As String = ""
	Dim NoReConnectWeb As Boolean = False
	Dim RealEvrakIDPublic As String = ""

End Class
