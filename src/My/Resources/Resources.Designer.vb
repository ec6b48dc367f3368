Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Elreto.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property AllVersions() As String
            Get
                Return ResourceManager.GetString("AllVersions", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property ElretoUzlastirmaDLL() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ElretoUzlastirmaDLL", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property ElretoYedek() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("ElretoYedek", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property belge() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("belge", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property cekilme() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("cekilme", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property cezaevi() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("cezaevi", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property curl_ca_bundle32() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("curl_ca_bundle32", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property curl_ca_bundle64() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("curl_ca_bundle64", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property curl32() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("curl32", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property curl64() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("curl64", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property davet() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("davet", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property fonweb() As Global.System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("fonweb", resourceCulture)
                Return CType(obj,Global.System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property form() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("form", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property ililce() As String
            Get
                Return ResourceManager.GetString("ililce", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property istinabe() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("istinabe", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property libcurl_x32_def() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("libcurl_x32_def", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property libcurl_x32_dll() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("libcurl_x32_dll", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property libcurl_x64_def() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("libcurl_x64_def", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property libcurl_x64_dll() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("libcurl_x64_dll", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend ReadOnly Property Lisans() As String
            Get
                Return ResourceManager.GetString("Lisans", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property masraf() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("masraf", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property rapor() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("rapor", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property segbis() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("segbis", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property SQLite_Interop64() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("SQLite_Interop64", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property SQLite_Interop86() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("SQLite_Interop86", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property sure() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("sure", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_Compression() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_Compression", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_Compression_FileSystem() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_Compression_FileSystem", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_Compression_ZipFile() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_Compression_ZipFile", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_FileSystem() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_FileSystem", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_FileSystem_DriveInfo() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_FileSystem_DriveInfo", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_FileSystem_Primitives() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_FileSystem_Primitives", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_FileSystem_Watcher() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_FileSystem_Watcher", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_IsolatedStorage() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_IsolatedStorage", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_MemoryMappedFiles() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_MemoryMappedFiles", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_Pipes() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_Pipes", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property System_IO_UnmanagedMemoryStream() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("System_IO_UnmanagedMemoryStream", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property talimat() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("talimat", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property tebligat() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("tebligat", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property telefon() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("telefon", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property tutanak() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("tutanak", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Byte[].
        '''</summary>
        Friend ReadOnly Property vasi() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("vasi", resourceCulture)
                Return CType(obj,Byte())
            End Get
        End Property
    End Module
End Namespace
