' Builds the program's shared document texts: each *_content field is set by Şablon, which opens a
' .docx resource as a zip archive, reads its word/document.xml and keeps only the named section
' the field asks for. The fields are filled in declaration order when the module is first used, so
' a missing or malformed resource fails on that first access. A timer, a caption and a button-text
' array sit beside three user32 imports for relabelling message-box buttons.
Imports System.Data.SQLite
Imports System.Management
Imports Spire.Pdf
Imports System.Runtime.InteropServices

Partial Module InitModule
    ''' <summary>
    ''' These fields are shared program-wide. The *_content strings are the word/document.xml texts
    ''' of the .docx templates, read by Şablon when the module is first used.
    ''' </summary>
    Public rapor_content1 As String = Şablon("rapor", "rapor_content1")
    ''' <summary>
    ''' Each of these calls reopens and rescans the same rapor resource; only the second argument
    ''' differs, choosing which marked section survives.
    ''' </summary>
    Public rapor_contentsoruşturmano As String = Şablon("rapor", "rapor_contentsoruşturmano")
    Public rapor_contentuzlaştırmano As String = Şablon("rapor", "rapor_contentuzlaştırmano")
    Public rapor_contentmahkeme As String = Şablon("rapor", "rapor_contentmahkeme")
    Public rapor_contentmahkemeno As String = Şablon("rapor", "rapor_contentmahkemeno")



    Public rapor_content2 As String = Şablon("rapor", "rapor_content2")

    Public rapor_contenttaraf As String = Şablon("rapor", "rapor_contenttaraf")

    Public rapor_content3 As String = Şablon("rapor", "rapor_content3")

    Public rapor_contentmasraf As String = Şablon("rapor", "rapor_contentmasraf")


    Public rapor_content4ilk As String = Şablon("rapor", "rapor_content4ilk")
    Public rapor_content4parag As String = Şablon("rapor", "rapor_content4parag")
    Public rapor_content4son As String = Şablon("rapor", "rapor_content4son")

    Public rapor_contentimza As String = Şablon("rapor", "rapor_contentimza")

    Public rapor_contentson As String = Şablon("rapor", "rapor_contentson")


    ''' <summary>
    ''' A one-argument call passes an empty section name, so every named section in the template is
    ''' dropped and only unmarked text stays.
    ''' </summary>
    Public cekilme_content As String = Şablon("cekilme")

    Public cezaevi_content As String = Şablon("cezaevi")

    Public davet_content As String = Şablon("davet")

    Public form_content As String = Şablon("form", "form_content")
    Public form_content_temsilci As String = Şablon("form", "form_content_temsilci")

    Public istinabe_content As String = Şablon("istinabe")

    Public masraf_content As String = Şablon("masraf")
    Public segbis_content As String = Şablon("segbis")


    Public sure_content As String = Şablon("sure")

    Public talimat_content As String = Şablon("talimat")

    Public tebligat_content As String = Şablon("tebligat")
    Public vasi_content As String = Şablon("vasi")

    Public belge_content As String = Şablon("belge")
    Public tutanak_content As String = Şablon("tutanak", "tutanak_content")
    Public tutanakteslim_content As String = Şablon("tutanak", "tutanakteslim_content")
    Public tutanakteslimmüzekkeresavcılık_content As String = Şablon("tutanak", "tutanakteslimmüzekkeresavcılık_content")
    Public tutanakteslimmüzekkeremahkeme_content As String = Şablon("tutanak", "tutanakteslimmüzekkeremahkeme_content")
    Public telefon_content As String = Şablon("telefon")
    Public formudf1 As String

    Public KVKKmetni As String = ResourceSet.GetString("KVKKmetni")

    Dim WithEvents MsgTimer As New Timer 'For MsgBoxTimer button customization
    Dim MsgCaption As String
    Dim AllButtonsText() As String

    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto)>
    Private Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function
    ''' <summary>
    ''' FindWindowEx searches the child windows of a parent handle, such as the buttons of a dialog
    ''' found by FindWindow, and SetWindowText replaces a window's caption.
    ''' </summary>
    Private Declare Auto Function FindWindowEx Lib "user32.dll" (ByVal parentHandle As IntPtr, ByVal childAfter As IntPtr, ByVal lclassName As String, ByVal windowTitle As String) As IntPtr
    Private Declare Auto Function SetWindowText Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal lpString As String) As Boolean

    ''' <summary>
    ''' The word/document.xml text of the template resource sAd (a .docx). A template that serves
    ''' several strings holds each one's own text between the comments &lt;!--name--&gt; and
    ''' &lt;!--/name--&gt;: the texts named other than sParça are left out and the comments dropped.
    ''' </summary>
    Private Function Şablon(sAd As String, Optional sParça As String = "") As String
        ' A .docx is a zip archive, and the resource must be stored as a byte array or the CType
        ' cast throws.
        Using zip As New IO.Compression.ZipArchive(New IO.MemoryStream(CType(ResourceSet.GetObject(sAd), Byte())))
            Using reader As New IO.StreamReader(zip.GetEntry("word/document.xml").Open())
                ' Removes each block whose opening name is not sParça, up to its matching closing
                ' comment through the \1 backreference. Singleline lets .*? cross line breaks, and
                ' [^/] keeps a closing comment from starting a match. Example:
                ' "<!--a-->X<!--/a--><!--b-->Y<!--/b-->Z" with sParça "a" leaves
                ' "<!--a-->X<!--/a-->Z".
                Dim xml As String = Text.RegularExpressions.Regex.Replace(reader.ReadToEnd(), "<!--(?!" & sParça & "-->)([^/].*?)-->.*?<!--/\1-->", "", Text.RegularExpressions.RegexOptions.Singleline)
                ' Strips the remaining markers, so the example becomes "XZ"; with an empty sParça
                ' it would be "Z".
                Return Text.RegularExpressions.Regex.Replace(xml, "<!--.*?-->", "")
            End Using
        End Using
    End Function


End Module
