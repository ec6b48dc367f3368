#Region "Imports"
Imports Spire
Imports System
Imports System.Web
Imports System.Drawing
Imports System.Data.SQLite
Imports System.ComponentModel
Imports System.Drawing.Imaging
Imports System.Management
Imports System.Security.Cryptography
Imports System.Windows.Forms

#End Region

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' WithEvents lets MainFrm methods bind to this menu item's events through a Handles clause,
    ''' and assigning a new item to the field moves those handlers to it.
    ''' </summary>
    Friend WithEvents Mn_WhatsAppEvnelor As System.Windows.Forms.ToolStripMenuItem

#End Region

End Class
