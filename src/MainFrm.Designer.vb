Partial Class MainFrm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainFrm))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.PanelT = New System.Windows.Forms.Panel
        Me.BtnPTT = New System.Windows.Forms.Button
        Me.chkManual = New System.Windows.Forms.CheckBox
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.BtnImza = New System.Windows.Forms.Button
        Me.TxtTelefonum = New System.Windows.Forms.MaskedTextBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.TxtAdresim = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.BtnBilgilerim = New System.Windows.Forms.Button
        Me.txtKim = New System.Windows.Forms.ComboBox
        Me.LblLisans = New System.Windows.Forms.LinkLabel
        Me.LblKodLbl = New System.Windows.Forms.Label
        Me.LblKod = New System.Windows.Forms.TextBox
        Me.KodMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mn_KodCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.lblNormal = New System.Windows.Forms.Label
        Me.lblBold = New System.Windows.Forms.Label
        Me.BtnGelen = New System.Windows.Forms.Button
        Me.BtnGenelRefresh = New System.Windows.Forms.Button
        Me.BtnOzet = New System.Windows.Forms.Button
        Me.UpDown1 = New System.Windows.Forms.NumericUpDown
        Me.PicLoading = New System.Windows.Forms.PictureBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.txtPuan = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.cmbIstatistik = New System.Windows.Forms.ComboBox
        Me.txtOrtalama = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.txtUzAdet = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.cmbDurum = New System.Windows.Forms.ComboBox
        Me.btnGüncelle = New System.Windows.Forms.Button
        Me.lblIsim = New System.Windows.Forms.Label
        Me.txtTC = New System.Windows.Forms.ComboBox
        Me.chkHatırla = New System.Windows.Forms.CheckBox
        Me.txtPass = New System.Windows.Forms.TextBox
        Me.btnConnect = New System.Windows.Forms.Button
        Me.ProfilePhoto = New System.Windows.Forms.PictureBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.BtnPortalSwitch = New System.Windows.Forms.Button
        Me.TxtURL = New System.Windows.Forms.TextBox
        Me.BtnPortal = New System.Windows.Forms.Button
        Me.TabMain = New System.Windows.Forms.TabControl
        Me.Tab0 = New System.Windows.Forms.TabPage
        Me.Tab1 = New System.Windows.Forms.TabPage
        Me.ReddiyatList = New System.Windows.Forms.DataGridView
        Me.ReddiyatMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mn_ReddiyatAll = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_ReddiyatCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelChrome = New System.Windows.Forms.TabPage
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TarafListPanel = New System.Windows.Forms.Panel
        Me.HSplit1 = New System.Windows.Forms.Splitter
        Me.PanelBilgi = New System.Windows.Forms.Panel
        Me.TxtBilgi = New System.Windows.Forms.TextBox
        Me.BilgiMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mn_BilgiTC = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_BilgiBaba = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_BilgiAna = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_BilgiTarih = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_BilgiYer = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_BilgiSeperator1 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_BilgiAdres = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_BilgiSeperator2 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_BilgiCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.TxtBilgiTitle = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnTümİptal = New System.Windows.Forms.Button
        Me.btnTümGüncelle = New System.Windows.Forms.Button
        Me.HSplit = New System.Windows.Forms.Splitter
        Me.TabDetay = New System.Windows.Forms.TabControl
        Me.Genel = New System.Windows.Forms.TabPage
        Me.txtSuçTarihi = New System.Windows.Forms.MaskedTextBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.txtGönderenSavcı = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.BtnRaporMetni = New System.Windows.Forms.Button
        Me.txtSavcı = New System.Windows.Forms.ComboBox
        Me.txtGörevTarihi = New System.Windows.Forms.MaskedTextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.txtSoruşturmaBirim = New System.Windows.Forms.TextBox
        Me.txtRaporTarihi = New System.Windows.Forms.MaskedTextBox
        Me.txtEkSüreTarihi = New System.Windows.Forms.MaskedTextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtSonuç = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtMahkemeNo = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtMahkeme = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtSoruşturmaNo = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtSuç = New System.Windows.Forms.TextBox
        Me.txtNotlar = New System.Windows.Forms.TextBox
        Me.Evraklar = New System.Windows.Forms.TabPage
        Me.EvrakTree = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelEvrakDetay = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.BtnPTTSorgula = New System.Windows.Forms.Button
        Me.Label30 = New System.Windows.Forms.Label
        Me.btnDetay = New System.Windows.Forms.Button
        Me.btnEvrakGüncelle = New System.Windows.Forms.Button
        Me.Talep = New System.Windows.Forms.TabPage
        Me.TalepList = New System.Windows.Forms.DataGridView
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.Label31 = New System.Windows.Forms.Label
        Me.btnTalepGüncelle = New System.Windows.Forms.Button
        Me.ProcessList = New System.Windows.Forms.ListView
        Me.Process = New System.Windows.Forms.ColumnHeader
        Me.Parameters = New System.Windows.Forms.ColumnHeader
        Me.PanelAdresSeç = New System.Windows.Forms.Panel
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.AdresList = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.Label6 = New System.Windows.Forms.Label
        Me.EvrakMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mn_PTTtakip = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator
        Me.EvrakSave = New System.Windows.Forms.ToolStripMenuItem
        Me.EvrakSaveShow = New System.Windows.Forms.ToolStripMenuItem
        Me.EvrakSeperator1 = New System.Windows.Forms.ToolStripSeparator
        Me.EvrakSaveAll = New System.Windows.Forms.ToolStripMenuItem
        Me.EvrakSeperator2 = New System.Windows.Forms.ToolStripSeparator
        Me.EvrakOpenFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.OzetList = New System.Windows.Forms.ListView
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader
        Me.PanelGelen = New System.Windows.Forms.Panel
        Me.TarafMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mn_TarafGüncelle = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafGüncelleTüm = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_TarafGüncelleTelefon = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafGüncelleAdres = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafGüncelleCezaevi = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafGüncelleVasi = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_TarafForm = New System.Windows.Forms.ToolStripMenuItem
        Me.YazışmalarToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafCezaevi = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafDavet = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafIstinabe = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafSegbis = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafTalimat = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafTebligat = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafVasi = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafTelefon = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_TarafInput = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafVasiSeç = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafTemsilciSeç = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TarafVekilSeç = New System.Windows.Forms.ToolStripMenuItem
        Me.PanelInput = New System.Windows.Forms.Panel
        Me.BtnAdresSil = New System.Windows.Forms.Button
        Me.EklenenAdresList = New System.Windows.Forms.ListView
        Me.ColumnHeader11 = New System.Windows.Forms.ColumnHeader
        Me.BtnTelAdresEkle = New System.Windows.Forms.Button
        Me.BtnTelSil = New System.Windows.Forms.Button
        Me.EklenenTelList = New System.Windows.Forms.ListView
        Me.ColumnHeader8 = New System.Windows.Forms.ColumnHeader
        Me.Label27 = New System.Windows.Forms.Label
        Me.btnInputCancel = New System.Windows.Forms.Button
        Me.btnInputSave = New System.Windows.Forms.Button
        Me.txtYeniTel = New System.Windows.Forms.MaskedTextBox
        Me.txtDTarihi = New System.Windows.Forms.MaskedTextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.txtYeniAdres = New System.Windows.Forms.TextBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.txtDYeri = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.txtBaba = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.txtAna = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.PanelChromeYedek = New System.Windows.Forms.Panel
        Me.PanelLisansYöntem = New System.Windows.Forms.Panel
        Me.BtnRequestAnahtar = New System.Windows.Forms.Button
        Me.BtnAnahtarCancel = New System.Windows.Forms.Button
        Me.TxtLisansAnahtar = New System.Windows.Forms.MaskedTextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.BtnOnline = New System.Windows.Forms.Button
        Me.BtnAnahtar = New System.Windows.Forms.Button
        Me.VSplit = New System.Windows.Forms.Splitter
        Me.DList = New System.Windows.Forms.ListBox
        Me.Imzam = New System.Windows.Forms.PictureBox
        Me.RequestList = New System.Windows.Forms.ListBox
        Me.RequestMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mn_RequestOnay = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_RequestRed = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.BtnWhatsApp = New System.Windows.Forms.ToolStripSplitButton
        Me.Mn_WhatsAppEvnelor = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_WhatsAppMelrelio = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_WhatsAppLorroza = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnLesson = New System.Windows.Forms.ToolStripSplitButton
        Me.Mn_KVKK = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_LisansMetni = New System.Windows.Forms.ToolStripMenuItem
        Me.BtnAdmin = New System.Windows.Forms.ToolStripSplitButton
        Me.Mn_GetAnahtar = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusLabel5 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem
        Me.ChromeYönetimEklentisiGerekliToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusLabel3 = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusLabel4 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.PanelTarihSaat = New System.Windows.Forms.Panel
        Me.BtnTarihSaatCANCEL = New System.Windows.Forms.Button
        Me.Label34 = New System.Windows.Forms.Label
        Me.BtnTarihSaatOK = New System.Windows.Forms.Button
        Me.TxtSegbisSaat = New System.Windows.Forms.MaskedTextBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.TxtSegbisTarih = New System.Windows.Forms.MaskedTextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.DosyaMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Mn_Rapor = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_DosyaBilgi = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_DosyaDosya = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaRapor = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TamEdimli = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_TamEdimsiz = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_KısmiEdimli = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_KısmiEdimsiz = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaOlumsuz = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTeklif = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTeklifRapor = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTeklifTutanak = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_DosyaEksüre = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaÇekil = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaMasraf = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_DosyaTutanakTeslim = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTutanakTeslimTutanak = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTutanakTeslimMüzekkere = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaBelge = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTutanak = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTaraf = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaCezaevi = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaDavet = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaIstinabe = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaSegbis = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTalimat = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaTebligat = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaVasi = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_DosyaOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaClear = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.Mn_DosyaTarafGüncelle = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaRefresh = New System.Windows.Forms.ToolStripMenuItem
        Me.Mn_DosyaRemove = New System.Windows.Forms.ToolStripMenuItem
        Me.WhatsAppMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.YazılımcıYenerALDAZOToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.txtEkAdres = New System.Windows.Forms.TextBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.txtEkTel = New System.Windows.Forms.TextBox
        Me.Label40 = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.txtEkAd = New System.Windows.Forms.TextBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.txtEkTC = New System.Windows.Forms.TextBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.ListVVT = New System.Windows.Forms.ListView
        Me.ColumnHeader9 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader10 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader13 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader14 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader12 = New System.Windows.Forms.ColumnHeader
        Me.Label36 = New System.Windows.Forms.Label
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.PanelT.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.KodMenu.SuspendLayout()
        CType(Me.UpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicLoading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProfilePhoto, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.TabMain.SuspendLayout()
        Me.Tab1.SuspendLayout()
        CType(Me.ReddiyatList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ReddiyatMenu.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.TarafListPanel.SuspendLayout()
        Me.PanelBilgi.SuspendLayout()
        Me.BilgiMenu.SuspendLayout()
        Me.TabDetay.SuspendLayout()
        Me.Genel.SuspendLayout()
        Me.Evraklar.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Talep.SuspendLayout()
        CType(Me.TalepList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel5.SuspendLayout()
        Me.PanelAdresSeç.SuspendLayout()
        Me.EvrakMenu.SuspendLayout()
        Me.TarafMenu.SuspendLayout()
        Me.PanelInput.SuspendLayout()
        Me.PanelLisansYöntem.SuspendLayout()
        CType(Me.Imzam, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RequestMenu.SuspendLayout()
        Me.PanelTarihSaat.SuspendLayout()
        Me.DosyaMenu.SuspendLayout()
        Me.WhatsAppMenu.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel7.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelT
        '
        Me.PanelT.BackColor = System.Drawing.SystemColors.ControlLight
        Me.PanelT.BackgroundImage = CType(resources.GetObject("PanelT.BackgroundImage"), System.Drawing.Image)
        Me.PanelT.Controls.Add(Me.BtnPTT)
        Me.PanelT.Controls.Add(Me.chkManual)
        Me.PanelT.Controls.Add(Me.Panel3)
        Me.PanelT.Controls.Add(Me.BtnBilgilerim)
        Me.PanelT.Controls.Add(Me.txtKim)
        Me.PanelT.Controls.Add(Me.LblLisans)
        Me.PanelT.Controls.Add(Me.LblKodLbl)
        Me.PanelT.Controls.Add(Me.LblKod)
        Me.PanelT.Controls.Add(Me.lblNormal)
        Me.PanelT.Controls.Add(Me.lblBold)
        Me.PanelT.Controls.Add(Me.BtnGelen)
        Me.PanelT.Controls.Add(Me.BtnGenelRefresh)
        Me.PanelT.Controls.Add(Me.BtnOzet)
        Me.PanelT.Controls.Add(Me.UpDown1)
        Me.PanelT.Controls.Add(Me.PicLoading)
        Me.PanelT.Controls.Add(Me.Label18)
        Me.PanelT.Controls.Add(Me.txtPuan)
        Me.PanelT.Controls.Add(Me.Label17)
        Me.PanelT.Controls.Add(Me.Label15)
        Me.PanelT.Controls.Add(Me.cmbIstatistik)
        Me.PanelT.Controls.Add(Me.txtOrtalama)
        Me.PanelT.Controls.Add(Me.Label14)
        Me.PanelT.Controls.Add(Me.txtUzAdet)
        Me.PanelT.Controls.Add(Me.Label13)
        Me.PanelT.Controls.Add(Me.cmbDurum)
        Me.PanelT.Controls.Add(Me.btnGüncelle)
        Me.PanelT.Controls.Add(Me.lblIsim)
        Me.PanelT.Controls.Add(Me.txtTC)
        Me.PanelT.Controls.Add(Me.chkHatırla)
        Me.PanelT.Controls.Add(Me.txtPass)
        Me.PanelT.Controls.Add(Me.btnConnect)
        Me.PanelT.Controls.Add(Me.ProfilePhoto)
        Me.PanelT.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelT.Location = New System.Drawing.Point(0, 0)
        Me.PanelT.Name = "PanelT"
        Me.PanelT.Size = New System.Drawing.Size(1080, 82)
        Me.PanelT.TabIndex = 19
        '
        'BtnPTT
        '
        Me.BtnPTT.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnPTT.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnPTT.FlatAppearance.BorderSize = 0
        Me.BtnPTT.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnPTT.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnPTT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPTT.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnPTT.Location = New System.Drawing.Point(524, 30)
        Me.BtnPTT.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnPTT.Name = "BtnPTT"
        Me.BtnPTT.Size = New System.Drawing.Size(111, 22)
        Me.BtnPTT.TabIndex = 79
        Me.BtnPTT.Text = "PTT Gönderi Takip"
        Me.BtnPTT.UseVisualStyleBackColor = False
        '
        'chkManual
        '
        Me.chkManual.AutoSize = True
        Me.chkManual.BackColor = System.Drawing.Color.Transparent
        Me.chkManual.Enabled = False
        Me.chkManual.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkManual.Location = New System.Drawing.Point(569, 10)
        Me.chkManual.Name = "chkManual"
        Me.chkManual.Size = New System.Drawing.Size(125, 18)
        Me.chkManual.TabIndex = 78
        Me.chkManual.Text = "Kendim Giriş Yaparım"
        Me.chkManual.UseVisualStyleBackColor = False
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.Beige
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.BtnImza)
        Me.Panel3.Controls.Add(Me.TxtTelefonum)
        Me.Panel3.Controls.Add(Me.Label29)
        Me.Panel3.Controls.Add(Me.TxtAdresim)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Location = New System.Drawing.Point(574, 41)
        Me.Panel3.MaximumSize = New System.Drawing.Size(400, 68)
        Me.Panel3.MinimumSize = New System.Drawing.Size(175, 68)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(400, 68)
        Me.Panel3.TabIndex = 46
        Me.Panel3.Visible = False
        '
        'BtnImza
        '
        Me.BtnImza.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnImza.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnImza.FlatAppearance.BorderSize = 0
        Me.BtnImza.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnImza.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnImza.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnImza.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnImza.Location = New System.Drawing.Point(337, 43)
        Me.BtnImza.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnImza.Name = "BtnImza"
        Me.BtnImza.Size = New System.Drawing.Size(57, 20)
        Me.BtnImza.TabIndex = 67
        Me.BtnImza.Text = "İmzam"
        Me.BtnImza.UseCompatibleTextRendering = True
        Me.BtnImza.UseVisualStyleBackColor = False
        '
        'TxtTelefonum
        '
        Me.TxtTelefonum.BackColor = System.Drawing.Color.Beige
        Me.TxtTelefonum.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtTelefonum.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TxtTelefonum.Location = New System.Drawing.Point(78, 44)
        Me.TxtTelefonum.Mask = "999 000 0000"
        Me.TxtTelefonum.Name = "TxtTelefonum"
        Me.TxtTelefonum.Size = New System.Drawing.Size(90, 20)
        Me.TxtTelefonum.TabIndex = 66
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label29.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.Label29.Location = New System.Drawing.Point(2, 47)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(72, 14)
        Me.Label29.TabIndex = 65
        Me.Label29.Text = "Telefonunuz :"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtAdresim
        '
        Me.TxtAdresim.BackColor = System.Drawing.Color.Beige
        Me.TxtAdresim.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtAdresim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.TxtAdresim.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TxtAdresim.Location = New System.Drawing.Point(78, 2)
        Me.TxtAdresim.MaxLength = 0
        Me.TxtAdresim.Multiline = True
        Me.TxtAdresim.Name = "TxtAdresim"
        Me.TxtAdresim.Size = New System.Drawing.Size(316, 40)
        Me.TxtAdresim.TabIndex = 44
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label2.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.Label2.Location = New System.Drawing.Point(15, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 14)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Adresiniz :"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BtnBilgilerim
        '
        Me.BtnBilgilerim.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnBilgilerim.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnBilgilerim.FlatAppearance.BorderSize = 0
        Me.BtnBilgilerim.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnBilgilerim.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnBilgilerim.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnBilgilerim.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnBilgilerim.Location = New System.Drawing.Point(721, 10)
        Me.BtnBilgilerim.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnBilgilerim.Name = "BtnBilgilerim"
        Me.BtnBilgilerim.Size = New System.Drawing.Size(58, 22)
        Me.BtnBilgilerim.TabIndex = 45
        Me.BtnBilgilerim.Text = "Bilgilerim"
        Me.BtnBilgilerim.UseVisualStyleBackColor = False
        '
        'txtKim
        '
        Me.txtKim.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtKim.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.txtKim.DropDownWidth = 200
        Me.txtKim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtKim.ForeColor = System.Drawing.Color.DarkRed
        Me.txtKim.FormattingEnabled = True
        Me.txtKim.Location = New System.Drawing.Point(9, 7)
        Me.txtKim.Name = "txtKim"
        Me.txtKim.Size = New System.Drawing.Size(157, 22)
        Me.txtKim.TabIndex = 1
        '
        'LblLisans
        '
        Me.LblLisans.AutoSize = True
        Me.LblLisans.BackColor = System.Drawing.Color.Transparent
        Me.LblLisans.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.LblLisans.ForeColor = System.Drawing.Color.Red
        Me.LblLisans.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.LblLisans.LinkColor = System.Drawing.Color.Red
        Me.LblLisans.Location = New System.Drawing.Point(766, 31)
        Me.LblLisans.Name = "LblLisans"
        Me.LblLisans.Size = New System.Drawing.Size(45, 15)
        Me.LblLisans.TabIndex = 44
        Me.LblLisans.TabStop = True
        Me.LblLisans.Text = "Lisans"
        Me.LblLisans.Visible = False
        '
        'LblKodLbl
        '
        Me.LblKodLbl.AutoSize = True
        Me.LblKodLbl.BackColor = System.Drawing.Color.Transparent
        Me.LblKodLbl.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.LblKodLbl.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.LblKodLbl.Location = New System.Drawing.Point(662, 31)
        Me.LblKodLbl.Name = "LblKodLbl"
        Me.LblKodLbl.Size = New System.Drawing.Size(98, 15)
        Me.LblKodLbl.TabIndex = 42
        Me.LblKodLbl.Text = "Uygulama Kodu:"
        Me.LblKodLbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.LblKodLbl.Visible = False
        '
        'LblKod
        '
        Me.LblKod.BackColor = System.Drawing.SystemColors.ControlLight
        Me.LblKod.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LblKod.ContextMenuStrip = Me.KodMenu
        Me.LblKod.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.LblKod.ForeColor = System.Drawing.Color.Chocolate
        Me.LblKod.Location = New System.Drawing.Point(894, 15)
        Me.LblKod.Name = "LblKod"
        Me.LblKod.ReadOnly = True
        Me.LblKod.ShortcutsEnabled = False
        Me.LblKod.Size = New System.Drawing.Size(51, 14)
        Me.LblKod.TabIndex = 41
        Me.LblKod.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.LblKod.Visible = False
        '
        'KodMenu
        '
        Me.KodMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_KodCopy})
        Me.KodMenu.Name = "KodMenu"
        Me.KodMenu.Size = New System.Drawing.Size(217, 26)
        '
        'Mn_KodCopy
        '
        Me.Mn_KodCopy.Image = CType(resources.GetObject("Mn_KodCopy.Image"), System.Drawing.Image)
        Me.Mn_KodCopy.Name = "Mn_KodCopy"
        Me.Mn_KodCopy.Size = New System.Drawing.Size(216, 22)
        Me.Mn_KodCopy.Text = "Uygulama kodunu kopyala"
        '
        'lblNormal
        '
        Me.lblNormal.AutoSize = True
        Me.lblNormal.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.lblNormal.Location = New System.Drawing.Point(760, 56)
        Me.lblNormal.Margin = New System.Windows.Forms.Padding(0)
        Me.lblNormal.Name = "lblNormal"
        Me.lblNormal.Size = New System.Drawing.Size(40, 14)
        Me.lblNormal.TabIndex = 38
        Me.lblNormal.Text = "Normal"
        Me.lblNormal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblNormal.Visible = False
        '
        'lblBold
        '
        Me.lblBold.AutoSize = True
        Me.lblBold.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.lblBold.Location = New System.Drawing.Point(803, 56)
        Me.lblBold.Name = "lblBold"
        Me.lblBold.Size = New System.Drawing.Size(31, 14)
        Me.lblBold.TabIndex = 37
        Me.lblBold.Text = "Bold"
        Me.lblBold.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblBold.Visible = False
        '
        'BtnGelen
        '
        Me.BtnGelen.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnGelen.Enabled = False
        Me.BtnGelen.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnGelen.FlatAppearance.BorderSize = 0
        Me.BtnGelen.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnGelen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnGelen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnGelen.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnGelen.Location = New System.Drawing.Point(903, 53)
        Me.BtnGelen.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnGelen.Name = "BtnGelen"
        Me.BtnGelen.Size = New System.Drawing.Size(90, 22)
        Me.BtnGelen.TabIndex = 15
        Me.BtnGelen.Text = "Gelen İşler"
        Me.BtnGelen.UseVisualStyleBackColor = False
        '
        'BtnGenelRefresh
        '
        Me.BtnGenelRefresh.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnGenelRefresh.Enabled = False
        Me.BtnGenelRefresh.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnGenelRefresh.FlatAppearance.BorderSize = 0
        Me.BtnGenelRefresh.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnGenelRefresh.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnGenelRefresh.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnGenelRefresh.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnGenelRefresh.Image = CType(resources.GetObject("BtnGenelRefresh.Image"), System.Drawing.Image)
        Me.BtnGenelRefresh.Location = New System.Drawing.Point(9, 53)
        Me.BtnGenelRefresh.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnGenelRefresh.Name = "BtnGenelRefresh"
        Me.BtnGenelRefresh.Size = New System.Drawing.Size(22, 22)
        Me.BtnGenelRefresh.TabIndex = 35
        Me.BtnGenelRefresh.UseVisualStyleBackColor = False
        '
        'BtnOzet
        '
        Me.BtnOzet.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnOzet.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnOzet.FlatAppearance.BorderSize = 0
        Me.BtnOzet.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnOzet.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnOzet.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnOzet.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnOzet.Location = New System.Drawing.Point(335, 53)
        Me.BtnOzet.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnOzet.Name = "BtnOzet"
        Me.BtnOzet.Size = New System.Drawing.Size(41, 22)
        Me.BtnOzet.TabIndex = 11
        Me.BtnOzet.Text = "Özet"
        Me.BtnOzet.UseVisualStyleBackColor = False
        '
        'UpDown1
        '
        Me.UpDown1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UpDown1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.UpDown1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.UpDown1.Location = New System.Drawing.Point(271, 53)
        Me.UpDown1.Maximum = New Decimal(New Integer() {2030, 0, 0, 0})
        Me.UpDown1.Minimum = New Decimal(New Integer() {2018, 0, 0, 0})
        Me.UpDown1.Name = "UpDown1"
        Me.UpDown1.ReadOnly = True
        Me.UpDown1.Size = New System.Drawing.Size(56, 22)
        Me.UpDown1.TabIndex = 10
        Me.UpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UpDown1.Value = New Decimal(New Integer() {2018, 0, 0, 0})
        '
        'PicLoading
        '
        Me.PicLoading.Image = CType(resources.GetObject("PicLoading.Image"), System.Drawing.Image)
        Me.PicLoading.Location = New System.Drawing.Point(824, 15)
        Me.PicLoading.Name = "PicLoading"
        Me.PicLoading.Size = New System.Drawing.Size(16, 16)
        Me.PicLoading.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PicLoading.TabIndex = 30
        Me.PicLoading.TabStop = False
        Me.PicLoading.Visible = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.BackColor = System.Drawing.Color.Transparent
        Me.Label18.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label18.Location = New System.Drawing.Point(515, 37)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(47, 14)
        Me.Label18.TabIndex = 32
        Me.Label18.Text = "Puanınız"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtPuan
        '
        Me.txtPuan.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtPuan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPuan.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtPuan.ForeColor = System.Drawing.Color.DarkRed
        Me.txtPuan.Location = New System.Drawing.Point(510, 54)
        Me.txtPuan.MaxLength = 0
        Me.txtPuan.Name = "txtPuan"
        Me.txtPuan.ReadOnly = True
        Me.txtPuan.Size = New System.Drawing.Size(57, 20)
        Me.txtPuan.TabIndex = 14
        Me.txtPuan.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label17.Location = New System.Drawing.Point(451, 37)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(50, 14)
        Me.Label17.TabIndex = 30
        Me.Label17.Text = "Ortalama"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label15.Location = New System.Drawing.Point(120, 36)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(51, 14)
        Me.Label15.TabIndex = 27
        Me.Label15.Text = "İstatistik :"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbIstatistik
        '
        Me.cmbIstatistik.BackColor = System.Drawing.SystemColors.ControlLight
        Me.cmbIstatistik.DropDownHeight = 120
        Me.cmbIstatistik.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbIstatistik.DropDownWidth = 220
        Me.cmbIstatistik.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.cmbIstatistik.ForeColor = System.Drawing.Color.DarkRed
        Me.cmbIstatistik.FormattingEnabled = True
        Me.cmbIstatistik.IntegralHeight = False
        Me.cmbIstatistik.ItemHeight = 14
        Me.cmbIstatistik.Location = New System.Drawing.Point(123, 53)
        Me.cmbIstatistik.Name = "cmbIstatistik"
        Me.cmbIstatistik.Size = New System.Drawing.Size(149, 22)
        Me.cmbIstatistik.TabIndex = 9
        '
        'txtOrtalama
        '
        Me.txtOrtalama.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtOrtalama.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtOrtalama.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtOrtalama.ForeColor = System.Drawing.Color.RoyalBlue
        Me.txtOrtalama.Location = New System.Drawing.Point(447, 54)
        Me.txtOrtalama.MaxLength = 0
        Me.txtOrtalama.Name = "txtOrtalama"
        Me.txtOrtalama.ReadOnly = True
        Me.txtOrtalama.Size = New System.Drawing.Size(57, 20)
        Me.txtOrtalama.TabIndex = 13
        Me.txtOrtalama.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label14.Location = New System.Drawing.Point(384, 37)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(56, 14)
        Me.Label14.TabIndex = 24
        Me.Label14.Text = "Kişi Sayısı"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'txtUzAdet
        '
        Me.txtUzAdet.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtUzAdet.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUzAdet.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtUzAdet.ForeColor = System.Drawing.Color.ForestGreen
        Me.txtUzAdet.Location = New System.Drawing.Point(384, 54)
        Me.txtUzAdet.MaxLength = 0
        Me.txtUzAdet.Name = "txtUzAdet"
        Me.txtUzAdet.ReadOnly = True
        Me.txtUzAdet.Size = New System.Drawing.Size(57, 20)
        Me.txtUzAdet.TabIndex = 12
        Me.txtUzAdet.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label13.Location = New System.Drawing.Point(34, 36)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(44, 14)
        Me.Label13.TabIndex = 22
        Me.Label13.Text = "Durum :"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbDurum
        '
        Me.cmbDurum.BackColor = System.Drawing.SystemColors.ControlLight
        Me.cmbDurum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDurum.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.cmbDurum.ForeColor = System.Drawing.Color.DarkRed
        Me.cmbDurum.FormattingEnabled = True
        Me.cmbDurum.Items.AddRange(New Object() {"AKTİF", "PASİF"})
        Me.cmbDurum.Location = New System.Drawing.Point(37, 53)
        Me.cmbDurum.Name = "cmbDurum"
        Me.cmbDurum.Size = New System.Drawing.Size(80, 22)
        Me.cmbDurum.TabIndex = 8
        '
        'btnGüncelle
        '
        Me.btnGüncelle.BackColor = System.Drawing.Color.Gainsboro
        Me.btnGüncelle.Enabled = False
        Me.btnGüncelle.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnGüncelle.FlatAppearance.BorderSize = 0
        Me.btnGüncelle.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnGüncelle.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnGüncelle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGüncelle.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnGüncelle.Location = New System.Drawing.Point(447, 7)
        Me.btnGüncelle.Margin = New System.Windows.Forms.Padding(0)
        Me.btnGüncelle.Name = "btnGüncelle"
        Me.btnGüncelle.Size = New System.Drawing.Size(57, 22)
        Me.btnGüncelle.TabIndex = 5
        Me.btnGüncelle.Text = "Güncelle"
        Me.btnGüncelle.UseVisualStyleBackColor = False
        '
        'lblIsim
        '
        Me.lblIsim.AutoSize = True
        Me.lblIsim.BackColor = System.Drawing.Color.Transparent
        Me.lblIsim.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.lblIsim.ForeColor = System.Drawing.Color.SandyBrown
        Me.lblIsim.Location = New System.Drawing.Point(890, 31)
        Me.lblIsim.Name = "lblIsim"
        Me.lblIsim.Size = New System.Drawing.Size(103, 19)
        Me.lblIsim.TabIndex = 19
        Me.lblIsim.Text = "Uzlaştırmacı"
        Me.lblIsim.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTC
        '
        Me.txtTC.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtTC.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.txtTC.ForeColor = System.Drawing.Color.Blue
        Me.txtTC.FormattingEnabled = True
        Me.txtTC.Location = New System.Drawing.Point(172, 7)
        Me.txtTC.Name = "txtTC"
        Me.txtTC.Size = New System.Drawing.Size(94, 22)
        Me.txtTC.TabIndex = 2
        '
        'chkHatırla
        '
        Me.chkHatırla.AutoSize = True
        Me.chkHatırla.BackColor = System.Drawing.Color.Transparent
        Me.chkHatırla.Enabled = False
        Me.chkHatırla.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.chkHatırla.Location = New System.Drawing.Point(510, 10)
        Me.chkHatırla.Name = "chkHatırla"
        Me.chkHatırla.Size = New System.Drawing.Size(53, 18)
        Me.chkHatırla.TabIndex = 7
        Me.chkHatırla.Text = "Hatırla"
        Me.chkHatırla.UseVisualStyleBackColor = False
        '
        'txtPass
        '
        Me.txtPass.BackColor = System.Drawing.SystemColors.ControlLight
        Me.txtPass.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPass.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.txtPass.ForeColor = System.Drawing.Color.DarkRed
        Me.txtPass.Location = New System.Drawing.Point(271, 8)
        Me.txtPass.MaxLength = 0
        Me.txtPass.Name = "txtPass"
        Me.txtPass.ShortcutsEnabled = False
        Me.txtPass.Size = New System.Drawing.Size(105, 20)
        Me.txtPass.TabIndex = 3
        Me.txtPass.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtPass.UseSystemPasswordChar = True
        '
        'btnConnect
        '
        Me.btnConnect.BackColor = System.Drawing.Color.Gainsboro
        Me.btnConnect.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnConnect.FlatAppearance.BorderSize = 0
        Me.btnConnect.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnConnect.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnConnect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnConnect.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnConnect.Location = New System.Drawing.Point(384, 7)
        Me.btnConnect.Margin = New System.Windows.Forms.Padding(0)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(57, 22)
        Me.btnConnect.TabIndex = 4
        Me.btnConnect.Text = "Bağlan"
        Me.btnConnect.UseVisualStyleBackColor = False
        '
        'ProfilePhoto
        '
        Me.ProfilePhoto.Location = New System.Drawing.Point(652, 32)
        Me.ProfilePhoto.Name = "ProfilePhoto"
        Me.ProfilePhoto.Size = New System.Drawing.Size(38, 42)
        Me.ProfilePhoto.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.ProfilePhoto.TabIndex = 77
        Me.ProfilePhoto.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BtnPortalSwitch)
        Me.Panel1.Controls.Add(Me.TxtURL)
        Me.Panel1.Controls.Add(Me.BtnPortal)
        Me.Panel1.Controls.Add(Me.TabMain)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 82)
        Me.Panel1.MinimumSize = New System.Drawing.Size(500, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(574, 506)
        Me.Panel1.TabIndex = 26
        '
        'BtnPortalSwitch
        '
        Me.BtnPortalSwitch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnPortalSwitch.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnPortalSwitch.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnPortalSwitch.FlatAppearance.BorderSize = 0
        Me.BtnPortalSwitch.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnPortalSwitch.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnPortalSwitch.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPortalSwitch.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.BtnPortalSwitch.Location = New System.Drawing.Point(210, 0)
        Me.BtnPortalSwitch.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnPortalSwitch.Name = "BtnPortalSwitch"
        Me.BtnPortalSwitch.Size = New System.Drawing.Size(62, 20)
        Me.BtnPortalSwitch.TabIndex = 71
        Me.BtnPortalSwitch.Tag = ""
        Me.BtnPortalSwitch.Text = "Portala Geç"
        Me.BtnPortalSwitch.UseCompatibleTextRendering = True
        Me.BtnPortalSwitch.UseVisualStyleBackColor = False
        Me.BtnPortalSwitch.Visible = False
        '
        'TxtURL
        '
        Me.TxtURL.Location = New System.Drawing.Point(242, 3)
        Me.TxtURL.Name = "TxtURL"
        Me.TxtURL.ReadOnly = True
        Me.TxtURL.Size = New System.Drawing.Size(251, 20)
        Me.TxtURL.TabIndex = 70
        Me.TxtURL.Visible = False
        '
        'BtnPortal
        '
        Me.BtnPortal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnPortal.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnPortal.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnPortal.FlatAppearance.BorderSize = 0
        Me.BtnPortal.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnPortal.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnPortal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPortal.Font = New System.Drawing.Font("Arial", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.BtnPortal.Location = New System.Drawing.Point(451, 3)
        Me.BtnPortal.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnPortal.Name = "BtnPortal"
        Me.BtnPortal.Size = New System.Drawing.Size(120, 20)
        Me.BtnPortal.TabIndex = 69
        Me.BtnPortal.Tag = ""
        Me.BtnPortal.Text = "Portalı Uygulamadan Ayır"
        Me.BtnPortal.UseCompatibleTextRendering = True
        Me.BtnPortal.UseVisualStyleBackColor = False
        Me.BtnPortal.Visible = False
        '
        'TabMain
        '
        Me.TabMain.Controls.Add(Me.Tab0)
        Me.TabMain.Controls.Add(Me.Tab1)
        Me.TabMain.Controls.Add(Me.PanelChrome)
        Me.TabMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabMain.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.TabMain.HotTrack = True
        Me.TabMain.ItemSize = New System.Drawing.Size(65, 22)
        Me.TabMain.Location = New System.Drawing.Point(0, 0)
        Me.TabMain.Margin = New System.Windows.Forms.Padding(0)
        Me.TabMain.Name = "TabMain"
        Me.TabMain.SelectedIndex = 0
        Me.TabMain.Size = New System.Drawing.Size(574, 506)
        Me.TabMain.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.TabMain.TabIndex = 29
        '
        'Tab0
        '
        Me.Tab0.BackColor = System.Drawing.SystemColors.Control
        Me.Tab0.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Tab0.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Tab0.Location = New System.Drawing.Point(4, 26)
        Me.Tab0.Name = "Tab0"
        Me.Tab0.Size = New System.Drawing.Size(566, 476)
        Me.Tab0.TabIndex = 0
        Me.Tab0.Text = "Dosyalarım"
        '
        'Tab1
        '
        Me.Tab1.BackColor = System.Drawing.SystemColors.Control
        Me.Tab1.Controls.Add(Me.ReddiyatList)
        Me.Tab1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Tab1.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Tab1.Location = New System.Drawing.Point(4, 26)
        Me.Tab1.Name = "Tab1"
        Me.Tab1.Size = New System.Drawing.Size(566, 476)
        Me.Tab1.TabIndex = 1
        Me.Tab1.Text = "Reddiyatlarım"
        '
        'ReddiyatList
        '
        Me.ReddiyatList.AllowUserToAddRows = False
        Me.ReddiyatList.AllowUserToDeleteRows = False
        Me.ReddiyatList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.ReddiyatList.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.ReddiyatList.BackgroundColor = System.Drawing.SystemColors.Control
        Me.ReddiyatList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ReddiyatList.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        Me.ReddiyatList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.ReddiyatList.ContextMenuStrip = Me.ReddiyatMenu
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.Color.RoyalBlue
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ReddiyatList.DefaultCellStyle = DataGridViewCellStyle1
        Me.ReddiyatList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ReddiyatList.GridColor = System.Drawing.SystemColors.ControlLight
        Me.ReddiyatList.Location = New System.Drawing.Point(0, 0)
        Me.ReddiyatList.Name = "ReddiyatList"
        Me.ReddiyatList.ReadOnly = True
        Me.ReddiyatList.RowHeadersVisible = False
        Me.ReddiyatList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.ReddiyatList.Size = New System.Drawing.Size(566, 476)
        Me.ReddiyatList.TabIndex = 1
        '
        'ReddiyatMenu
        '
        Me.ReddiyatMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_ReddiyatAll, Me.ToolStripMenuItem2, Me.Mn_ReddiyatCopy})
        Me.ReddiyatMenu.Name = "KodMenu"
        Me.ReddiyatMenu.Size = New System.Drawing.Size(140, 54)
        '
        'Mn_ReddiyatAll
        '
        Me.Mn_ReddiyatAll.Image = CType(resources.GetObject("Mn_ReddiyatAll.Image"), System.Drawing.Image)
        Me.Mn_ReddiyatAll.Name = "Mn_ReddiyatAll"
        Me.Mn_ReddiyatAll.Size = New System.Drawing.Size(139, 22)
        Me.Mn_ReddiyatAll.Text = "Tümünü seç"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(136, 6)
        '
        'Mn_ReddiyatCopy
        '
        Me.Mn_ReddiyatCopy.Image = CType(resources.GetObject("Mn_ReddiyatCopy.Image"), System.Drawing.Image)
        Me.Mn_ReddiyatCopy.Name = "Mn_ReddiyatCopy"
        Me.Mn_ReddiyatCopy.Size = New System.Drawing.Size(139, 22)
        Me.Mn_ReddiyatCopy.Text = "Kopyala"
        '
        'PanelChrome
        '
        Me.PanelChrome.AutoScroll = True
        Me.PanelChrome.BackColor = System.Drawing.SystemColors.Control
        Me.PanelChrome.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PanelChrome.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.PanelChrome.ForeColor = System.Drawing.Color.RoyalBlue
        Me.PanelChrome.Location = New System.Drawing.Point(4, 26)
        Me.PanelChrome.Name = "PanelChrome"
        Me.PanelChrome.Size = New System.Drawing.Size(566, 476)
        Me.PanelChrome.TabIndex = 3
        Me.PanelChrome.Text = "Portal"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TarafListPanel)
        Me.Panel2.Controls.Add(Me.btnTümİptal)
        Me.Panel2.Controls.Add(Me.btnTümGüncelle)
        Me.Panel2.Controls.Add(Me.HSplit)
        Me.Panel2.Controls.Add(Me.TabDetay)
        Me.Panel2.Controls.Add(Me.ProcessList)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(580, 82)
        Me.Panel2.MinimumSize = New System.Drawing.Size(500, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(500, 506)
        Me.Panel2.TabIndex = 27
        '
        'TarafListPanel
        '
        Me.TarafListPanel.AutoScroll = True
        Me.TarafListPanel.Controls.Add(Me.HSplit1)
        Me.TarafListPanel.Controls.Add(Me.PanelBilgi)
        Me.TarafListPanel.Controls.Add(Me.Label3)
        Me.TarafListPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TarafListPanel.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.TarafListPanel.Location = New System.Drawing.Point(0, 25)
        Me.TarafListPanel.MinimumSize = New System.Drawing.Size(0, 216)
        Me.TarafListPanel.Name = "TarafListPanel"
        Me.TarafListPanel.Size = New System.Drawing.Size(500, 236)
        Me.TarafListPanel.TabIndex = 64
        '
        'HSplit1
        '
        Me.HSplit1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.HSplit1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HSplit1.Location = New System.Drawing.Point(0, 180)
        Me.HSplit1.Margin = New System.Windows.Forms.Padding(0)
        Me.HSplit1.MinExtra = 150
        Me.HSplit1.MinimumSize = New System.Drawing.Size(6, 6)
        Me.HSplit1.MinSize = 50
        Me.HSplit1.Name = "HSplit1"
        Me.HSplit1.Size = New System.Drawing.Size(500, 6)
        Me.HSplit1.TabIndex = 79
        Me.HSplit1.TabStop = False
        Me.HSplit1.Visible = False
        '
        'PanelBilgi
        '
        Me.PanelBilgi.Controls.Add(Me.TxtBilgi)
        Me.PanelBilgi.Controls.Add(Me.TxtBilgiTitle)
        Me.PanelBilgi.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBilgi.Location = New System.Drawing.Point(0, 186)
        Me.PanelBilgi.MinimumSize = New System.Drawing.Size(0, 50)
        Me.PanelBilgi.Name = "PanelBilgi"
        Me.PanelBilgi.Size = New System.Drawing.Size(500, 50)
        Me.PanelBilgi.TabIndex = 77
        Me.PanelBilgi.Visible = False
        '
        'TxtBilgi
        '
        Me.TxtBilgi.BackColor = System.Drawing.Color.AntiqueWhite
        Me.TxtBilgi.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtBilgi.ContextMenuStrip = Me.BilgiMenu
        Me.TxtBilgi.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtBilgi.ForeColor = System.Drawing.Color.MidnightBlue
        Me.TxtBilgi.Location = New System.Drawing.Point(0, 17)
        Me.TxtBilgi.Multiline = True
        Me.TxtBilgi.Name = "TxtBilgi"
        Me.TxtBilgi.ReadOnly = True
        Me.TxtBilgi.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtBilgi.ShortcutsEnabled = False
        Me.TxtBilgi.Size = New System.Drawing.Size(500, 33)
        Me.TxtBilgi.TabIndex = 0
        '
        'BilgiMenu
        '
        Me.BilgiMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_BilgiTC, Me.Mn_BilgiBaba, Me.Mn_BilgiAna, Me.Mn_BilgiTarih, Me.Mn_BilgiYer, Me.Mn_BilgiSeperator1, Me.Mn_BilgiAdres, Me.Mn_BilgiSeperator2, Me.Mn_BilgiCopy})
        Me.BilgiMenu.Name = "BilgiMenu"
        Me.BilgiMenu.Size = New System.Drawing.Size(254, 170)
        '
        'Mn_BilgiTC
        '
        Me.Mn_BilgiTC.Name = "Mn_BilgiTC"
        Me.Mn_BilgiTC.Size = New System.Drawing.Size(253, 22)
        Me.Mn_BilgiTC.Text = "T.C. Kimlik Numarası olarak ayarla"
        '
        'Mn_BilgiBaba
        '
        Me.Mn_BilgiBaba.Name = "Mn_BilgiBaba"
        Me.Mn_BilgiBaba.Size = New System.Drawing.Size(253, 22)
        Me.Mn_BilgiBaba.Text = "Baba Adı olarak ayarla"
        '
        'Mn_BilgiAna
        '
        Me.Mn_BilgiAna.Name = "Mn_BilgiAna"
        Me.Mn_BilgiAna.Size = New System.Drawing.Size(253, 22)
        Me.Mn_BilgiAna.Text = "Anne Adı olarak ayarla"
        '
        'Mn_BilgiTarih
        '
        Me.Mn_BilgiTarih.Name = "Mn_BilgiTarih"
        Me.Mn_BilgiTarih.Size = New System.Drawing.Size(253, 22)
        Me.Mn_BilgiTarih.Text = "Doğum Tarihi olarak ayarla"
        '
        'Mn_BilgiYer
        '
        Me.Mn_BilgiYer.Name = "Mn_BilgiYer"
        Me.Mn_BilgiYer.Size = New System.Drawing.Size(253, 22)
        Me.Mn_BilgiYer.Text = "Doğum Yeri olarak ayarla"
        '
        'Mn_BilgiSeperator1
        '
        Me.Mn_BilgiSeperator1.Name = "Mn_BilgiSeperator1"
        Me.Mn_BilgiSeperator1.Size = New System.Drawing.Size(250, 6)
        '
        'Mn_BilgiAdres
        '
        Me.Mn_BilgiAdres.Image = CType(resources.GetObject("Mn_BilgiAdres.Image"), System.Drawing.Image)
        Me.Mn_BilgiAdres.Name = "Mn_BilgiAdres"
        Me.Mn_BilgiAdres.Size = New System.Drawing.Size(253, 22)
        Me.Mn_BilgiAdres.Text = "Adresi ekle"
        '
        'Mn_BilgiSeperator2
        '
        Me.Mn_BilgiSeperator2.Name = "Mn_BilgiSeperator2"
        Me.Mn_BilgiSeperator2.Size = New System.Drawing.Size(250, 6)
        '
        'Mn_BilgiCopy
        '
        Me.Mn_BilgiCopy.Image = CType(resources.GetObject("Mn_BilgiCopy.Image"), System.Drawing.Image)
        Me.Mn_BilgiCopy.Name = "Mn_BilgiCopy"
        Me.Mn_BilgiCopy.Size = New System.Drawing.Size(253, 22)
        Me.Mn_BilgiCopy.Text = "Kopyala"
        '
        'TxtBilgiTitle
        '
        Me.TxtBilgiTitle.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.TxtBilgiTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtBilgiTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtBilgiTitle.ForeColor = System.Drawing.SystemColors.Window
        Me.TxtBilgiTitle.Location = New System.Drawing.Point(0, 0)
        Me.TxtBilgiTitle.Multiline = True
        Me.TxtBilgiTitle.Name = "TxtBilgiTitle"
        Me.TxtBilgiTitle.ReadOnly = True
        Me.TxtBilgiTitle.ShortcutsEnabled = False
        Me.TxtBilgiTitle.Size = New System.Drawing.Size(500, 17)
        Me.TxtBilgiTitle.TabIndex = 1
        Me.TxtBilgiTitle.Text = "Aşağıdaki bilgi içerisinden, veri olarak kullanmak istediğniz metni seçerek sağ tı" & _
            "klayınız."
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.MenuHighlight
        Me.Label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label3.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label3.Location = New System.Drawing.Point(0, 0)
        Me.Label3.MinimumSize = New System.Drawing.Size(100, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(500, 16)
        Me.Label3.TabIndex = 49
        Me.Label3.Text = "DOSYANIN TARAFLARI"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnTümİptal
        '
        Me.btnTümİptal.BackColor = System.Drawing.Color.Gainsboro
        Me.btnTümİptal.Enabled = False
        Me.btnTümİptal.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnTümİptal.FlatAppearance.BorderSize = 0
        Me.btnTümİptal.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnTümİptal.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnTümİptal.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTümİptal.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnTümİptal.Location = New System.Drawing.Point(268, 462)
        Me.btnTümİptal.Name = "btnTümİptal"
        Me.btnTümİptal.Size = New System.Drawing.Size(97, 24)
        Me.btnTümİptal.TabIndex = 69
        Me.btnTümİptal.Text = "Tümünü İptal Et"
        Me.btnTümİptal.UseVisualStyleBackColor = False
        '
        'btnTümGüncelle
        '
        Me.btnTümGüncelle.Dock = System.Windows.Forms.DockStyle.Top
        Me.btnTümGüncelle.Enabled = False
        Me.btnTümGüncelle.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnTümGüncelle.FlatAppearance.BorderSize = 0
        Me.btnTümGüncelle.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnTümGüncelle.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnTümGüncelle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTümGüncelle.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnTümGüncelle.Location = New System.Drawing.Point(0, 0)
        Me.btnTümGüncelle.MaximumSize = New System.Drawing.Size(0, 25)
        Me.btnTümGüncelle.Name = "btnTümGüncelle"
        Me.btnTümGüncelle.Size = New System.Drawing.Size(500, 25)
        Me.btnTümGüncelle.TabIndex = 65
        Me.btnTümGüncelle.Text = "Seçili Dosyanın Tüm Taraf Verilerini Güncelle"
        Me.btnTümGüncelle.UseVisualStyleBackColor = True
        '
        'HSplit
        '
        Me.HSplit.BackColor = System.Drawing.SystemColors.ControlLight
        Me.HSplit.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HSplit.Location = New System.Drawing.Point(0, 261)
        Me.HSplit.Margin = New System.Windows.Forms.Padding(0)
        Me.HSplit.MinimumSize = New System.Drawing.Size(6, 6)
        Me.HSplit.Name = "HSplit"
        Me.HSplit.Size = New System.Drawing.Size(500, 6)
        Me.HSplit.TabIndex = 71
        Me.HSplit.TabStop = False
        '
        'TabDetay
        '
        Me.TabDetay.Controls.Add(Me.Genel)
        Me.TabDetay.Controls.Add(Me.Evraklar)
        Me.TabDetay.Controls.Add(Me.Talep)
        Me.TabDetay.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TabDetay.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.TabDetay.HotTrack = True
        Me.TabDetay.Location = New System.Drawing.Point(0, 267)
        Me.TabDetay.MinimumSize = New System.Drawing.Size(0, 215)
        Me.TabDetay.Name = "TabDetay"
        Me.TabDetay.SelectedIndex = 0
        Me.TabDetay.Size = New System.Drawing.Size(500, 215)
        Me.TabDetay.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        Me.TabDetay.TabIndex = 67
        '
        'Genel
        '
        Me.Genel.AutoScroll = True
        Me.Genel.BackColor = System.Drawing.SystemColors.Control
        Me.Genel.Controls.Add(Me.txtSuçTarihi)
        Me.Genel.Controls.Add(Me.Label35)
        Me.Genel.Controls.Add(Me.txtGönderenSavcı)
        Me.Genel.Controls.Add(Me.Label1)
        Me.Genel.Controls.Add(Me.BtnRaporMetni)
        Me.Genel.Controls.Add(Me.txtSavcı)
        Me.Genel.Controls.Add(Me.txtGörevTarihi)
        Me.Genel.Controls.Add(Me.Label20)
        Me.Genel.Controls.Add(Me.Label19)
        Me.Genel.Controls.Add(Me.Label16)
        Me.Genel.Controls.Add(Me.txtSoruşturmaBirim)
        Me.Genel.Controls.Add(Me.txtRaporTarihi)
        Me.Genel.Controls.Add(Me.txtEkSüreTarihi)
        Me.Genel.Controls.Add(Me.Label12)
        Me.Genel.Controls.Add(Me.Label11)
        Me.Genel.Controls.Add(Me.Label10)
        Me.Genel.Controls.Add(Me.txtSonuç)
        Me.Genel.Controls.Add(Me.Label9)
        Me.Genel.Controls.Add(Me.Label8)
        Me.Genel.Controls.Add(Me.txtMahkemeNo)
        Me.Genel.Controls.Add(Me.Label7)
        Me.Genel.Controls.Add(Me.txtMahkeme)
        Me.Genel.Controls.Add(Me.Label5)
        Me.Genel.Controls.Add(Me.txtSoruşturmaNo)
        Me.Genel.Controls.Add(Me.Label4)
        Me.Genel.Controls.Add(Me.txtSuç)
        Me.Genel.Controls.Add(Me.txtNotlar)
        Me.Genel.Location = New System.Drawing.Point(4, 23)
        Me.Genel.Name = "Genel"
        Me.Genel.Padding = New System.Windows.Forms.Padding(3)
        Me.Genel.Size = New System.Drawing.Size(492, 188)
        Me.Genel.TabIndex = 2
        Me.Genel.Tag = "0"
        Me.Genel.Text = "Genel"
        '
        'txtSuçTarihi
        '
        Me.txtSuçTarihi.AllowPromptAsInput = False
        Me.txtSuçTarihi.BackColor = System.Drawing.SystemColors.Control
        Me.txtSuçTarihi.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSuçTarihi.Location = New System.Drawing.Point(413, 49)
        Me.txtSuçTarihi.Mask = "00/00/0000"
        Me.txtSuçTarihi.Name = "txtSuçTarihi"
        Me.txtSuçTarihi.Size = New System.Drawing.Size(70, 20)
        Me.txtSuçTarihi.TabIndex = 40
        Me.txtSuçTarihi.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtSuçTarihi.ValidatingType = GetType(Date)
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label35.Location = New System.Drawing.Point(363, 51)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(48, 14)
        Me.Label35.TabIndex = 49
        Me.Label35.Text = "S.Tarihi :"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtGönderenSavcı
        '
        Me.txtGönderenSavcı.BackColor = System.Drawing.SystemColors.Control
        Me.txtGönderenSavcı.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGönderenSavcı.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtGönderenSavcı.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtGönderenSavcı.Location = New System.Drawing.Point(68, 93)
        Me.txtGönderenSavcı.MaxLength = 0
        Me.txtGönderenSavcı.Name = "txtGönderenSavcı"
        Me.txtGönderenSavcı.Size = New System.Drawing.Size(285, 20)
        Me.txtGönderenSavcı.TabIndex = 43
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label1.Location = New System.Drawing.Point(2, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 14)
        Me.Label1.TabIndex = 48
        Me.Label1.Text = "Gön.Savcı :"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BtnRaporMetni
        '
        Me.BtnRaporMetni.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnRaporMetni.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnRaporMetni.FlatAppearance.BorderSize = 0
        Me.BtnRaporMetni.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnRaporMetni.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnRaporMetni.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnRaporMetni.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnRaporMetni.Location = New System.Drawing.Point(413, 139)
        Me.BtnRaporMetni.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnRaporMetni.Name = "BtnRaporMetni"
        Me.BtnRaporMetni.Size = New System.Drawing.Size(70, 41)
        Me.BtnRaporMetni.TabIndex = 48
        Me.BtnRaporMetni.Text = "Raporu Göster"
        Me.BtnRaporMetni.UseVisualStyleBackColor = False
        '
        'txtSavcı
        '
        Me.txtSavcı.BackColor = System.Drawing.SystemColors.Control
        Me.txtSavcı.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtSavcı.ForeColor = System.Drawing.Color.DarkRed
        Me.txtSavcı.FormattingEnabled = True
        Me.txtSavcı.Location = New System.Drawing.Point(68, 70)
        Me.txtSavcı.Name = "txtSavcı"
        Me.txtSavcı.Size = New System.Drawing.Size(285, 22)
        Me.txtSavcı.TabIndex = 41
        '
        'txtGörevTarihi
        '
        Me.txtGörevTarihi.AllowPromptAsInput = False
        Me.txtGörevTarihi.BackColor = System.Drawing.SystemColors.Control
        Me.txtGörevTarihi.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGörevTarihi.Location = New System.Drawing.Point(413, 71)
        Me.txtGörevTarihi.Mask = "00/00/0000"
        Me.txtGörevTarihi.Name = "txtGörevTarihi"
        Me.txtGörevTarihi.Size = New System.Drawing.Size(70, 20)
        Me.txtGörevTarihi.TabIndex = 42
        Me.txtGörevTarihi.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtGörevTarihi.ValidatingType = GetType(Date)
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label20.Location = New System.Drawing.Point(368, 72)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(43, 14)
        Me.Label20.TabIndex = 39
        Me.Label20.Text = "Görev :"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label19.Location = New System.Drawing.Point(363, 7)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(48, 14)
        Me.Label19.TabIndex = 38
        Me.Label19.Text = "Sor. No :"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label16.Location = New System.Drawing.Point(7, 74)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(58, 14)
        Me.Label16.TabIndex = 37
        Me.Label16.Text = "Ulz.Savcı :"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSoruşturmaBirim
        '
        Me.txtSoruşturmaBirim.BackColor = System.Drawing.SystemColors.Control
        Me.txtSoruşturmaBirim.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSoruşturmaBirim.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtSoruşturmaBirim.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSoruşturmaBirim.Location = New System.Drawing.Point(68, 5)
        Me.txtSoruşturmaBirim.MaxLength = 0
        Me.txtSoruşturmaBirim.Name = "txtSoruşturmaBirim"
        Me.txtSoruşturmaBirim.Size = New System.Drawing.Size(285, 20)
        Me.txtSoruşturmaBirim.TabIndex = 35
        '
        'txtRaporTarihi
        '
        Me.txtRaporTarihi.BackColor = System.Drawing.SystemColors.Control
        Me.txtRaporTarihi.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtRaporTarihi.Location = New System.Drawing.Point(68, 115)
        Me.txtRaporTarihi.Mask = "00/00/0000"
        Me.txtRaporTarihi.Name = "txtRaporTarihi"
        Me.txtRaporTarihi.Size = New System.Drawing.Size(64, 20)
        Me.txtRaporTarihi.TabIndex = 45
        Me.txtRaporTarihi.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtRaporTarihi.ValidatingType = GetType(Date)
        '
        'txtEkSüreTarihi
        '
        Me.txtEkSüreTarihi.AllowPromptAsInput = False
        Me.txtEkSüreTarihi.BackColor = System.Drawing.SystemColors.Control
        Me.txtEkSüreTarihi.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEkSüreTarihi.Location = New System.Drawing.Point(413, 93)
        Me.txtEkSüreTarihi.Mask = "00/00/0000"
        Me.txtEkSüreTarihi.Name = "txtEkSüreTarihi"
        Me.txtEkSüreTarihi.Size = New System.Drawing.Size(70, 20)
        Me.txtEkSüreTarihi.TabIndex = 44
        Me.txtEkSüreTarihi.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtEkSüreTarihi.ValidatingType = GetType(Date)
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label12.Location = New System.Drawing.Point(24, 139)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(41, 14)
        Me.Label12.TabIndex = 32
        Me.Label12.Text = "Notlar :"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label11.Location = New System.Drawing.Point(361, 95)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(50, 14)
        Me.Label11.TabIndex = 28
        Me.Label11.Text = "Ek Süre :"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label10.Location = New System.Drawing.Point(23, 118)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(42, 14)
        Me.Label10.TabIndex = 26
        Me.Label10.Text = "Rapor :"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSonuç
        '
        Me.txtSonuç.BackColor = System.Drawing.SystemColors.Control
        Me.txtSonuç.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.txtSonuç.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtSonuç.ForeColor = System.Drawing.Color.DarkRed
        Me.txtSonuç.FormattingEnabled = True
        Me.txtSonuç.Items.AddRange(New Object() {"", "UZLAŞMA EDİMSİZ OLARAK GERÇEKLEŞTİ", "UZLAŞMA EDİMLİ OLARAK GERÇEKLEŞTİ", "UZLAŞMA GERÇEKLEŞMEDİ", "UZLAŞMA EDİMSİZ VE KISMİ OLARAK GERÇEKLEŞTİ", "UZLAŞMA EDİMLİ VE KISMİ OLARAK GERÇEKLEŞTİ", "UZLAŞMA TEKLİF AŞAMASINDA OLUMSUZ"})
        Me.txtSonuç.Location = New System.Drawing.Point(206, 115)
        Me.txtSonuç.Name = "txtSonuç"
        Me.txtSonuç.Size = New System.Drawing.Size(277, 22)
        Me.txtSonuç.TabIndex = 46
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label9.Location = New System.Drawing.Point(161, 118)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(44, 14)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "Sonuç :"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label8.Location = New System.Drawing.Point(358, 30)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 14)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "Esas No :"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMahkemeNo
        '
        Me.txtMahkemeNo.BackColor = System.Drawing.SystemColors.Control
        Me.txtMahkemeNo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMahkemeNo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtMahkemeNo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMahkemeNo.Location = New System.Drawing.Point(413, 27)
        Me.txtMahkemeNo.MaxLength = 0
        Me.txtMahkemeNo.Name = "txtMahkemeNo"
        Me.txtMahkemeNo.Size = New System.Drawing.Size(70, 20)
        Me.txtMahkemeNo.TabIndex = 38
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label7.Location = New System.Drawing.Point(7, 30)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(58, 14)
        Me.Label7.TabIndex = 20
        Me.Label7.Text = "Mahkeme :"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtMahkeme
        '
        Me.txtMahkeme.BackColor = System.Drawing.SystemColors.Control
        Me.txtMahkeme.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMahkeme.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtMahkeme.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMahkeme.Location = New System.Drawing.Point(68, 27)
        Me.txtMahkeme.MaxLength = 0
        Me.txtMahkeme.Name = "txtMahkeme"
        Me.txtMahkeme.Size = New System.Drawing.Size(285, 20)
        Me.txtMahkeme.TabIndex = 37
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label5.Location = New System.Drawing.Point(7, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 14)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Sor. Birim :"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSoruşturmaNo
        '
        Me.txtSoruşturmaNo.BackColor = System.Drawing.SystemColors.Control
        Me.txtSoruşturmaNo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSoruşturmaNo.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtSoruşturmaNo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSoruşturmaNo.Location = New System.Drawing.Point(413, 5)
        Me.txtSoruşturmaNo.MaxLength = 0
        Me.txtSoruşturmaNo.Name = "txtSoruşturmaNo"
        Me.txtSoruşturmaNo.Size = New System.Drawing.Size(70, 20)
        Me.txtSoruşturmaNo.TabIndex = 36
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label4.Location = New System.Drawing.Point(33, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 14)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Suç :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSuç
        '
        Me.txtSuç.BackColor = System.Drawing.SystemColors.Control
        Me.txtSuç.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSuç.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtSuç.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSuç.Location = New System.Drawing.Point(68, 49)
        Me.txtSuç.MaxLength = 0
        Me.txtSuç.Name = "txtSuç"
        Me.txtSuç.Size = New System.Drawing.Size(285, 20)
        Me.txtSuç.TabIndex = 39
        '
        'txtNotlar
        '
        Me.txtNotlar.BackColor = System.Drawing.SystemColors.Control
        Me.txtNotlar.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.txtNotlar.Location = New System.Drawing.Point(68, 139)
        Me.txtNotlar.Multiline = True
        Me.txtNotlar.Name = "txtNotlar"
        Me.txtNotlar.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNotlar.Size = New System.Drawing.Size(339, 41)
        Me.txtNotlar.TabIndex = 47
        '
        'Evraklar
        '
        Me.Evraklar.AutoScroll = True
        Me.Evraklar.AutoScrollMargin = New System.Drawing.Size(3, 3)
        Me.Evraklar.BackColor = System.Drawing.SystemColors.Control
        Me.Evraklar.Controls.Add(Me.EvrakTree)
        Me.Evraklar.Controls.Add(Me.PanelEvrakDetay)
        Me.Evraklar.Controls.Add(Me.Panel4)
        Me.Evraklar.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Evraklar.Location = New System.Drawing.Point(4, 23)
        Me.Evraklar.Name = "Evraklar"
        Me.Evraklar.Padding = New System.Windows.Forms.Padding(3)
        Me.Evraklar.Size = New System.Drawing.Size(492, 188)
        Me.Evraklar.TabIndex = 0
        Me.Evraklar.Tag = "0"
        Me.Evraklar.Text = "Evraklar"
        Me.Evraklar.ToolTipText = "Seçili dosyaya ait evraklar."
        '
        'EvrakTree
        '
        Me.EvrakTree.BackColor = System.Drawing.SystemColors.Control
        Me.EvrakTree.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.EvrakTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EvrakTree.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.EvrakTree.HotTracking = True
        Me.EvrakTree.ImageIndex = 0
        Me.EvrakTree.ImageList = Me.ImageList1
        Me.EvrakTree.Location = New System.Drawing.Point(3, 27)
        Me.EvrakTree.Name = "EvrakTree"
        Me.EvrakTree.SelectedImageIndex = 0
        Me.EvrakTree.ShowNodeToolTips = True
        Me.EvrakTree.Size = New System.Drawing.Size(259, 158)
        Me.EvrakTree.TabIndex = 0
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(20, 20)
        Me.ImageList1.TransparentColor = System.Drawing.SystemColors.Control
        '
        'PanelEvrakDetay
        '
        Me.PanelEvrakDetay.AutoScroll = True
        Me.PanelEvrakDetay.BackColor = System.Drawing.Color.LemonChiffon
        Me.PanelEvrakDetay.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelEvrakDetay.Location = New System.Drawing.Point(262, 27)
        Me.PanelEvrakDetay.Name = "PanelEvrakDetay"
        Me.PanelEvrakDetay.Size = New System.Drawing.Size(227, 158)
        Me.PanelEvrakDetay.TabIndex = 2
        Me.PanelEvrakDetay.Visible = False
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.BtnPTTSorgula)
        Me.Panel4.Controls.Add(Me.Label30)
        Me.Panel4.Controls.Add(Me.btnDetay)
        Me.Panel4.Controls.Add(Me.btnEvrakGüncelle)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(3, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(486, 24)
        Me.Panel4.TabIndex = 1
        '
        'BtnPTTSorgula
        '
        Me.BtnPTTSorgula.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnPTTSorgula.Enabled = False
        Me.BtnPTTSorgula.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnPTTSorgula.FlatAppearance.BorderSize = 0
        Me.BtnPTTSorgula.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnPTTSorgula.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnPTTSorgula.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnPTTSorgula.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnPTTSorgula.Location = New System.Drawing.Point(68, 0)
        Me.BtnPTTSorgula.Name = "BtnPTTSorgula"
        Me.BtnPTTSorgula.Size = New System.Drawing.Size(124, 24)
        Me.BtnPTTSorgula.TabIndex = 44
        Me.BtnPTTSorgula.Text = "PTT Gönderi Sorgula"
        Me.BtnPTTSorgula.UseVisualStyleBackColor = False
        Me.BtnPTTSorgula.Visible = False
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Label30.ForeColor = System.Drawing.Color.DarkRed
        Me.Label30.Location = New System.Drawing.Point(68, 5)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(0, 15)
        Me.Label30.TabIndex = 43
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label30.Visible = False
        '
        'btnDetay
        '
        Me.btnDetay.BackColor = System.Drawing.Color.Gainsboro
        Me.btnDetay.Dock = System.Windows.Forms.DockStyle.Right
        Me.btnDetay.Enabled = False
        Me.btnDetay.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnDetay.FlatAppearance.BorderSize = 0
        Me.btnDetay.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnDetay.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnDetay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDetay.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnDetay.Location = New System.Drawing.Point(407, 0)
        Me.btnDetay.Name = "btnDetay"
        Me.btnDetay.Size = New System.Drawing.Size(79, 24)
        Me.btnDetay.TabIndex = 12
        Me.btnDetay.Tag = ""
        Me.btnDetay.Text = "Detay Gizle"
        Me.btnDetay.UseVisualStyleBackColor = False
        '
        'btnEvrakGüncelle
        '
        Me.btnEvrakGüncelle.BackColor = System.Drawing.Color.Gainsboro
        Me.btnEvrakGüncelle.Enabled = False
        Me.btnEvrakGüncelle.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnEvrakGüncelle.FlatAppearance.BorderSize = 0
        Me.btnEvrakGüncelle.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnEvrakGüncelle.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnEvrakGüncelle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnEvrakGüncelle.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnEvrakGüncelle.Location = New System.Drawing.Point(0, 0)
        Me.btnEvrakGüncelle.Name = "btnEvrakGüncelle"
        Me.btnEvrakGüncelle.Size = New System.Drawing.Size(62, 24)
        Me.btnEvrakGüncelle.TabIndex = 11
        Me.btnEvrakGüncelle.Text = "Güncelle"
        Me.btnEvrakGüncelle.UseVisualStyleBackColor = False
        '
        'Talep
        '
        Me.Talep.AutoScroll = True
        Me.Talep.AutoScrollMargin = New System.Drawing.Size(3, 3)
        Me.Talep.BackColor = System.Drawing.SystemColors.Control
        Me.Talep.Controls.Add(Me.TalepList)
        Me.Talep.Controls.Add(Me.Panel5)
        Me.Talep.Font = New System.Drawing.Font("Calibri", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Talep.Location = New System.Drawing.Point(4, 23)
        Me.Talep.Name = "Talep"
        Me.Talep.Padding = New System.Windows.Forms.Padding(3)
        Me.Talep.Size = New System.Drawing.Size(492, 188)
        Me.Talep.TabIndex = 1
        Me.Talep.Tag = "0"
        Me.Talep.Text = "Talep ve Sonuçlar"
        Me.Talep.ToolTipText = "Dosya için yaptığınız talepler ve sonuçları."
        '
        'TalepList
        '
        Me.TalepList.AllowUserToAddRows = False
        Me.TalepList.AllowUserToDeleteRows = False
        Me.TalepList.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.TalepList.BackgroundColor = System.Drawing.SystemColors.Control
        Me.TalepList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TalepList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.TalepList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TalepList.Location = New System.Drawing.Point(3, 27)
        Me.TalepList.MultiSelect = False
        Me.TalepList.Name = "TalepList"
        Me.TalepList.ReadOnly = True
        Me.TalepList.RowHeadersVisible = False
        Me.TalepList.Size = New System.Drawing.Size(486, 158)
        Me.TalepList.TabIndex = 0
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.Label31)
        Me.Panel5.Controls.Add(Me.btnTalepGüncelle)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel5.Location = New System.Drawing.Point(3, 3)
        Me.Panel5.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(486, 24)
        Me.Panel5.TabIndex = 2
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Label31.ForeColor = System.Drawing.Color.DarkRed
        Me.Label31.Location = New System.Drawing.Point(68, 5)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(0, 15)
        Me.Label31.TabIndex = 44
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label31.Visible = False
        '
        'btnTalepGüncelle
        '
        Me.btnTalepGüncelle.BackColor = System.Drawing.Color.Gainsboro
        Me.btnTalepGüncelle.Enabled = False
        Me.btnTalepGüncelle.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnTalepGüncelle.FlatAppearance.BorderSize = 0
        Me.btnTalepGüncelle.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnTalepGüncelle.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnTalepGüncelle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnTalepGüncelle.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnTalepGüncelle.Location = New System.Drawing.Point(0, 0)
        Me.btnTalepGüncelle.Name = "btnTalepGüncelle"
        Me.btnTalepGüncelle.Size = New System.Drawing.Size(62, 24)
        Me.btnTalepGüncelle.TabIndex = 11
        Me.btnTalepGüncelle.Text = "Güncelle"
        Me.btnTalepGüncelle.UseVisualStyleBackColor = False
        '
        'ProcessList
        '
        Me.ProcessList.BackColor = System.Drawing.SystemColors.Control
        Me.ProcessList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ProcessList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Process, Me.Parameters})
        Me.ProcessList.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProcessList.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.ProcessList.ForeColor = System.Drawing.Color.OrangeRed
        Me.ProcessList.FullRowSelect = True
        Me.ProcessList.HideSelection = False
        Me.ProcessList.Location = New System.Drawing.Point(0, 482)
        Me.ProcessList.MultiSelect = False
        Me.ProcessList.Name = "ProcessList"
        Me.ProcessList.Size = New System.Drawing.Size(500, 24)
        Me.ProcessList.TabIndex = 68
        Me.ProcessList.UseCompatibleStateImageBehavior = False
        Me.ProcessList.View = System.Windows.Forms.View.Details
        '
        'Process
        '
        Me.Process.Text = "▲ Sıradaki Portal Veri Güncellemeleri"
        Me.Process.Width = 213
        '
        'Parameters
        '
        Me.Parameters.Text = "Parametre"
        Me.Parameters.Width = 0
        '
        'PanelAdresSeç
        '
        Me.PanelAdresSeç.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelAdresSeç.Controls.Add(Me.Button2)
        Me.PanelAdresSeç.Controls.Add(Me.Button1)
        Me.PanelAdresSeç.Controls.Add(Me.AdresList)
        Me.PanelAdresSeç.Controls.Add(Me.Label6)
        Me.PanelAdresSeç.Cursor = System.Windows.Forms.Cursors.Default
        Me.PanelAdresSeç.Location = New System.Drawing.Point(-104, 443)
        Me.PanelAdresSeç.Name = "PanelAdresSeç"
        Me.PanelAdresSeç.Size = New System.Drawing.Size(573, 130)
        Me.PanelAdresSeç.TabIndex = 28
        Me.PanelAdresSeç.Visible = False
        '
        'Button2
        '
        Me.Button2.BackColor = System.Drawing.Color.DarkOrange
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Button2.Location = New System.Drawing.Point(496, 0)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(73, 23)
        Me.Button2.TabIndex = 72
        Me.Button2.Text = "Vazgeç"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.DarkOrange
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Button1.Location = New System.Drawing.Point(415, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(73, 23)
        Me.Button1.TabIndex = 71
        Me.Button1.Text = "Seç"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'AdresList
        '
        Me.AdresList.Activation = System.Windows.Forms.ItemActivation.OneClick
        Me.AdresList.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.AdresList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.AdresList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.AdresList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AdresList.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.AdresList.ForeColor = System.Drawing.Color.OrangeRed
        Me.AdresList.FullRowSelect = True
        Me.AdresList.GridLines = True
        Me.AdresList.HideSelection = False
        Me.AdresList.Location = New System.Drawing.Point(0, 24)
        Me.AdresList.MultiSelect = False
        Me.AdresList.Name = "AdresList"
        Me.AdresList.Size = New System.Drawing.Size(571, 104)
        Me.AdresList.TabIndex = 69
        Me.AdresList.UseCompatibleStateImageBehavior = False
        Me.AdresList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Adres Türü"
        Me.ColumnHeader1.Width = 150
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Adres"
        Me.ColumnHeader2.Width = 400
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.DarkOrange
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Label6.Location = New System.Drawing.Point(0, 0)
        Me.Label6.MinimumSize = New System.Drawing.Size(100, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(571, 24)
        Me.Label6.TabIndex = 70
        Me.Label6.Text = "Belgede kullanılmasını istediğiniz adresi seçiniz..."
        '
        'EvrakMenu
        '
        Me.EvrakMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_PTTtakip, Me.ToolStripMenuItem12, Me.EvrakSave, Me.EvrakSaveShow, Me.EvrakSeperator1, Me.EvrakSaveAll, Me.EvrakSeperator2, Me.EvrakOpenFolder})
        Me.EvrakMenu.Name = "EvrakMenu"
        Me.EvrakMenu.Size = New System.Drawing.Size(220, 132)
        Me.EvrakMenu.Text = "Evrak Menü"
        '
        'Mn_PTTtakip
        '
        Me.Mn_PTTtakip.Name = "Mn_PTTtakip"
        Me.Mn_PTTtakip.Size = New System.Drawing.Size(219, 22)
        Me.Mn_PTTtakip.Text = "PTT Gönderi sorgula..."
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(216, 6)
        '
        'EvrakSave
        '
        Me.EvrakSave.Image = CType(resources.GetObject("EvrakSave.Image"), System.Drawing.Image)
        Me.EvrakSave.Name = "EvrakSave"
        Me.EvrakSave.Size = New System.Drawing.Size(219, 22)
        Me.EvrakSave.Text = "Kaydet"
        '
        'EvrakSaveShow
        '
        Me.EvrakSaveShow.Image = CType(resources.GetObject("EvrakSaveShow.Image"), System.Drawing.Image)
        Me.EvrakSaveShow.Name = "EvrakSaveShow"
        Me.EvrakSaveShow.Size = New System.Drawing.Size(219, 22)
        Me.EvrakSaveShow.Text = "Kaydet ve görüntüle"
        '
        'EvrakSeperator1
        '
        Me.EvrakSeperator1.Name = "EvrakSeperator1"
        Me.EvrakSeperator1.Size = New System.Drawing.Size(216, 6)
        '
        'EvrakSaveAll
        '
        Me.EvrakSaveAll.Image = CType(resources.GetObject("EvrakSaveAll.Image"), System.Drawing.Image)
        Me.EvrakSaveAll.Name = "EvrakSaveAll"
        Me.EvrakSaveAll.Size = New System.Drawing.Size(219, 22)
        Me.EvrakSaveAll.Text = "Kategorinin tümünü kaydet"
        '
        'EvrakSeperator2
        '
        Me.EvrakSeperator2.Name = "EvrakSeperator2"
        Me.EvrakSeperator2.Size = New System.Drawing.Size(216, 6)
        '
        'EvrakOpenFolder
        '
        Me.EvrakOpenFolder.Image = CType(resources.GetObject("EvrakOpenFolder.Image"), System.Drawing.Image)
        Me.EvrakOpenFolder.Name = "EvrakOpenFolder"
        Me.EvrakOpenFolder.Size = New System.Drawing.Size(219, 22)
        Me.EvrakOpenFolder.Text = "Evrak klasörünü aç..."
        '
        'OzetList
        '
        Me.OzetList.BackColor = System.Drawing.SystemColors.Control
        Me.OzetList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7})
        Me.OzetList.FullRowSelect = True
        Me.OzetList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.OzetList.HideSelection = False
        Me.OzetList.Location = New System.Drawing.Point(12, 478)
        Me.OzetList.MultiSelect = False
        Me.OzetList.Name = "OzetList"
        Me.OzetList.Size = New System.Drawing.Size(103, 72)
        Me.OzetList.TabIndex = 29
        Me.OzetList.UseCompatibleStateImageBehavior = False
        Me.OzetList.View = System.Windows.Forms.View.Details
        Me.OzetList.Visible = False
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Dosya No"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Durum"
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Birim Adı"
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Görevlendirme"
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Kabul / Red"
        '
        'PanelGelen
        '
        Me.PanelGelen.AutoScroll = True
        Me.PanelGelen.AutoScrollMargin = New System.Drawing.Size(3, 3)
        Me.PanelGelen.BackColor = System.Drawing.Color.LemonChiffon
        Me.PanelGelen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelGelen.Location = New System.Drawing.Point(9, 372)
        Me.PanelGelen.Name = "PanelGelen"
        Me.PanelGelen.Size = New System.Drawing.Size(42, 59)
        Me.PanelGelen.TabIndex = 30
        Me.PanelGelen.Visible = False
        '
        'TarafMenu
        '
        Me.TarafMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_TarafGüncelle, Me.ToolStripSeparator3, Me.Mn_TarafForm, Me.YazışmalarToolStripMenuItem, Me.ToolStripMenuItem15, Me.Mn_TarafInput, Me.Mn_TarafVasiSeç, Me.Mn_TarafTemsilciSeç, Me.Mn_TarafVekilSeç})
        Me.TarafMenu.Name = "TarafMenu"
        Me.TarafMenu.Size = New System.Drawing.Size(251, 170)
        '
        'Mn_TarafGüncelle
        '
        Me.Mn_TarafGüncelle.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_TarafGüncelleTüm, Me.ToolStripMenuItem5, Me.Mn_TarafGüncelleTelefon, Me.Mn_TarafGüncelleAdres, Me.Mn_TarafGüncelleCezaevi, Me.Mn_TarafGüncelleVasi})
        Me.Mn_TarafGüncelle.Image = CType(resources.GetObject("Mn_TarafGüncelle.Image"), System.Drawing.Image)
        Me.Mn_TarafGüncelle.Name = "Mn_TarafGüncelle"
        Me.Mn_TarafGüncelle.Size = New System.Drawing.Size(250, 22)
        Me.Mn_TarafGüncelle.Text = "Kişinin verilerini güncelle..."
        '
        'Mn_TarafGüncelleTüm
        '
        Me.Mn_TarafGüncelleTüm.Image = CType(resources.GetObject("Mn_TarafGüncelleTüm.Image"), System.Drawing.Image)
        Me.Mn_TarafGüncelleTüm.Name = "Mn_TarafGüncelleTüm"
        Me.Mn_TarafGüncelleTüm.Size = New System.Drawing.Size(251, 22)
        Me.Mn_TarafGüncelleTüm.Text = "Tüm Verileri Güncelle"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(248, 6)
        '
        'Mn_TarafGüncelleTelefon
        '
        Me.Mn_TarafGüncelleTelefon.Image = CType(resources.GetObject("Mn_TarafGüncelleTelefon.Image"), System.Drawing.Image)
        Me.Mn_TarafGüncelleTelefon.Name = "Mn_TarafGüncelleTelefon"
        Me.Mn_TarafGüncelleTelefon.Size = New System.Drawing.Size(251, 22)
        Me.Mn_TarafGüncelleTelefon.Text = "Sadece Telefon Verilerini Güncelle"
        '
        'Mn_TarafGüncelleAdres
        '
        Me.Mn_TarafGüncelleAdres.Image = CType(resources.GetObject("Mn_TarafGüncelleAdres.Image"), System.Drawing.Image)
        Me.Mn_TarafGüncelleAdres.Name = "Mn_TarafGüncelleAdres"
        Me.Mn_TarafGüncelleAdres.Size = New System.Drawing.Size(251, 22)
        Me.Mn_TarafGüncelleAdres.Text = "Sadece Adres Verilerini Güncelle"
        '
        'Mn_TarafGüncelleCezaevi
        '
        Me.Mn_TarafGüncelleCezaevi.Image = CType(resources.GetObject("Mn_TarafGüncelleCezaevi.Image"), System.Drawing.Image)
        Me.Mn_TarafGüncelleCezaevi.Name = "Mn_TarafGüncelleCezaevi"
        Me.Mn_TarafGüncelleCezaevi.Size = New System.Drawing.Size(251, 22)
        Me.Mn_TarafGüncelleCezaevi.Text = "Sadece Cezaevi Verilerini Güncelle"
        '
        'Mn_TarafGüncelleVasi
        '
        Me.Mn_TarafGüncelleVasi.Image = CType(resources.GetObject("Mn_TarafGüncelleVasi.Image"), System.Drawing.Image)
        Me.Mn_TarafGüncelleVasi.Name = "Mn_TarafGüncelleVasi"
        Me.Mn_TarafGüncelleVasi.Size = New System.Drawing.Size(251, 22)
        Me.Mn_TarafGüncelleVasi.Text = "Sadece Vasi Verilerini Güncelle"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(247, 6)
        '
        'Mn_TarafForm
        '
        Me.Mn_TarafForm.Image = CType(resources.GetObject("Mn_TarafForm.Image"), System.Drawing.Image)
        Me.Mn_TarafForm.Name = "Mn_TarafForm"
        Me.Mn_TarafForm.Size = New System.Drawing.Size(250, 22)
        Me.Mn_TarafForm.Text = "Kişiye teklif formu hazırla..."
        '
        'YazışmalarToolStripMenuItem
        '
        Me.YazışmalarToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_TarafCezaevi, Me.Mn_TarafDavet, Me.Mn_TarafIstinabe, Me.Mn_TarafSegbis, Me.Mn_TarafTalimat, Me.Mn_TarafTebligat, Me.Mn_TarafVasi, Me.Mn_TarafTelefon})
        Me.YazışmalarToolStripMenuItem.Image = CType(resources.GetObject("YazışmalarToolStripMenuItem.Image"), System.Drawing.Image)
        Me.YazışmalarToolStripMenuItem.Name = "YazışmalarToolStripMenuItem"
        Me.YazışmalarToolStripMenuItem.Size = New System.Drawing.Size(250, 22)
        Me.YazışmalarToolStripMenuItem.Text = "Yazışmalar"
        '
        'Mn_TarafCezaevi
        '
        Me.Mn_TarafCezaevi.Image = CType(resources.GetObject("Mn_TarafCezaevi.Image"), System.Drawing.Image)
        Me.Mn_TarafCezaevi.Name = "Mn_TarafCezaevi"
        Me.Mn_TarafCezaevi.Size = New System.Drawing.Size(284, 22)
        Me.Mn_TarafCezaevi.Text = "Ceza İnfaz Kurumuna evrak gönderme..."
        '
        'Mn_TarafDavet
        '
        Me.Mn_TarafDavet.Image = CType(resources.GetObject("Mn_TarafDavet.Image"), System.Drawing.Image)
        Me.Mn_TarafDavet.Name = "Mn_TarafDavet"
        Me.Mn_TarafDavet.Size = New System.Drawing.Size(284, 22)
        Me.Mn_TarafDavet.Text = "Davet mektubu hazırla..."
        '
        'Mn_TarafIstinabe
        '
        Me.Mn_TarafIstinabe.Image = CType(resources.GetObject("Mn_TarafIstinabe.Image"), System.Drawing.Image)
        Me.Mn_TarafIstinabe.Name = "Mn_TarafIstinabe"
        Me.Mn_TarafIstinabe.Size = New System.Drawing.Size(284, 22)
        Me.Mn_TarafIstinabe.Text = "İstinabe dilekçesi hazırla..."
        '
        'Mn_TarafSegbis
        '
        Me.Mn_TarafSegbis.Image = CType(resources.GetObject("Mn_TarafSegbis.Image"), System.Drawing.Image)
        Me.Mn_TarafSegbis.Name = "Mn_TarafSegbis"
        Me.Mn_TarafSegbis.Size = New System.Drawing.Size(284, 22)
        Me.Mn_TarafSegbis.Text = "Segbis görüşme talebi hazırla..."
        '
        'Mn_TarafTalimat
        '
        Me.Mn_TarafTalimat.Image = CType(resources.GetObject("Mn_TarafTalimat.Image"), System.Drawing.Image)
        Me.Mn_TarafTalimat.Name = "Mn_TarafTalimat"
        Me.Mn_TarafTalimat.Size = New System.Drawing.Size(284, 22)
        Me.Mn_TarafTalimat.Text = "Talimat gönderme dilekçesi hazırla..."
        '
        'Mn_TarafTebligat
        '
        Me.Mn_TarafTebligat.Image = CType(resources.GetObject("Mn_TarafTebligat.Image"), System.Drawing.Image)
        Me.Mn_TarafTebligat.Name = "Mn_TarafTebligat"
        Me.Mn_TarafTebligat.Size = New System.Drawing.Size(284, 22)
        Me.Mn_TarafTebligat.Text = "Tebligat gönderme dilekçesi hazırla..."
        '
        'Mn_TarafVasi
        '
        Me.Mn_TarafVasi.Image = CType(resources.GetObject("Mn_TarafVasi.Image"), System.Drawing.Image)
        Me.Mn_TarafVasi.Name = "Mn_TarafVasi"
        Me.Mn_TarafVasi.Size = New System.Drawing.Size(284, 22)
        Me.Mn_TarafVasi.Text = "Vasi sorgulama dilekçesi hazırla..."
        '
        'Mn_TarafTelefon
        '
        Me.Mn_TarafTelefon.Name = "Mn_TarafTelefon"
        Me.Mn_TarafTelefon.Size = New System.Drawing.Size(284, 22)
        Me.Mn_TarafTelefon.Text = "Telefonla görüşme tutanağı hazırla..."
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem15.Size = New System.Drawing.Size(247, 6)
        '
        'Mn_TarafInput
        '
        Me.Mn_TarafInput.Image = CType(resources.GetObject("Mn_TarafInput.Image"), System.Drawing.Image)
        Me.Mn_TarafInput.Name = "Mn_TarafInput"
        Me.Mn_TarafInput.Size = New System.Drawing.Size(250, 22)
        Me.Mn_TarafInput.Text = "Sorgulama dışı veriler gir..."
        '
        'Mn_TarafVasiSeç
        '
        Me.Mn_TarafVasiSeç.Name = "Mn_TarafVasiSeç"
        Me.Mn_TarafVasiSeç.Size = New System.Drawing.Size(250, 22)
        Me.Mn_TarafVasiSeç.Text = "Vasi ilişkilendir..."
        '
        'Mn_TarafTemsilciSeç
        '
        Me.Mn_TarafTemsilciSeç.Name = "Mn_TarafTemsilciSeç"
        Me.Mn_TarafTemsilciSeç.Size = New System.Drawing.Size(250, 22)
        Me.Mn_TarafTemsilciSeç.Text = "Kanuni Temsilci (Veli) ilişkilendir..."
        '
        'Mn_TarafVekilSeç
        '
        Me.Mn_TarafVekilSeç.Name = "Mn_TarafVekilSeç"
        Me.Mn_TarafVekilSeç.Size = New System.Drawing.Size(250, 22)
        Me.Mn_TarafVekilSeç.Text = "Vekil (Avukat) ilişkilendir..."
        '
        'PanelInput
        '
        Me.PanelInput.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.PanelInput.Controls.Add(Me.BtnAdresSil)
        Me.PanelInput.Controls.Add(Me.EklenenAdresList)
        Me.PanelInput.Controls.Add(Me.BtnTelAdresEkle)
        Me.PanelInput.Controls.Add(Me.BtnTelSil)
        Me.PanelInput.Controls.Add(Me.EklenenTelList)
        Me.PanelInput.Controls.Add(Me.Label27)
        Me.PanelInput.Controls.Add(Me.btnInputCancel)
        Me.PanelInput.Controls.Add(Me.btnInputSave)
        Me.PanelInput.Controls.Add(Me.txtYeniTel)
        Me.PanelInput.Controls.Add(Me.txtDTarihi)
        Me.PanelInput.Controls.Add(Me.Label25)
        Me.PanelInput.Controls.Add(Me.txtYeniAdres)
        Me.PanelInput.Controls.Add(Me.Label26)
        Me.PanelInput.Controls.Add(Me.txtDYeri)
        Me.PanelInput.Controls.Add(Me.Label23)
        Me.PanelInput.Controls.Add(Me.Label24)
        Me.PanelInput.Controls.Add(Me.txtBaba)
        Me.PanelInput.Controls.Add(Me.Label21)
        Me.PanelInput.Controls.Add(Me.txtAna)
        Me.PanelInput.Controls.Add(Me.Label22)
        Me.PanelInput.Location = New System.Drawing.Point(80, 123)
        Me.PanelInput.Name = "PanelInput"
        Me.PanelInput.Size = New System.Drawing.Size(378, 356)
        Me.PanelInput.TabIndex = 31
        Me.PanelInput.Visible = False
        '
        'BtnAdresSil
        '
        Me.BtnAdresSil.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnAdresSil.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnAdresSil.FlatAppearance.BorderSize = 0
        Me.BtnAdresSil.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnAdresSil.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnAdresSil.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAdresSil.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnAdresSil.Location = New System.Drawing.Point(149, 182)
        Me.BtnAdresSil.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnAdresSil.Name = "BtnAdresSil"
        Me.BtnAdresSil.Size = New System.Drawing.Size(223, 22)
        Me.BtnAdresSil.TabIndex = 73
        Me.BtnAdresSil.Text = "Seçilen Adresi Kaldır"
        Me.BtnAdresSil.UseVisualStyleBackColor = False
        '
        'EklenenAdresList
        '
        Me.EklenenAdresList.BackColor = System.Drawing.Color.White
        Me.EklenenAdresList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.EklenenAdresList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader11})
        Me.EklenenAdresList.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.EklenenAdresList.ForeColor = System.Drawing.Color.OrangeRed
        Me.EklenenAdresList.GridLines = True
        Me.EklenenAdresList.HideSelection = False
        Me.EklenenAdresList.Location = New System.Drawing.Point(149, 207)
        Me.EklenenAdresList.MultiSelect = False
        Me.EklenenAdresList.Name = "EklenenAdresList"
        Me.EklenenAdresList.Size = New System.Drawing.Size(223, 107)
        Me.EklenenAdresList.TabIndex = 72
        Me.EklenenAdresList.UseCompatibleStateImageBehavior = False
        Me.EklenenAdresList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader11
        '
        Me.ColumnHeader11.Text = "Adres"
        Me.ColumnHeader11.Width = 205
        '
        'BtnTelAdresEkle
        '
        Me.BtnTelAdresEkle.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnTelAdresEkle.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnTelAdresEkle.FlatAppearance.BorderSize = 0
        Me.BtnTelAdresEkle.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnTelAdresEkle.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnTelAdresEkle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnTelAdresEkle.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnTelAdresEkle.Location = New System.Drawing.Point(336, 105)
        Me.BtnTelAdresEkle.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnTelAdresEkle.Name = "BtnTelAdresEkle"
        Me.BtnTelAdresEkle.Size = New System.Drawing.Size(36, 22)
        Me.BtnTelAdresEkle.TabIndex = 70
        Me.BtnTelAdresEkle.Text = "Ekle"
        Me.BtnTelAdresEkle.UseVisualStyleBackColor = False
        '
        'BtnTelSil
        '
        Me.BtnTelSil.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnTelSil.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnTelSil.FlatAppearance.BorderSize = 0
        Me.BtnTelSil.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnTelSil.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnTelSil.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnTelSil.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnTelSil.Location = New System.Drawing.Point(6, 182)
        Me.BtnTelSil.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnTelSil.Name = "BtnTelSil"
        Me.BtnTelSil.Size = New System.Drawing.Size(137, 22)
        Me.BtnTelSil.TabIndex = 71
        Me.BtnTelSil.Text = "Seçilen Telefonu Kaldır"
        Me.BtnTelSil.UseVisualStyleBackColor = False
        '
        'EklenenTelList
        '
        Me.EklenenTelList.BackColor = System.Drawing.Color.White
        Me.EklenenTelList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.EklenenTelList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader8})
        Me.EklenenTelList.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.EklenenTelList.ForeColor = System.Drawing.Color.OrangeRed
        Me.EklenenTelList.GridLines = True
        Me.EklenenTelList.HideSelection = False
        Me.EklenenTelList.Location = New System.Drawing.Point(6, 207)
        Me.EklenenTelList.MultiSelect = False
        Me.EklenenTelList.Name = "EklenenTelList"
        Me.EklenenTelList.Size = New System.Drawing.Size(137, 107)
        Me.EklenenTelList.TabIndex = 69
        Me.EklenenTelList.UseCompatibleStateImageBehavior = False
        Me.EklenenTelList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader8
        '
        Me.ColumnHeader8.Text = "Telefon"
        Me.ColumnHeader8.Width = 118
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Label27.ForeColor = System.Drawing.Color.DarkRed
        Me.Label27.Location = New System.Drawing.Point(19, 8)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(29, 15)
        Me.Label27.TabIndex = 68
        Me.Label27.Text = "Kim"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnInputCancel
        '
        Me.btnInputCancel.BackColor = System.Drawing.Color.Gainsboro
        Me.btnInputCancel.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnInputCancel.FlatAppearance.BorderSize = 0
        Me.btnInputCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnInputCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnInputCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInputCancel.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnInputCancel.Location = New System.Drawing.Point(6, 328)
        Me.btnInputCancel.Margin = New System.Windows.Forms.Padding(0)
        Me.btnInputCancel.Name = "btnInputCancel"
        Me.btnInputCancel.Size = New System.Drawing.Size(70, 22)
        Me.btnInputCancel.TabIndex = 66
        Me.btnInputCancel.Text = "Vazgeç"
        Me.btnInputCancel.UseVisualStyleBackColor = False
        '
        'btnInputSave
        '
        Me.btnInputSave.BackColor = System.Drawing.Color.Gainsboro
        Me.btnInputSave.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btnInputSave.FlatAppearance.BorderSize = 0
        Me.btnInputSave.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.btnInputSave.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.btnInputSave.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnInputSave.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.btnInputSave.Location = New System.Drawing.Point(247, 328)
        Me.btnInputSave.Margin = New System.Windows.Forms.Padding(0)
        Me.btnInputSave.Name = "btnInputSave"
        Me.btnInputSave.Size = New System.Drawing.Size(125, 22)
        Me.btnInputSave.TabIndex = 67
        Me.btnInputSave.Text = "Değişiklikleri Kaydet"
        Me.btnInputSave.UseVisualStyleBackColor = False
        '
        'txtYeniTel
        '
        Me.txtYeniTel.BackColor = System.Drawing.SystemColors.Control
        Me.txtYeniTel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtYeniTel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtYeniTel.Location = New System.Drawing.Point(81, 107)
        Me.txtYeniTel.Mask = "999 000 0000"
        Me.txtYeniTel.Name = "txtYeniTel"
        Me.txtYeniTel.Size = New System.Drawing.Size(90, 20)
        Me.txtYeniTel.TabIndex = 64
        Me.txtYeniTel.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtDTarihi
        '
        Me.txtDTarihi.BackColor = System.Drawing.SystemColors.Control
        Me.txtDTarihi.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDTarihi.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtDTarihi.Location = New System.Drawing.Point(302, 76)
        Me.txtDTarihi.Mask = "00/00/0000"
        Me.txtDTarihi.Name = "txtDTarihi"
        Me.txtDTarihi.Size = New System.Drawing.Size(70, 20)
        Me.txtDTarihi.TabIndex = 63
        Me.txtDTarihi.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.txtDTarihi.ValidatingType = GetType(Date)
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label25.Location = New System.Drawing.Point(9, 133)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(66, 14)
        Me.Label25.TabIndex = 47
        Me.Label25.Text = "Yeni Adres :"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtYeniAdres
        '
        Me.txtYeniAdres.BackColor = System.Drawing.SystemColors.Control
        Me.txtYeniAdres.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtYeniAdres.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtYeniAdres.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtYeniAdres.Location = New System.Drawing.Point(81, 130)
        Me.txtYeniAdres.MaxLength = 0
        Me.txtYeniAdres.Multiline = True
        Me.txtYeniAdres.Name = "txtYeniAdres"
        Me.txtYeniAdres.Size = New System.Drawing.Size(291, 45)
        Me.txtYeniAdres.TabIndex = 65
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label26.Location = New System.Drawing.Point(3, 109)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(72, 14)
        Me.Label26.TabIndex = 46
        Me.Label26.Text = "Yeni Telefon :"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDYeri
        '
        Me.txtDYeri.BackColor = System.Drawing.SystemColors.Control
        Me.txtDYeri.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDYeri.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtDYeri.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDYeri.Location = New System.Drawing.Point(81, 76)
        Me.txtDYeri.MaxLength = 0
        Me.txtDYeri.Name = "txtDYeri"
        Me.txtDYeri.Size = New System.Drawing.Size(135, 20)
        Me.txtDYeri.TabIndex = 62
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label23.Location = New System.Drawing.Point(222, 78)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(74, 14)
        Me.Label23.TabIndex = 43
        Me.Label23.Text = "Doğum Tarihi :"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label24.Location = New System.Drawing.Point(7, 78)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(68, 14)
        Me.Label24.TabIndex = 42
        Me.Label24.Text = "Doğum Yeri :"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBaba
        '
        Me.txtBaba.BackColor = System.Drawing.SystemColors.Control
        Me.txtBaba.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBaba.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtBaba.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtBaba.Location = New System.Drawing.Point(81, 32)
        Me.txtBaba.MaxLength = 0
        Me.txtBaba.Name = "txtBaba"
        Me.txtBaba.Size = New System.Drawing.Size(291, 20)
        Me.txtBaba.TabIndex = 60
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label21.Location = New System.Drawing.Point(24, 57)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(51, 14)
        Me.Label21.TabIndex = 39
        Me.Label21.Text = "Ana Adı :"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAna
        '
        Me.txtAna.BackColor = System.Drawing.SystemColors.Control
        Me.txtAna.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAna.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtAna.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtAna.Location = New System.Drawing.Point(81, 54)
        Me.txtAna.MaxLength = 0
        Me.txtAna.Name = "txtAna"
        Me.txtAna.Size = New System.Drawing.Size(291, 20)
        Me.txtAna.TabIndex = 61
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label22.Location = New System.Drawing.Point(19, 34)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(56, 14)
        Me.Label22.TabIndex = 38
        Me.Label22.Text = "Baba Adı :"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PanelChromeYedek
        '
        Me.PanelChromeYedek.Location = New System.Drawing.Point(464, 156)
        Me.PanelChromeYedek.Name = "PanelChromeYedek"
        Me.PanelChromeYedek.Size = New System.Drawing.Size(56, 30)
        Me.PanelChromeYedek.TabIndex = 44
        '
        'PanelLisansYöntem
        '
        Me.PanelLisansYöntem.BackColor = System.Drawing.Color.Beige
        Me.PanelLisansYöntem.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelLisansYöntem.Controls.Add(Me.BtnRequestAnahtar)
        Me.PanelLisansYöntem.Controls.Add(Me.BtnAnahtarCancel)
        Me.PanelLisansYöntem.Controls.Add(Me.TxtLisansAnahtar)
        Me.PanelLisansYöntem.Controls.Add(Me.Label28)
        Me.PanelLisansYöntem.Controls.Add(Me.BtnOnline)
        Me.PanelLisansYöntem.Controls.Add(Me.BtnAnahtar)
        Me.PanelLisansYöntem.Location = New System.Drawing.Point(460, 115)
        Me.PanelLisansYöntem.Name = "PanelLisansYöntem"
        Me.PanelLisansYöntem.Size = New System.Drawing.Size(345, 75)
        Me.PanelLisansYöntem.TabIndex = 45
        Me.PanelLisansYöntem.Visible = False
        '
        'BtnRequestAnahtar
        '
        Me.BtnRequestAnahtar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnRequestAnahtar.Location = New System.Drawing.Point(126, 41)
        Me.BtnRequestAnahtar.Name = "BtnRequestAnahtar"
        Me.BtnRequestAnahtar.Size = New System.Drawing.Size(81, 24)
        Me.BtnRequestAnahtar.TabIndex = 46
        Me.BtnRequestAnahtar.Text = "İstek Gönder"
        Me.BtnRequestAnahtar.UseVisualStyleBackColor = True
        '
        'BtnAnahtarCancel
        '
        Me.BtnAnahtarCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAnahtarCancel.Location = New System.Drawing.Point(213, 41)
        Me.BtnAnahtarCancel.Name = "BtnAnahtarCancel"
        Me.BtnAnahtarCancel.Size = New System.Drawing.Size(56, 24)
        Me.BtnAnahtarCancel.TabIndex = 47
        Me.BtnAnahtarCancel.Text = "Vazgeç"
        Me.BtnAnahtarCancel.UseVisualStyleBackColor = True
        '
        'TxtLisansAnahtar
        '
        Me.TxtLisansAnahtar.AsciiOnly = True
        Me.TxtLisansAnahtar.BackColor = System.Drawing.SystemColors.Control
        Me.TxtLisansAnahtar.CutCopyMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.TxtLisansAnahtar.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.TxtLisansAnahtar.ForeColor = System.Drawing.Color.DarkRed
        Me.TxtLisansAnahtar.InsertKeyMode = System.Windows.Forms.InsertKeyMode.Overwrite
        Me.TxtLisansAnahtar.Location = New System.Drawing.Point(253, 6)
        Me.TxtLisansAnahtar.Mask = "000000"
        Me.TxtLisansAnahtar.Name = "TxtLisansAnahtar"
        Me.TxtLisansAnahtar.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.TxtLisansAnahtar.Size = New System.Drawing.Size(78, 26)
        Me.TxtLisansAnahtar.TabIndex = 44
        Me.TxtLisansAnahtar.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TxtLisansAnahtar.TextMaskFormat = System.Windows.Forms.MaskFormat.ExcludePromptAndLiterals
        Me.TxtLisansAnahtar.ValidatingType = GetType(Integer)
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Label28.ForeColor = System.Drawing.Color.CornflowerBlue
        Me.Label28.Location = New System.Drawing.Point(9, 10)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(212, 15)
        Me.Label28.TabIndex = 43
        Me.Label28.Text = "Lisans anahtarınız varsa lütfen giriniz."
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BtnOnline
        '
        Me.BtnOnline.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnOnline.Location = New System.Drawing.Point(12, 41)
        Me.BtnOnline.Name = "BtnOnline"
        Me.BtnOnline.Size = New System.Drawing.Size(108, 24)
        Me.BtnOnline.TabIndex = 45
        Me.BtnOnline.Text = "Lisans Satın Al"
        Me.BtnOnline.UseVisualStyleBackColor = True
        '
        'BtnAnahtar
        '
        Me.BtnAnahtar.Enabled = False
        Me.BtnAnahtar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnAnahtar.Location = New System.Drawing.Point(275, 41)
        Me.BtnAnahtar.Name = "BtnAnahtar"
        Me.BtnAnahtar.Size = New System.Drawing.Size(56, 24)
        Me.BtnAnahtar.TabIndex = 48
        Me.BtnAnahtar.Text = "Tamam"
        Me.BtnAnahtar.UseVisualStyleBackColor = True
        '
        'VSplit
        '
        Me.VSplit.BackColor = System.Drawing.SystemColors.ControlLight
        Me.VSplit.Dock = System.Windows.Forms.DockStyle.Right
        Me.VSplit.Location = New System.Drawing.Point(574, 82)
        Me.VSplit.Margin = New System.Windows.Forms.Padding(0)
        Me.VSplit.MinExtra = 500
        Me.VSplit.MinimumSize = New System.Drawing.Size(6, 6)
        Me.VSplit.MinSize = 500
        Me.VSplit.Name = "VSplit"
        Me.VSplit.Size = New System.Drawing.Size(6, 506)
        Me.VSplit.TabIndex = 71
        Me.VSplit.TabStop = False
        '
        'DList
        '
        Me.DList.FormattingEnabled = True
        Me.DList.ItemHeight = 14
        Me.DList.Location = New System.Drawing.Point(283, 237)
        Me.DList.Name = "DList"
        Me.DList.Size = New System.Drawing.Size(77, 46)
        Me.DList.TabIndex = 74
        Me.DList.Visible = False
        '
        'Imzam
        '
        Me.Imzam.ErrorImage = Nothing
        Me.Imzam.InitialImage = Nothing
        Me.Imzam.Location = New System.Drawing.Point(37, 148)
        Me.Imzam.Name = "Imzam"
        Me.Imzam.Size = New System.Drawing.Size(100, 50)
        Me.Imzam.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Imzam.TabIndex = 75
        Me.Imzam.TabStop = False
        Me.Imzam.Visible = False
        '
        'RequestList
        '
        Me.RequestList.ContextMenuStrip = Me.RequestMenu
        Me.RequestList.Font = New System.Drawing.Font("Courier New", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.RequestList.FormattingEnabled = True
        Me.RequestList.ItemHeight = 15
        Me.RequestList.Location = New System.Drawing.Point(0, 128)
        Me.RequestList.Name = "RequestList"
        Me.RequestList.Size = New System.Drawing.Size(120, 259)
        Me.RequestList.TabIndex = 77
        Me.RequestList.Visible = False
        '
        'RequestMenu
        '
        Me.RequestMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_RequestOnay, Me.Mn_RequestRed})
        Me.RequestMenu.Name = "RequestMenu"
        Me.RequestMenu.Size = New System.Drawing.Size(189, 48)
        '
        'Mn_RequestOnay
        '
        Me.Mn_RequestOnay.Name = "Mn_RequestOnay"
        Me.Mn_RequestOnay.Size = New System.Drawing.Size(188, 22)
        Me.Mn_RequestOnay.Text = "Kullanıcıyı göster..."
        '
        'Mn_RequestRed
        '
        Me.Mn_RequestRed.Name = "Mn_RequestRed"
        Me.Mn_RequestRed.Size = New System.Drawing.Size(188, 22)
        Me.Mn_RequestRed.Text = "Lisans isteğini kaldır..."
        '
        'StatusStrip1
        '
        Me.StatusStrip1.AutoSize = False
        Me.StatusStrip1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.StatusStrip1.BackgroundImage = CType(resources.GetObject("StatusStrip1.BackgroundImage"), System.Drawing.Image)
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 588)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1080, 23)
        Me.StatusStrip1.TabIndex = 79
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'BtnWhatsApp
        '
        Me.BtnWhatsApp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnWhatsApp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_WhatsAppEvnelor, Me.Mn_WhatsAppMelrelio, Me.Mn_WhatsAppLorroza})
        Me.BtnWhatsApp.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnWhatsApp.Name = "BtnWhatsApp"
        Me.BtnWhatsApp.Size = New System.Drawing.Size(53, 21)
        Me.BtnWhatsApp.Tag = "closed"
        Me.BtnWhatsApp.Text = "WhatsApp"
        Me.BtnWhatsApp.ToolTipText = "WhatsApp İletişim..."
        '
        'Mn_WhatsAppEvnelor
        '
        Me.Mn_WhatsAppEvnelor.AutoSize = False
        Me.Mn_WhatsAppEvnelor.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Mn_WhatsAppEvnelor.Name = "Mn_WhatsAppEvnelor"
        Me.Mn_WhatsAppEvnelor.Size = New System.Drawing.Size(300, 68)
        Me.Mn_WhatsAppEvnelor.Text = "Destek - Ali VURAL"
        '
        'Mn_WhatsAppMelrelio
        '
        Me.Mn_WhatsAppMelrelio.AutoSize = False
        Me.Mn_WhatsAppMelrelio.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Mn_WhatsAppMelrelio.Name = "Mn_WhatsAppMelrelio"
        Me.Mn_WhatsAppMelrelio.Size = New System.Drawing.Size(300, 68)
        Me.Mn_WhatsAppMelrelio.Text = "Yazılımcı - Can DEMİR"
        '
        'Mn_WhatsAppLorroza
        '
        Me.Mn_WhatsAppLorroza.AutoSize = False
        Me.Mn_WhatsAppLorroza.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Mn_WhatsAppLorroza.Name = "Mn_WhatsAppLorroza"
        Me.Mn_WhatsAppLorroza.Size = New System.Drawing.Size(300, 68)
        Me.Mn_WhatsAppLorroza.Text = "Pazarlama - Ece ŞAHİN"
        '
        'BtnLesson
        '
        Me.BtnLesson.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnLesson.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_KVKK})
        Me.BtnLesson.Image = CType(resources.GetObject("BtnLesson.Image"), System.Drawing.Image)
        Me.BtnLesson.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnLesson.Name = "BtnLesson"
        Me.BtnLesson.Size = New System.Drawing.Size(53, 21)
        Me.BtnLesson.Text = "İpucu"
        Me.BtnLesson.ToolTipText = "Uygulama ekranı hakkında ip uçları..."
        '
        'Mn_KVKK
        '
        Me.Mn_KVKK.Name = "Mn_KVKK"
        Me.Mn_KVKK.Size = New System.Drawing.Size(183, 22)
        Me.Mn_KVKK.Text = "KVKK Metnini Göster"
        '
        'Mn_LisansMetni
        '
        Me.Mn_LisansMetni.Name = "Mn_LisansMetni"
        Me.Mn_LisansMetni.Size = New System.Drawing.Size(230, 22)
        Me.Mn_LisansMetni.Text = "Lisans Metnini Göster"
        '
        'BtnAdmin
        '
        Me.BtnAdmin.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BtnAdmin.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_GetAnahtar})
        Me.BtnAdmin.Image = CType(resources.GetObject("BtnAdmin.Image"), System.Drawing.Image)
        Me.BtnAdmin.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BtnAdmin.Name = "BtnAdmin"
        Me.BtnAdmin.Size = New System.Drawing.Size(65, 21)
        Me.BtnAdmin.Text = "Yönetici"
        Me.BtnAdmin.Visible = False
        '
        'Mn_GetAnahtar
        '
        Me.Mn_GetAnahtar.Name = "Mn_GetAnahtar"
        Me.Mn_GetAnahtar.Size = New System.Drawing.Size(330, 22)
        Me.Mn_GetAnahtar.Text = "Uygulama Koduna Göre Lisans Anahtarını Göster"
        '
        'StatusLabel1
        '
        Me.StatusLabel1.AutoToolTip = True
        Me.StatusLabel1.BackColor = System.Drawing.Color.Transparent
        Me.StatusLabel1.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.StatusLabel1.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.StatusLabel1.Name = "StatusLabel1"
        Me.StatusLabel1.Size = New System.Drawing.Size(391, 18)
        Me.StatusLabel1.Spring = True
        Me.StatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusLabel2
        '
        Me.StatusLabel2.ActiveLinkColor = System.Drawing.Color.OrangeRed
        Me.StatusLabel2.AutoToolTip = True
        Me.StatusLabel2.BackColor = System.Drawing.Color.Transparent
        Me.StatusLabel2.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.StatusLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.StatusLabel2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusLabel2.Name = "StatusLabel2"
        Me.StatusLabel2.Size = New System.Drawing.Size(391, 18)
        Me.StatusLabel2.Spring = True
        Me.StatusLabel2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StatusLabel5
        '
        Me.StatusLabel5.BackColor = System.Drawing.Color.Transparent
        Me.StatusLabel5.Name = "StatusLabel5"
        Me.StatusLabel5.Size = New System.Drawing.Size(0, 18)
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem4, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7, Me.ToolStripMenuItem8, Me.ChromeYönetimEklentisiGerekliToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = CType(resources.GetObject("ToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(29, 21)
        Me.ToolStripDropDownButton1.Text = "Gerekli Uygulamalar"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(341, 22)
        Me.ToolStripMenuItem4.Text = "UYAP Editör Programı"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(341, 22)
        Me.ToolStripMenuItem6.Text = "UYAP Mevzuat-İçtihat Programı"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(341, 22)
        Me.ToolStripMenuItem7.Text = "Google Chrome"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(341, 22)
        Me.ToolStripMenuItem8.Text = "Java Yüklemesi (Windows 7 ve üstü) - Son Versiyon"
        '
        'ChromeYönetimEklentisiGerekliToolStripMenuItem
        '
        Me.ChromeYönetimEklentisiGerekliToolStripMenuItem.Name = "ChromeYönetimEklentisiGerekliToolStripMenuItem"
        Me.ChromeYönetimEklentisiGerekliToolStripMenuItem.Size = New System.Drawing.Size(341, 22)
        Me.ChromeYönetimEklentisiGerekliToolStripMenuItem.Text = "Chrome Yönetim Eklentisi (Gerekli)"
        '
        'StatusLabel3
        '
        Me.StatusLabel3.AutoSize = False
        Me.StatusLabel3.BackColor = System.Drawing.Color.Transparent
        Me.StatusLabel3.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.StatusLabel3.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.StatusLabel3.ForeColor = System.Drawing.Color.DarkRed
        Me.StatusLabel3.Name = "StatusLabel3"
        Me.StatusLabel3.Size = New System.Drawing.Size(135, 18)
        Me.StatusLabel3.Text = "İnternete bağlı değilsiniz"
        '
        'StatusLabel4
        '
        Me.StatusLabel4.AutoSize = False
        Me.StatusLabel4.BackColor = System.Drawing.Color.Transparent
        Me.StatusLabel4.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
        Me.StatusLabel4.ForeColor = System.Drawing.Color.DarkRed
        Me.StatusLabel4.Name = "StatusLabel4"
        Me.StatusLabel4.Size = New System.Drawing.Size(65, 18)
        Me.StatusLabel4.Text = "Portal Pasif"
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Maximum = 0
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 17)
        Me.ToolStripProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ToolStripProgressBar1.Visible = False
        '
        'PanelTarihSaat
        '
        Me.PanelTarihSaat.BackColor = System.Drawing.Color.DarkOrange
        Me.PanelTarihSaat.Controls.Add(Me.BtnTarihSaatCANCEL)
        Me.PanelTarihSaat.Controls.Add(Me.Label34)
        Me.PanelTarihSaat.Controls.Add(Me.BtnTarihSaatOK)
        Me.PanelTarihSaat.Controls.Add(Me.TxtSegbisSaat)
        Me.PanelTarihSaat.Controls.Add(Me.Label33)
        Me.PanelTarihSaat.Controls.Add(Me.TxtSegbisTarih)
        Me.PanelTarihSaat.Controls.Add(Me.Label32)
        Me.PanelTarihSaat.Location = New System.Drawing.Point(451, 250)
        Me.PanelTarihSaat.Name = "PanelTarihSaat"
        Me.PanelTarihSaat.Size = New System.Drawing.Size(179, 110)
        Me.PanelTarihSaat.TabIndex = 81
        Me.PanelTarihSaat.Visible = False
        '
        'BtnTarihSaatCANCEL
        '
        Me.BtnTarihSaatCANCEL.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnTarihSaatCANCEL.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnTarihSaatCANCEL.FlatAppearance.BorderSize = 0
        Me.BtnTarihSaatCANCEL.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnTarihSaatCANCEL.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnTarihSaatCANCEL.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnTarihSaatCANCEL.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnTarihSaatCANCEL.Location = New System.Drawing.Point(119, 82)
        Me.BtnTarihSaatCANCEL.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnTarihSaatCANCEL.Name = "BtnTarihSaatCANCEL"
        Me.BtnTarihSaatCANCEL.Size = New System.Drawing.Size(52, 20)
        Me.BtnTarihSaatCANCEL.TabIndex = 51
        Me.BtnTarihSaatCANCEL.Text = "Vazgeç"
        Me.BtnTarihSaatCANCEL.UseVisualStyleBackColor = False
        '
        'Label34
        '
        Me.Label34.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label34.ForeColor = System.Drawing.Color.DarkSlateBlue
        Me.Label34.Location = New System.Drawing.Point(6, 7)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(167, 44)
        Me.Label34.TabIndex = 50
        Me.Label34.Text = "SEGBİS görüşmesini yapmak istediğiniz tarih saat bilgisini belirtiniz."
        '
        'BtnTarihSaatOK
        '
        Me.BtnTarihSaatOK.BackColor = System.Drawing.Color.Gainsboro
        Me.BtnTarihSaatOK.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.BtnTarihSaatOK.FlatAppearance.BorderSize = 0
        Me.BtnTarihSaatOK.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.BtnTarihSaatOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.BtnTarihSaatOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnTarihSaatOK.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.BtnTarihSaatOK.Location = New System.Drawing.Point(119, 58)
        Me.BtnTarihSaatOK.Margin = New System.Windows.Forms.Padding(0)
        Me.BtnTarihSaatOK.Name = "BtnTarihSaatOK"
        Me.BtnTarihSaatOK.Size = New System.Drawing.Size(52, 20)
        Me.BtnTarihSaatOK.TabIndex = 49
        Me.BtnTarihSaatOK.Text = "Tamam"
        Me.BtnTarihSaatOK.UseVisualStyleBackColor = False
        '
        'TxtSegbisSaat
        '
        Me.TxtSegbisSaat.BackColor = System.Drawing.SystemColors.Control
        Me.TxtSegbisSaat.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.TxtSegbisSaat.Location = New System.Drawing.Point(47, 82)
        Me.TxtSegbisSaat.Mask = "00:00"
        Me.TxtSegbisSaat.Name = "TxtSegbisSaat"
        Me.TxtSegbisSaat.Size = New System.Drawing.Size(64, 20)
        Me.TxtSegbisSaat.TabIndex = 48
        Me.TxtSegbisSaat.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TxtSegbisSaat.ValidatingType = GetType(Date)
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label33.Location = New System.Drawing.Point(6, 86)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(35, 14)
        Me.Label33.TabIndex = 47
        Me.Label33.Text = "Saat :"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TxtSegbisTarih
        '
        Me.TxtSegbisTarih.BackColor = System.Drawing.SystemColors.Control
        Me.TxtSegbisTarih.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.TxtSegbisTarih.Location = New System.Drawing.Point(47, 58)
        Me.TxtSegbisTarih.Mask = "00/00/0000"
        Me.TxtSegbisTarih.Name = "TxtSegbisTarih"
        Me.TxtSegbisTarih.Size = New System.Drawing.Size(64, 20)
        Me.TxtSegbisTarih.TabIndex = 46
        Me.TxtSegbisTarih.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.TxtSegbisTarih.ValidatingType = GetType(Date)
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label32.Location = New System.Drawing.Point(6, 62)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(36, 14)
        Me.Label32.TabIndex = 45
        Me.Label32.Text = "Tarih :"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DosyaMenu
        '
        Me.DosyaMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_Rapor, Me.ToolStripMenuItem11, Me.Mn_DosyaBilgi, Me.ToolStripSeparator4, Me.Mn_DosyaDosya, Me.Mn_DosyaTaraf, Me.ToolStripSeparator6, Me.Mn_DosyaOpen, Me.Mn_DosyaClear, Me.ToolStripSeparator7, Me.Mn_DosyaTarafGüncelle, Me.Mn_DosyaRefresh, Me.Mn_DosyaRemove})
        Me.DosyaMenu.Name = "DosyaMenu"
        Me.DosyaMenu.Size = New System.Drawing.Size(290, 226)
        '
        'Mn_Rapor
        '
        Me.Mn_Rapor.Enabled = False
        Me.Mn_Rapor.Name = "Mn_Rapor"
        Me.Mn_Rapor.Size = New System.Drawing.Size(289, 22)
        Me.Mn_Rapor.Text = "Düzenlenmiş raporu aç..."
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(286, 6)
        '
        'Mn_DosyaBilgi
        '
        Me.Mn_DosyaBilgi.Image = CType(resources.GetObject("Mn_DosyaBilgi.Image"), System.Drawing.Image)
        Me.Mn_DosyaBilgi.Name = "Mn_DosyaBilgi"
        Me.Mn_DosyaBilgi.Size = New System.Drawing.Size(289, 22)
        Me.Mn_DosyaBilgi.Text = "Dosyanın bilgi formunu yazdır..."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(286, 6)
        '
        'Mn_DosyaDosya
        '
        Me.Mn_DosyaDosya.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_DosyaRapor, Me.ToolStripSeparator5, Me.Mn_DosyaEksüre, Me.Mn_DosyaÇekil, Me.Mn_DosyaMasraf, Me.ToolStripMenuItem10, Me.Mn_DosyaTutanakTeslim, Me.Mn_DosyaBelge, Me.Mn_DosyaTutanak})
        Me.Mn_DosyaDosya.Image = CType(resources.GetObject("Mn_DosyaDosya.Image"), System.Drawing.Image)
        Me.Mn_DosyaDosya.Name = "Mn_DosyaDosya"
        Me.Mn_DosyaDosya.Size = New System.Drawing.Size(289, 22)
        Me.Mn_DosyaDosya.Text = "Dosya yazışmaları"
        '
        'Mn_DosyaRapor
        '
        Me.Mn_DosyaRapor.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_TamEdimli, Me.Mn_TamEdimsiz, Me.Mn_KısmiEdimli, Me.Mn_KısmiEdimsiz, Me.Mn_DosyaOlumsuz, Me.Mn_DosyaTeklif})
        Me.Mn_DosyaRapor.Image = CType(resources.GetObject("Mn_DosyaRapor.Image"), System.Drawing.Image)
        Me.Mn_DosyaRapor.Name = "Mn_DosyaRapor"
        Me.Mn_DosyaRapor.Size = New System.Drawing.Size(247, 22)
        Me.Mn_DosyaRapor.Text = "Rapor düzenle..."
        '
        'Mn_TamEdimli
        '
        Me.Mn_TamEdimli.Image = CType(resources.GetObject("Mn_TamEdimli.Image"), System.Drawing.Image)
        Me.Mn_TamEdimli.Name = "Mn_TamEdimli"
        Me.Mn_TamEdimli.Size = New System.Drawing.Size(261, 22)
        Me.Mn_TamEdimli.Text = "Uzlaşma Gerçekleşti (Edimli)"
        '
        'Mn_TamEdimsiz
        '
        Me.Mn_TamEdimsiz.Image = CType(resources.GetObject("Mn_TamEdimsiz.Image"), System.Drawing.Image)
        Me.Mn_TamEdimsiz.Name = "Mn_TamEdimsiz"
        Me.Mn_TamEdimsiz.Size = New System.Drawing.Size(261, 22)
        Me.Mn_TamEdimsiz.Text = "Uzlaşma Gerçekleşti (Edimsiz)"
        '
        'Mn_KısmiEdimli
        '
        Me.Mn_KısmiEdimli.Image = CType(resources.GetObject("Mn_KısmiEdimli.Image"), System.Drawing.Image)
        Me.Mn_KısmiEdimli.Name = "Mn_KısmiEdimli"
        Me.Mn_KısmiEdimli.Size = New System.Drawing.Size(261, 22)
        Me.Mn_KısmiEdimli.Text = "Kısmi Uzlaşma Gerçekleşti (Edimli)"
        '
        'Mn_KısmiEdimsiz
        '
        Me.Mn_KısmiEdimsiz.Image = CType(resources.GetObject("Mn_KısmiEdimsiz.Image"), System.Drawing.Image)
        Me.Mn_KısmiEdimsiz.Name = "Mn_KısmiEdimsiz"
        Me.Mn_KısmiEdimsiz.Size = New System.Drawing.Size(261, 22)
        Me.Mn_KısmiEdimsiz.Text = "Kısmi Uzlaşma Gerçekleşti (Edimsiz)"
        '
        'Mn_DosyaOlumsuz
        '
        Me.Mn_DosyaOlumsuz.Image = CType(resources.GetObject("Mn_DosyaOlumsuz.Image"), System.Drawing.Image)
        Me.Mn_DosyaOlumsuz.Name = "Mn_DosyaOlumsuz"
        Me.Mn_DosyaOlumsuz.Size = New System.Drawing.Size(261, 22)
        Me.Mn_DosyaOlumsuz.Text = "Uzlaşma Gerçekleşmedi"
        '
        'Mn_DosyaTeklif
        '
        Me.Mn_DosyaTeklif.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_DosyaTeklifRapor, Me.Mn_DosyaTeklifTutanak})
        Me.Mn_DosyaTeklif.Image = CType(resources.GetObject("Mn_DosyaTeklif.Image"), System.Drawing.Image)
        Me.Mn_DosyaTeklif.Name = "Mn_DosyaTeklif"
        Me.Mn_DosyaTeklif.Size = New System.Drawing.Size(261, 22)
        Me.Mn_DosyaTeklif.Text = "Teklif Aşamasında Olumsuz"
        '
        'Mn_DosyaTeklifRapor
        '
        Me.Mn_DosyaTeklifRapor.Image = CType(resources.GetObject("Mn_DosyaTeklifRapor.Image"), System.Drawing.Image)
        Me.Mn_DosyaTeklifRapor.Name = "Mn_DosyaTeklifRapor"
        Me.Mn_DosyaTeklifRapor.Size = New System.Drawing.Size(269, 22)
        Me.Mn_DosyaTeklifRapor.Text = "Rapor Olarak Hazırla"
        '
        'Mn_DosyaTeklifTutanak
        '
        Me.Mn_DosyaTeklifTutanak.Image = CType(resources.GetObject("Mn_DosyaTeklifTutanak.Image"), System.Drawing.Image)
        Me.Mn_DosyaTeklifTutanak.Name = "Mn_DosyaTeklifTutanak"
        Me.Mn_DosyaTeklifTutanak.Size = New System.Drawing.Size(269, 22)
        Me.Mn_DosyaTeklifTutanak.Text = "Bilgilendirme Tutanağı Olarak Hazırla"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(244, 6)
        '
        'Mn_DosyaEksüre
        '
        Me.Mn_DosyaEksüre.Image = CType(resources.GetObject("Mn_DosyaEksüre.Image"), System.Drawing.Image)
        Me.Mn_DosyaEksüre.Name = "Mn_DosyaEksüre"
        Me.Mn_DosyaEksüre.Size = New System.Drawing.Size(247, 22)
        Me.Mn_DosyaEksüre.Text = "Ek süre talebi hazırla..."
        '
        'Mn_DosyaÇekil
        '
        Me.Mn_DosyaÇekil.Image = CType(resources.GetObject("Mn_DosyaÇekil.Image"), System.Drawing.Image)
        Me.Mn_DosyaÇekil.Name = "Mn_DosyaÇekil"
        Me.Mn_DosyaÇekil.Size = New System.Drawing.Size(247, 22)
        Me.Mn_DosyaÇekil.Text = "Görevden çekilme talebi hazırla..."
        '
        'Mn_DosyaMasraf
        '
        Me.Mn_DosyaMasraf.Image = CType(resources.GetObject("Mn_DosyaMasraf.Image"), System.Drawing.Image)
        Me.Mn_DosyaMasraf.Name = "Mn_DosyaMasraf"
        Me.Mn_DosyaMasraf.Size = New System.Drawing.Size(247, 22)
        Me.Mn_DosyaMasraf.Text = "Masraf belgesi hazırla..."
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(244, 6)
        '
        'Mn_DosyaTutanakTeslim
        '
        Me.Mn_DosyaTutanakTeslim.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_DosyaTutanakTeslimTutanak, Me.Mn_DosyaTutanakTeslimMüzekkere})
        Me.Mn_DosyaTutanakTeslim.Image = CType(resources.GetObject("Mn_DosyaTutanakTeslim.Image"), System.Drawing.Image)
        Me.Mn_DosyaTutanakTeslim.Name = "Mn_DosyaTutanakTeslim"
        Me.Mn_DosyaTutanakTeslim.Size = New System.Drawing.Size(247, 22)
        Me.Mn_DosyaTutanakTeslim.Text = "Teslim Tutanağı Düzenle..."
        '
        'Mn_DosyaTutanakTeslimTutanak
        '
        Me.Mn_DosyaTutanakTeslimTutanak.Name = "Mn_DosyaTutanakTeslimTutanak"
        Me.Mn_DosyaTutanakTeslimTutanak.Size = New System.Drawing.Size(166, 22)
        Me.Mn_DosyaTutanakTeslimTutanak.Text = "Tutanak olarak"
        '
        'Mn_DosyaTutanakTeslimMüzekkere
        '
        Me.Mn_DosyaTutanakTeslimMüzekkere.Name = "Mn_DosyaTutanakTeslimMüzekkere"
        Me.Mn_DosyaTutanakTeslimMüzekkere.Size = New System.Drawing.Size(166, 22)
        Me.Mn_DosyaTutanakTeslimMüzekkere.Text = "Müzekkere olarak"
        '
        'Mn_DosyaBelge
        '
        Me.Mn_DosyaBelge.Image = CType(resources.GetObject("Mn_DosyaBelge.Image"), System.Drawing.Image)
        Me.Mn_DosyaBelge.Name = "Mn_DosyaBelge"
        Me.Mn_DosyaBelge.Size = New System.Drawing.Size(247, 22)
        Me.Mn_DosyaBelge.Text = "Özel Belge Düzenle..."
        '
        'Mn_DosyaTutanak
        '
        Me.Mn_DosyaTutanak.Image = CType(resources.GetObject("Mn_DosyaTutanak.Image"), System.Drawing.Image)
        Me.Mn_DosyaTutanak.Name = "Mn_DosyaTutanak"
        Me.Mn_DosyaTutanak.Size = New System.Drawing.Size(247, 22)
        Me.Mn_DosyaTutanak.Text = "Özel Tutanak Düzenle..."
        '
        'Mn_DosyaTaraf
        '
        Me.Mn_DosyaTaraf.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Mn_DosyaCezaevi, Me.Mn_DosyaDavet, Me.Mn_DosyaIstinabe, Me.Mn_DosyaSegbis, Me.Mn_DosyaTalimat, Me.Mn_DosyaTebligat, Me.Mn_DosyaVasi})
        Me.Mn_DosyaTaraf.Image = CType(resources.GetObject("Mn_DosyaTaraf.Image"), System.Drawing.Image)
        Me.Mn_DosyaTaraf.Name = "Mn_DosyaTaraf"
        Me.Mn_DosyaTaraf.Size = New System.Drawing.Size(289, 22)
        Me.Mn_DosyaTaraf.Text = "Taraflar yazışmaları"
        '
        'Mn_DosyaCezaevi
        '
        Me.Mn_DosyaCezaevi.Image = CType(resources.GetObject("Mn_DosyaCezaevi.Image"), System.Drawing.Image)
        Me.Mn_DosyaCezaevi.Name = "Mn_DosyaCezaevi"
        Me.Mn_DosyaCezaevi.Size = New System.Drawing.Size(284, 22)
        Me.Mn_DosyaCezaevi.Text = "Ceza İnfaz Kurumuna evrak gönderme..."
        '
        'Mn_DosyaDavet
        '
        Me.Mn_DosyaDavet.Image = CType(resources.GetObject("Mn_DosyaDavet.Image"), System.Drawing.Image)
        Me.Mn_DosyaDavet.Name = "Mn_DosyaDavet"
        Me.Mn_DosyaDavet.Size = New System.Drawing.Size(284, 22)
        Me.Mn_DosyaDavet.Text = "Davet mektubu hazırla..."
        '
        'Mn_DosyaIstinabe
        '
        Me.Mn_DosyaIstinabe.Image = CType(resources.GetObject("Mn_DosyaIstinabe.Image"), System.Drawing.Image)
        Me.Mn_DosyaIstinabe.Name = "Mn_DosyaIstinabe"
        Me.Mn_DosyaIstinabe.Size = New System.Drawing.Size(284, 22)
        Me.Mn_DosyaIstinabe.Text = "İstinabe dilekçesi hazırla..."
        '
        'Mn_DosyaSegbis
        '
        Me.Mn_DosyaSegbis.Image = CType(resources.GetObject("Mn_DosyaSegbis.Image"), System.Drawing.Image)
        Me.Mn_DosyaSegbis.Name = "Mn_DosyaSegbis"
        Me.Mn_DosyaSegbis.Size = New System.Drawing.Size(284, 22)
        Me.Mn_DosyaSegbis.Text = "Segbis görüşme talebi hazırla..."
        '
        'Mn_DosyaTalimat
        '
        Me.Mn_DosyaTalimat.Image = CType(resources.GetObject("Mn_DosyaTalimat.Image"), System.Drawing.Image)
        Me.Mn_DosyaTalimat.Name = "Mn_DosyaTalimat"
        Me.Mn_DosyaTalimat.Size = New System.Drawing.Size(284, 22)
        Me.Mn_DosyaTalimat.Text = "Talimat gönderme dilekçesi hazırla..."
        '
        'Mn_DosyaTebligat
        '
        Me.Mn_DosyaTebligat.Image = CType(resources.GetObject("Mn_DosyaTebligat.Image"), System.Drawing.Image)
        Me.Mn_DosyaTebligat.Name = "Mn_DosyaTebligat"
        Me.Mn_DosyaTebligat.Size = New System.Drawing.Size(284, 22)
        Me.Mn_DosyaTebligat.Text = "Tebligat gönderme dilekçesi hazırla..."
        '
        'Mn_DosyaVasi
        '
        Me.Mn_DosyaVasi.Image = CType(resources.GetObject("Mn_DosyaVasi.Image"), System.Drawing.Image)
        Me.Mn_DosyaVasi.Name = "Mn_DosyaVasi"
        Me.Mn_DosyaVasi.Size = New System.Drawing.Size(284, 22)
        Me.Mn_DosyaVasi.Text = "Vasi sorgulama dilekçesi hazırla..."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(286, 6)
        '
        'Mn_DosyaOpen
        '
        Me.Mn_DosyaOpen.Image = CType(resources.GetObject("Mn_DosyaOpen.Image"), System.Drawing.Image)
        Me.Mn_DosyaOpen.Name = "Mn_DosyaOpen"
        Me.Mn_DosyaOpen.Size = New System.Drawing.Size(289, 22)
        Me.Mn_DosyaOpen.Text = "Dosya klasörünü aç..."
        '
        'Mn_DosyaClear
        '
        Me.Mn_DosyaClear.Image = CType(resources.GetObject("Mn_DosyaClear.Image"), System.Drawing.Image)
        Me.Mn_DosyaClear.Name = "Mn_DosyaClear"
        Me.Mn_DosyaClear.Size = New System.Drawing.Size(289, 22)
        Me.Mn_DosyaClear.Text = "Daha önce indirilmiş tüm evrakları kaldır"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(286, 6)
        '
        'Mn_DosyaTarafGüncelle
        '
        Me.Mn_DosyaTarafGüncelle.Image = CType(resources.GetObject("Mn_DosyaTarafGüncelle.Image"), System.Drawing.Image)
        Me.Mn_DosyaTarafGüncelle.Name = "Mn_DosyaTarafGüncelle"
        Me.Mn_DosyaTarafGüncelle.Size = New System.Drawing.Size(289, 22)
        Me.Mn_DosyaTarafGüncelle.Text = "Tüm açık dosyaların taraflarını güncelle..."
        '
        'Mn_DosyaRefresh
        '
        Me.Mn_DosyaRefresh.Image = CType(resources.GetObject("Mn_DosyaRefresh.Image"), System.Drawing.Image)
        Me.Mn_DosyaRefresh.Name = "Mn_DosyaRefresh"
        Me.Mn_DosyaRefresh.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.Mn_DosyaRefresh.Size = New System.Drawing.Size(289, 22)
        Me.Mn_DosyaRefresh.Text = "Listeyi yenile"
        '
        'Mn_DosyaRemove
        '
        Me.Mn_DosyaRemove.Name = "Mn_DosyaRemove"
        Me.Mn_DosyaRemove.Size = New System.Drawing.Size(289, 22)
        Me.Mn_DosyaRemove.Text = "İptal edilen dosyayı listeden kaldır"
        '
        'WhatsAppMenu
        '
        Me.WhatsAppMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem, Me.YazılımcıYenerALDAZOToolStripMenuItem, Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem})
        Me.WhatsAppMenu.Name = "WhatsAppMenu"
        Me.WhatsAppMenu.Size = New System.Drawing.Size(279, 214)
        '
        'DestekEvnelorBrimetecBAŞARToolStripMenuItem
        '
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem.AutoSize = False
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem.Image = CType(resources.GetObject("DestekEvnelorBrimetecBAŞARToolStripMenuItem.Image"), System.Drawing.Image)
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem.ImageTransparentColor = System.Drawing.SystemColors.Control
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem.Name = "DestekEvnelorBrimetecBAŞARToolStripMenuItem"
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem.Size = New System.Drawing.Size(278, 70)
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem.Text = "Destek - Ali VURAL"
        Me.DestekEvnelorBrimetecBAŞARToolStripMenuItem.ToolTipText = "Ali VURAL ile WhatsApp ile görüşebilirsiniz..."
        '
        'YazılımcıYenerALDAZOToolStripMenuItem
        '
        Me.YazılımcıYenerALDAZOToolStripMenuItem.Image = CType(resources.GetObject("YazılımcıYenerALDAZOToolStripMenuItem.Image"), System.Drawing.Image)
        Me.YazılımcıYenerALDAZOToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.YazılımcıYenerALDAZOToolStripMenuItem.ImageTransparentColor = System.Drawing.SystemColors.Control
        Me.YazılımcıYenerALDAZOToolStripMenuItem.Name = "YazılımcıYenerALDAZOToolStripMenuItem"
        Me.YazılımcıYenerALDAZOToolStripMenuItem.Size = New System.Drawing.Size(278, 70)
        Me.YazılımcıYenerALDAZOToolStripMenuItem.Text = "Yazılımcı - Can DEMİR"
        Me.YazılımcıYenerALDAZOToolStripMenuItem.ToolTipText = "Can DEMİR ile WhatsApp ile görüşebilirsiniz..."
        '
        'PazarlamaLorrozaKARAGÖZToolStripMenuItem
        '
        Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem.Image = CType(resources.GetObject("PazarlamaLorrozaKARAGÖZToolStripMenuItem.Image"), System.Drawing.Image)
        Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem.ImageTransparentColor = System.Drawing.SystemColors.Control
        Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem.Name = "PazarlamaLorrozaKARAGÖZToolStripMenuItem"
        Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem.Size = New System.Drawing.Size(278, 70)
        Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem.Text = "Pazarlama - Ece ŞAHİN"
        Me.PazarlamaLorrozaKARAGÖZToolStripMenuItem.ToolTipText = "Ece ŞAHİN ile WhatsApp ile görüşebilirsiniz..."
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.SystemColors.Control
        Me.ImageList2.Images.SetKeyName(0, "Evnelor.jpg")
        Me.ImageList2.Images.SetKeyName(1, "melrelio.jpg")
        Me.ImageList2.Images.SetKeyName(2, "lorroza.jpg")
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Red
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(1, 1)
        Me.PictureBox1.TabIndex = 82
        Me.PictureBox1.TabStop = False
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Panel7.Controls.Add(Me.txtEkAdres)
        Me.Panel7.Controls.Add(Me.Label39)
        Me.Panel7.Controls.Add(Me.txtEkTel)
        Me.Panel7.Controls.Add(Me.Label40)
        Me.Panel7.Controls.Add(Me.Button3)
        Me.Panel7.Controls.Add(Me.txtEkAd)
        Me.Panel7.Controls.Add(Me.Label37)
        Me.Panel7.Controls.Add(Me.txtEkTC)
        Me.Panel7.Controls.Add(Me.Label38)
        Me.Panel7.Controls.Add(Me.ListVVT)
        Me.Panel7.Controls.Add(Me.Label36)
        Me.Panel7.Controls.Add(Me.Button6)
        Me.Panel7.Controls.Add(Me.Button7)
        Me.Panel7.Location = New System.Drawing.Point(123, 235)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(454, 272)
        Me.Panel7.TabIndex = 84
        Me.Panel7.Visible = False
        '
        'txtEkAdres
        '
        Me.txtEkAdres.BackColor = System.Drawing.Color.White
        Me.txtEkAdres.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEkAdres.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtEkAdres.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtEkAdres.Location = New System.Drawing.Point(81, 76)
        Me.txtEkAdres.MaxLength = 0
        Me.txtEkAdres.Name = "txtEkAdres"
        Me.txtEkAdres.Size = New System.Drawing.Size(362, 20)
        Me.txtEkAdres.TabIndex = 81
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label39.Location = New System.Drawing.Point(26, 100)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(48, 14)
        Me.Label39.TabIndex = 80
        Me.Label39.Text = "Telefon :"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEkTel
        '
        Me.txtEkTel.BackColor = System.Drawing.Color.White
        Me.txtEkTel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEkTel.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtEkTel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtEkTel.Location = New System.Drawing.Point(81, 98)
        Me.txtEkTel.MaxLength = 0
        Me.txtEkTel.Name = "txtEkTel"
        Me.txtEkTel.Size = New System.Drawing.Size(362, 20)
        Me.txtEkTel.TabIndex = 82
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label40.Location = New System.Drawing.Point(31, 78)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(43, 14)
        Me.Label40.TabIndex = 79
        Me.Label40.Text = "Adres :"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button3
        '
        Me.Button3.BackColor = System.Drawing.Color.Gainsboro
        Me.Button3.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.Button3.FlatAppearance.BorderSize = 0
        Me.Button3.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.Button3.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Button3.Location = New System.Drawing.Point(140, 240)
        Me.Button3.Margin = New System.Windows.Forms.Padding(0)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(173, 22)
        Me.Button3.TabIndex = 78
        Me.Button3.Text = "Kaydı Kaldır"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'txtEkAd
        '
        Me.txtEkAd.BackColor = System.Drawing.Color.White
        Me.txtEkAd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEkAd.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtEkAd.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtEkAd.Location = New System.Drawing.Point(81, 32)
        Me.txtEkAd.MaxLength = 0
        Me.txtEkAd.Name = "txtEkAd"
        Me.txtEkAd.Size = New System.Drawing.Size(362, 20)
        Me.txtEkAd.TabIndex = 76
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label37.Location = New System.Drawing.Point(27, 56)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(47, 14)
        Me.Label37.TabIndex = 75
        Me.Label37.Text = "T.C. No :"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtEkTC
        '
        Me.txtEkTC.BackColor = System.Drawing.Color.White
        Me.txtEkTC.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEkTC.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.txtEkTC.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtEkTC.Location = New System.Drawing.Point(81, 54)
        Me.txtEkTC.MaxLength = 0
        Me.txtEkTC.Name = "txtEkTC"
        Me.txtEkTC.Size = New System.Drawing.Size(362, 20)
        Me.txtEkTC.TabIndex = 77
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Label38.Location = New System.Drawing.Point(9, 34)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(65, 14)
        Me.Label38.TabIndex = 74
        Me.Label38.Text = "Adı Soyadı :"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ListVVT
        '
        Me.ListVVT.BackColor = System.Drawing.Color.White
        Me.ListVVT.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ListVVT.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader9, Me.ColumnHeader10, Me.ColumnHeader13, Me.ColumnHeader14, Me.ColumnHeader12})
        Me.ListVVT.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.ListVVT.ForeColor = System.Drawing.Color.OrangeRed
        Me.ListVVT.FullRowSelect = True
        Me.ListVVT.GridLines = True
        Me.ListVVT.HideSelection = False
        Me.ListVVT.Location = New System.Drawing.Point(12, 126)
        Me.ListVVT.MultiSelect = False
        Me.ListVVT.Name = "ListVVT"
        Me.ListVVT.Size = New System.Drawing.Size(431, 107)
        Me.ListVVT.TabIndex = 72
        Me.ListVVT.UseCompatibleStateImageBehavior = False
        Me.ListVVT.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader9
        '
        Me.ColumnHeader9.Text = "Adı Soyadı"
        Me.ColumnHeader9.Width = 192
        '
        'ColumnHeader10
        '
        Me.ColumnHeader10.Text = "T.C."
        Me.ColumnHeader10.Width = 120
        '
        'ColumnHeader13
        '
        Me.ColumnHeader13.Text = "Adres"
        Me.ColumnHeader13.Width = 250
        '
        'ColumnHeader14
        '
        Me.ColumnHeader14.Text = "Telefon"
        Me.ColumnHeader14.Width = 100
        '
        'ColumnHeader12
        '
        Me.ColumnHeader12.Text = "Sıfatı"
        Me.ColumnHeader12.Width = 98
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Label36.ForeColor = System.Drawing.Color.DarkRed
        Me.Label36.Location = New System.Drawing.Point(9, 8)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(29, 15)
        Me.Label36.TabIndex = 68
        Me.Label36.Text = "Kim"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button6
        '
        Me.Button6.BackColor = System.Drawing.Color.Gainsboro
        Me.Button6.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.Button6.FlatAppearance.BorderSize = 0
        Me.Button6.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.Button6.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button6.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Button6.Location = New System.Drawing.Point(12, 240)
        Me.Button6.Margin = New System.Windows.Forms.Padding(0)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(70, 22)
        Me.Button6.TabIndex = 66
        Me.Button6.Text = "Vazgeç"
        Me.Button6.UseVisualStyleBackColor = False
        '
        'Button7
        '
        Me.Button7.BackColor = System.Drawing.Color.Gainsboro
        Me.Button7.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.Button7.FlatAppearance.BorderSize = 0
        Me.Button7.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Lavender
        Me.Button7.FlatAppearance.MouseOverBackColor = System.Drawing.Color.LightSteelBlue
        Me.Button7.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button7.Font = New System.Drawing.Font("Arial", 8.25!)
        Me.Button7.Location = New System.Drawing.Point(318, 240)
        Me.Button7.Margin = New System.Windows.Forms.Padding(0)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(125, 22)
        Me.Button7.TabIndex = 67
        Me.Button7.Text = "Değişiklikleri Kaydet"
        Me.Button7.UseVisualStyleBackColor = False
        '
        'MainFrm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(1080, 611)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.PanelTarihSaat)
        Me.Controls.Add(Me.RequestList)
        Me.Controls.Add(Me.PanelInput)
        Me.Controls.Add(Me.PanelGelen)
        Me.Controls.Add(Me.OzetList)
        Me.Controls.Add(Me.PanelAdresSeç)
        Me.Controls.Add(Me.PanelLisansYöntem)
        Me.Controls.Add(Me.Imzam)
        Me.Controls.Add(Me.DList)
        Me.Controls.Add(Me.PanelChromeYedek)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.VSplit)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.PanelT)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(162, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(1096, 650)
        Me.Name = "MainFrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Elreto Uzlaştırmacı Uygulaması..."
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.PanelT.ResumeLayout(False)
        Me.PanelT.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.KodMenu.ResumeLayout(False)
        CType(Me.UpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicLoading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProfilePhoto, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabMain.ResumeLayout(False)
        Me.Tab1.ResumeLayout(False)
        CType(Me.ReddiyatList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ReddiyatMenu.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.TarafListPanel.ResumeLayout(False)
        Me.PanelBilgi.ResumeLayout(False)
        Me.PanelBilgi.PerformLayout()
        Me.BilgiMenu.ResumeLayout(False)
        Me.TabDetay.ResumeLayout(False)
        Me.Genel.ResumeLayout(False)
        Me.Genel.PerformLayout()
        Me.Evraklar.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.Talep.ResumeLayout(False)
        CType(Me.TalepList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.PanelAdresSeç.ResumeLayout(False)
        Me.EvrakMenu.ResumeLayout(False)
        Me.TarafMenu.ResumeLayout(False)
        Me.PanelInput.ResumeLayout(False)
        Me.PanelInput.PerformLayout()
        Me.PanelLisansYöntem.ResumeLayout(False)
        Me.PanelLisansYöntem.PerformLayout()
        CType(Me.Imzam, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RequestMenu.ResumeLayout(False)
        Me.PanelTarihSaat.ResumeLayout(False)
        Me.PanelTarihSaat.PerformLayout()
        Me.DosyaMenu.ResumeLayout(False)
        Me.WhatsAppMenu.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel7.ResumeLayout(False)
        Me.Panel7.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
