Imports System.Data.SQLite
Imports System.Management
Imports Spire.Pdf
Imports System.Runtime.InteropServices

Partial Module InitModule
    ''' <summary>
    ''' These fields are shared program-wide and hold Nothing until assigned, so an early read gives
    ''' Nothing, not an empty string.
    ''' </summary>
    Public rapor_content1 As String
    Public rapor_contentsoruşturmano As String
    Public rapor_contentuzlaştırmano As String
    Public rapor_contentmahkeme As String
    Public rapor_contentmahkemeno As String



    Public rapor_content2 As String

    Public rapor_contenttaraf As String

    Public rapor_content3 As String

    Public rapor_contentmasraf As String


    Public rapor_content4ilk As String
    Public rapor_content4parag As String
    Public rapor_content4son As String

    Public rapor_contentimza As String

    Public rapor_contentson As String


    Public cekilme_content As String

    Public cezaevi_content As String

    Public davet_content As String

    Public form_content As String
    Public form_content_temsilci As String

    Public istinabe_content As String

    Public masraf_content As String
    Public segbis_content As String


    Public sure_content As String

    Public talimat_content As String

    Public tebligat_content As String
    Public vasi_content As String

    Public belge_content As String
    Public tutanak_content As String
    Public tutanakteslim_content As String
    Public tutanakteslimmüzekkeresavcılık_content As String
    Public tutanakteslimmüzekkeremahkeme_content As String
    Public telefon_content As String
    Public formudf1 As String

    Public KVKKmetni As String = ResourceSet.GetString("KVKKmetni")

    ''' <summary>
    ''' Dim makes these fields private to the module. WithEvents lets Handles clauses bind to the
    ''' timer's events.
    ''' </summary>
    Dim WithEvents MsgTimer As Timer 'For MsgBoxTimer button customization
    Dim MsgCaption As String
    Dim AllButtonsText() As String

    ''' <summary>
    ''' CharSet.Auto binds FindWindowW on Windows NT, so window titles are passed as Unicode. The
    ''' Declare Auto lines below follow the same rule.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto)>
    Private Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function
    Private Declare Auto Function FindWindowEx Lib "user32.dll" (ByVal parentHandle As IntPtr, ByVal childAfter As IntPtr, ByVal lclassName As String, ByVal windowTitle As String) As IntPtr
    Private Declare Auto Function SetWindowText Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal lpString As String) As Boolean


End Module
