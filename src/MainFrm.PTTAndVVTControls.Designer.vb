Partial Class MainFrm
    Inherits System.Windows.Forms.Form

    Friend WithEvents Mn_KısmiEdimsiz As ToolStripMenuItem
    Friend WithEvents Mn_Rapor As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem11 As ToolStripSeparator
    Friend WithEvents WhatsAppMenu As ContextMenuStrip
    Friend WithEvents DestekElsaTixToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents YazılımcıTorreTecToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PazarlamaSyvaViaToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents txtSuçTarihi As MaskedTextBox
    Friend WithEvents Label35 As Label
    Friend WithEvents ImageList2 As ImageList
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents BtnPTT As Button
    Friend WithEvents Mn_PTTtakip As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As ToolStripSeparator
    Friend WithEvents Mn_TarafVasiSeç As ToolStripMenuItem
    Friend WithEvents Mn_TarafTemsilciSeç As ToolStripMenuItem
    Friend WithEvents Mn_TarafVekilSeç As ToolStripMenuItem
    Friend WithEvents Mn_DosyaTeklifRapor As ToolStripMenuItem
    Friend WithEvents Mn_DosyaTeklifTutanak As ToolStripMenuItem
    Friend WithEvents BtnPortalSwitch As Button
    Friend WithEvents Panel7 As Panel
    Friend WithEvents txtEkAdres As TextBox
    Friend WithEvents Label39 As Label
    Friend WithEvents txtEkTel As TextBox
    Friend WithEvents Label40 As Label
    Friend WithEvents Button3 As Button
    Friend WithEvents txtEkAd As TextBox
    Friend WithEvents Label37 As Label
    Friend WithEvents txtEkTC As TextBox
    Friend WithEvents Label38 As Label
    Friend WithEvents ListVVT As ListView
    Friend WithEvents ColumnHeader9 As ColumnHeader
    Friend WithEvents ColumnHeader10 As ColumnHeader
    Friend WithEvents ColumnHeader13 As ColumnHeader
    Friend WithEvents ColumnHeader14 As ColumnHeader
    Friend WithEvents ColumnHeader12 As ColumnHeader
    Friend WithEvents Label36 As Label
    Friend WithEvents Button6 As Button
    Friend WithEvents Button7 As Button
    Friend WithEvents BtnPTTSorgula As Button
    Friend WithEvents Mn_DosyaTutanakTeslimTutanak As ToolStripMenuItem
    Friend WithEvents Mn_DosyaTutanakTeslimMüzekkere As ToolStripMenuItem
    Friend WithEvents Mn_TarafTelefon As ToolStripMenuItem
    Private WithEvents LisansMetni As RichTextBox

End Class
