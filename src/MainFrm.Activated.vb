Imports System.Diagnostics.Process
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Keys
Imports OpenQA.Selenium.Support.UI
Imports System.Net
Imports System.Net.Mail
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports System.ComponentModel.Design
Imports Microsoft.Win32
Imports System.Management
Imports Spire.Pdf
Imports Spire.Pdf.Exporting


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Sub MainFrm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Every failing statement is skipped and the method carries on, so one step that throws
        ' leaves only its own setting unapplied. Activated fires on every activation, but the
        ' isFirstOpen flag lets the setup run once; later activations only hide Mn_LisansMetni and
        ' return.
        On Error Resume Next
        Mn_LisansMetni.Visible = False
        ' This check comes before isFirstOpen is set, so an activation that happens while Chrome
        ' is being opened does not use up the one-time setup. Setup then waits for a later
        ' activation.
        If OnOpeningChrome Then Exit Sub
        If isFirstOpen Then Exit Sub
        ' The flag is set before any work is done. Any activation raised during setup, for example
        ' when the message box below closes or Show is called, therefore leaves at the line above
        ' instead of running the setup again.
        isFirstOpen = True

        Application.EnableVisualStyles()

        ProcessList.Height = 96
        ProcessList.Columns.Item(0).Text = "▼ Sıradaki Portal Veri Güncellemeleri"

        ' Zoom scales the background image to fit the panel while keeping its aspect ratio.
        PanelChrome.BackgroundImageLayout = ImageLayout.Zoom
        PanelChrome.BackgroundImage = CType(ResourceSet.GetObject("fonweb"), Image)

        SetCueText(txtTC, "T.C.Kimlik No")
        SetCueText(txtPass, "e-Devlet parolası")
        SetCueText(txtSoruşturmaBirim, "Soruşturma birimi")
        SetCueText(txtSoruşturmaNo, "Srş.No")
        SetCueText(txtMahkeme, "Mahkeme")
        SetCueText(txtMahkemeNo, "Esas No")
        SetCueText(txtSuç, "Suç(lar)")
        SetCueText(txtSuçTarihi, "Tarih")
        SetCueText(txtSavcı, "Uzlaştırma savcısı")
        SetCueText(txtGörevTarihi, "Tarih")
        SetCueText(txtGönderenSavcı, "Gönderen savcı")
        SetCueText(txtEkSüreTarihi, "Tarih")
        SetCueText(txtRaporTarihi, "Tarih")
        SetCueText(txtNotlar, "Notlar...")
        SetCueText(txtBaba, "Baba adı")
        SetCueText(txtAna, "Ana adı")
        SetCueText(txtDYeri, "Doğum yeri")
        SetCueText(txtDTarihi, "Doğum tarihi")
        SetCueText(txtYeniTel, "Telefon")
        SetCueText(txtYeniAdres, "Adres")

        ' From here on, relative file paths resolve against AppPath. The log file deleted below is
        ' addressed with a full path anyway.
        ChDir(AppPath)
        My.Computer.FileSystem.CurrentDirectory = AppPath

        MyComputerName = Environment.MachineName.Trim()
        MyUserName = Environment.UserName.Trim()

        MyIP = ""

        ' Builds a comma-separated list of the host's addresses by resolving its own machine name.
        For Each ipa As System.Net.IPAddress In System.Net.Dns.GetHostEntry(MyComputerName).AddressList
            If InStr(1, ipa.ToString(), ":") <= 0 Then
                ' The separator is added only once MyIP already holds an entry, so the list never
                ' begins with a comma.
                MyIP = MyIP & IIf(MyIP <> "", ", ", "") & ipa.ToString()
            End If
        Next

        ' A log left at this path by an earlier session is removed when setup starts.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto_Log.csv") Then My.Computer.FileSystem.DeleteFile(AppPath & "\Elreto_Log.csv")

        FreeTag(Me)
        CheckEnableds()

        MyToolTip.SetToolTip(txtKim, "Uzlaştırmacı adı.")
        MyToolTip.SetToolTip(txtTC, "e-Devlet girişi için kullanılacak T.C. Kimlik Numarası.")
        MyToolTip.SetToolTip(txtPass, "e-Devlet girişi için kullanılacak parola.")
        MyToolTip.SetToolTip(txtUzAdet, "Cumhuriyet Başsavcılığı kapsamındaki uzlaştırmacı sayısı.")
        MyToolTip.SetToolTip(txtOrtalama, "Cumhuriyet Başsavcılığı kapsamındaki ortalama uzlaştırmacı puanı.")
        ' The literal spans several source lines, and its line breaks become line breaks in the
        ' tooltip.
        MyToolTip.SetToolTip(txtPuan, "Uzlaştırmacı Sayısı alanı, komisyon alanına karşılık gelen komisyondaki aktif uzlaştırmacıların sayısını,
Aktiflik alanı, komisyondaki dosya alma durumunuzu, Puan alanı, komisyon alanına karşılık gelen komisyondaki
puanınızı, Ort. Puan alanı ise, komisyon alanına karşılık gelen komisyonda görevli tüm uzlaştırmacıların
ortalama puanlarını göstermektedir.

Durumu aktif olan kullanıcılar ilgili Cumhuriyet Başsavcılıklarından dosya alabileceklerdir.

Görevlendirme Sistemi Nasıl Çalışır?
Dosya görevlendirmeleri otomatik tevdi sistemi ile yapılmaktadır. Bu hususla, uzlaştırmacının aldığı dosya
sayısı, olumlu-olumsuz cevap verdiği dosya sayısı, reddetiği görevlendirme sayısı, aktif/pasif işlemleri gibi
temel kriterlerle birlikte, suç türü/taraf sayısı gibi tüm bileşenler ele alınarak oluşturulmuş bir algoritma
ile her uzlaştırmacının puanı hesaplanır. Her uzlaştırmacının bağlı olduğu komsiyonlarında yer alan tüm aktif
uzlaştırmacıların puanları ile oluşan ortalama komisyon puanına göre otomatik görevlendirme yapılır.")

        MyToolTip.SetToolTip(cmbDurum, "Uzlaştırmacının dosya alma durumu.")

        MyToolTip.SetToolTip(cmbIstatistik, "Uzlaştırmacının dosya alma sayısal istatistiği.")
        MyToolTip.SetToolTip(BtnBilgilerim, "Uzlaştırmacının kişisel bilgileri.")
        MyToolTip.SetToolTip(TxtBilgiTitle, "Aşağıdaki bilgi içerisinden, veri olarak kullanmak istediğniz metni seçerek sağ tıklayınız.")
        ' Mono gives a TextBox its own edit menu ahead of ContextMenuStrip; without it BilgiMenu opens.
        TxtBilgi.ContextMenu = Nothing
        ' BtnBilgilerim already received a tooltip a few lines above. This second call replaces
        ' that text, so this one is shown.
        MyToolTip.SetToolTip(BtnBilgilerim, "Adres, Telefon ve İmza görselinizi düzenleyebilirsiniz.")

        MyToolTip.SetToolTip(BtnGenelRefresh, "Durum, Komisyon, Özet ve İstatistik bilgilerinizi günceller.")
        MyToolTip.SetToolTip(BtnOzet, "Dosya alma arşivinize ait özet bilgilerinizi görebilirsiniz.")
        MyToolTip.SetToolTip(btnConnect, "Portala bağlantınızı, veya devam eden portal bağlantınız varsa iptalini sağlar.")
        MyToolTip.SetToolTip(btnGüncelle, "Aktif ekranınızdaki verilerinizi günceller.")
        MyToolTip.SetToolTip(chkHatırla, "Daha sonraki portal bağlantılarınız için e-Devlet şifrenizi hatırlamayı seçebilirsiniz.")
        MyToolTip.SetToolTip(chkManual, "Portal giriş işlemini, e-Devlet şifrenizi kendiniz yazarak yapabilirsiniz.")
        MyToolTip.SetToolTip(BtnGelen, "Portal verilerinizi, yeni gelen işleriniz için kontrol eder.")
        MyToolTip.SetToolTip(BtnRaporMetni, "Seçili dosyanızın varsa hazırlanmış raporunu gösterir.")
        MyToolTip.SetToolTip(btnTümİptal, "Devam eden veya sıradaki portal güncellemelerini iptal eder.")

        MyToolTip.SetToolTip(BtnOnline, "Çevrimiçi sitemizden, lisansın ödemesini yaparak satın alabilirsiniz.")
        MyToolTip.SetToolTip(BtnRequestAnahtar, "Ödemesini yaptığınız lisansın etkinleştirme isteğini, yöneticiye gönderebilirsiniz.")
        MyToolTip.SetToolTip(BtnPTT, "Harici bir PTT gönderi takip numarasının sorgulamasını yapabilirsiniz.")

        ' These menu items are attached to their drop-downs at run time. The order of the Add
        ' calls is the order in which the entries appear.
        BtnLesson.DropDownItems.Add(Mn_LisansMetni)
        BtnLesson.DropDownItems.Add(Mn_KVKK)

        BtnAdmin.DropDownItems.Add(Mn_GetAnahtar)

        ' With AutoSize off, the item keeps the fixed 300 by 68 size. ImageScaling None draws the
        ' image from ImageList2 at its own size instead of shrinking it to the item. The two items
        ' below use the same settings with the next images.
        Mn_WhatsAppEvnelor.Size = New Size(300, 68)
        Mn_WhatsAppEvnelor.AutoSize = False
        Mn_WhatsAppEvnelor.ImageScaling = ToolStripItemImageScaling.None
        Mn_WhatsAppEvnelor.Text = "Destek - Ahmet YILDIZ"
        Mn_WhatsAppEvnelor.Image = ImageList2.Images(0)

        Mn_WhatsAppMelrelio.Size = New Size(300, 68)
        Mn_WhatsAppMelrelio.AutoSize = False
        Mn_WhatsAppMelrelio.ImageScaling = ToolStripItemImageScaling.None
        Mn_WhatsAppMelrelio.Text = "Yazılımcı - Mehmet KAYA"
        Mn_WhatsAppMelrelio.Image = ImageList2.Images(1)

        Mn_WhatsAppLorroza.Size = New Size(300, 68)
        Mn_WhatsAppLorroza.AutoSize = False
        Mn_WhatsAppLorroza.ImageScaling = ToolStripItemImageScaling.None
        Mn_WhatsAppLorroza.Text = "Pazarlama - Ayşe DEMİR"
        Mn_WhatsAppLorroza.Image = ImageList2.Images(2)

        ' The button reuses PictureBox1's background image, tiled, with white text drawn over it.
        BtnWhatsApp.BackgroundImage = PictureBox1.BackgroundImage
        BtnWhatsApp.BackgroundImageLayout = ImageLayout.Tile
        BtnWhatsApp.ForeColor = Color.White

        ToolStripDropDownButton1.DropDownItems.Add(ToolStripMenuItem4)
        ToolStripDropDownButton1.DropDownItems.Add(ToolStripMenuItem6)
        ToolStripDropDownButton1.DropDownItems.Add(ToolStripMenuItem7)
        ToolStripDropDownButton1.DropDownItems.Add(ToolStripMenuItem8)
        ToolStripDropDownButton1.DropDownItems.Add(ChromeYönetimEklentisiGerekliToolStripMenuItem)

        ' A ToolStripItem belongs to only one owner, so adding these items moves them into
        ' StatusStrip1. The order of the Add calls sets their order in the strip.
        StatusStrip1.Items.Add(BtnWhatsApp)
        StatusStrip1.Items.Add(BtnLesson)
        StatusStrip1.Items.Add(BtnAdmin)
        StatusStrip1.Items.Add(StatusLabel1)
        StatusStrip1.Items.Add(StatusLabel2)
        StatusStrip1.Items.Add(StatusLabel5)
        StatusStrip1.Items.Add(ToolStripDropDownButton1)
        StatusStrip1.Items.Add(StatusLabel3)
        StatusStrip1.Items.Add(StatusLabel4)
        StatusStrip1.Items.Add(ToolStripProgressBar1)

        ' MyChanges is the change-history text, built as one string with the newest block first.
        ' Each block has a heading line followed by numbered entries and is set apart by blank
        ' lines.
        MyChanges = vbNewLine &
            "Güncelleme Tarihi : 05.02.2024" & vbNewLine & vbNewLine &
            "01. Taraf telefon sorgulamalarındaki UYAP kalibrasyon hataları giderildi." & vbNewLine &
            "02. Taraf doğum yeri sorgulama hataları giderildi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 29.01.2024" & vbNewLine & vbNewLine &
            "01. Taraf adres ve telefon bilgilerindeki hatalar giderildi." & vbNewLine &
            "02. Teklif formu güncellemesi tamamlandı." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 02.01.2024" & vbNewLine & vbNewLine &
            "01. Lisans durumu kontrol modülündeki aksaklıklar düzeltildi." & vbNewLine &
            "02. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 26.10.2023" & vbNewLine & vbNewLine &
            "01. Değişen uzlaştırma hükümleri gereğince teklif formu şablonları düzenlendi." & vbNewLine &
            "02. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 19.10.2023" & vbNewLine & vbNewLine &
            "01. Taraf yazışmalarına telefon görüşme tutanağı eklendi." & vbNewLine &
            "02. Değişen uzlaştırma hükümleri gereğince teklif formu şablonları düzenlendi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 13.10.2023" & vbNewLine & vbNewLine &
            "01. İşletim sistemi kaynaklı güncelleme sorunları giderildi." & vbNewLine &
            "02. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 12.10.2023" & vbNewLine & vbNewLine &
            "01. ChromeDriver eklenti güncelleme sorunları giderildi." & vbNewLine &
            "02. Dosya teslim tutanağı seçeneklendirildi." & vbNewLine &
            "03. Rapor taraf metin içerikleri güncellendi." & vbNewLine &
            "04. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 09.10.2023" & vbNewLine & vbNewLine &
            "01. Güncelleme sorunları giderildi." & vbNewLine &
            "02. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 03.10.2023" & vbNewLine & vbNewLine &
            "01. Mahkeme dosyaları onay seçeneği eklendi." & vbNewLine &
            "02. Teslim tutanağı oluşturma hataları giderildi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 19.08.2023" & vbNewLine & vbNewLine &
            "01. ChromeDriver eklenti güncelleme sorunları giderildi." & vbNewLine &
            "02. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 15.08.2023" & vbNewLine & vbNewLine &
            "01. Rapor oluşturma hataları giderildi." & vbNewLine &
            "02. Uygulama veri tabanı güncelleme hataları giderildi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 09.08.2023" & vbNewLine & vbNewLine &
            "01. Rapor oluşturma hataları giderildi." & vbNewLine &
            "02. ChromeDriver eklenti indirmeleri hataları giderildi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 15.07.2023" & vbNewLine & vbNewLine &
            "01. Portal güncellemeleri doğrultusunda uygulama adaptasyonu tamamlandı." & vbNewLine &
            "02. ChromeDriver eklenti indirmeleri hataları giderildi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 26.05.2023" & vbNewLine & vbNewLine &
            "01. Uygulama güncelleme modülü stabil hale getirildi." & vbNewLine &
            "02. ChromeDriver eklenti indirmeleri hataları giderildi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 27.04.2023" & vbNewLine & vbNewLine &
            "01. ChromeDriver eklenti indirmeleri stabil hale getirildi." & vbNewLine &
            "02. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 18.04.2023" & vbNewLine & vbNewLine &
            "01. Veri tabanı senkronizasyonu stabil hale getirildi." & vbNewLine &
            "02. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 11.04.2023" & vbNewLine & vbNewLine &
            "01. PTT Gönderi Takibi modülü kararsızlığı giderildi." & vbNewLine &
            "02. PTT Gönderi Takip Numarası tespit modülü tamamlandı." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 10.04.2023" & vbNewLine & vbNewLine &
            "01. Portal bağlantı protokolü güncellendi." & vbNewLine &
            "02. System dosyaları kontrol modülü güncellendi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 07.04.2023" & vbNewLine & vbNewLine &
            "01. Uzlaştırmacı Portal görsel senkronizasyon hataları giderildi." & vbNewLine &
            "02. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 06.04.2023" & vbNewLine & vbNewLine &
            "01. Teklif Formu UDF formatı eksiklikleri giderildi." & vbNewLine &
            "02. Lisans Sunucusu bağlantı protokolleri güncellendi." & vbNewLine &
            "03. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine & vbNewLine &
            "Güncelleme Tarihi : 27.03.2023" & vbNewLine & vbNewLine &
            "01. Dosyanın BİLGİ FORMUNA suç bilgileri eklendi." & vbNewLine &
            "02. Raporların sayfa numaraları formatı düzenlendi." & vbNewLine &
            "03. Uzlaşmanın teklif aşamasında olumsuz sonuçlanması durumunda BİLGİLENDİRME TUTANAĞI seçeneği eklendi." & vbNewLine &
            "04. Uzlaştırmacı iş özet bilgileri, uzlaştırmacı sayısı, puan ve ortalama puan gibi verilerin güncellenmesindeki hatalar giderildi." & vbNewLine &
            "05. Dosyadaki Taraflara için VASİ, KANUNİ TEMSİLCİ ve VEKİL ilişkilendirmesi eklendi." & vbNewLine &
            "06. Açık, Kapalı veya E-Tebligatların PTT gönderi takip numarasının PDF evraklardan otomatik alınması için modül eklendi." & vbNewLine &
            "07. Tebligatların PTT GÖNDERİ TAKİBİNİN yapılabilmesi için otomatik modül eklendi." & vbNewLine &
            "08. Uzlaşma Raporlarında ONAY ŞERHİ bölümü güncellendi." & vbNewLine &
            "09. Teklif Formunda KANUNİ TEMSİLCİ bilgisi eklendi." & vbNewLine &
            "10. Destek iletişimi için WhatsApp linkleri eklendi." & vbNewLine &
            "11. Devam eden genel iyileştirmeler tamamlandı." & vbNewLine
        ' The rest of the setup runs only when FirstOnLoad is set once Loading returns.
        Loading()

        If Not FirstOnLoad Then Exit Sub
        ' The two lists are placed in their containers at run time. BringToFront matters with Dock
        ' Fill because docking is laid out in z-order, so the list on top fills whatever space its
        ' siblings leave.
        Tab0.Controls.Add(DosyaList)
        DosyaList.BringToFront()
        DosyaList.Dock = DockStyle.Fill

        TarafListPanel.Controls.Add(TarafList)
        TarafList.BringToFront()
        TarafList.Dock = DockStyle.Fill

        TimerSize.Enabled = True

        ' Handlers are attached with AddHandler. Because this part runs only on the first setup,
        ' each handler is attached once and each tick calls it once. Both timers start disabled:
        ' TimerProcess ticks every 500 ms and TimerCounter every second once it is enabled.
        AddHandler TimerProcess.Tick, AddressOf TimerProcess_Tick
        TimerProcess.Interval = 500
        TimerProcess.Enabled = False

        AddHandler TimerCounter.Tick, AddressOf TimerCounter_Tick
        TimerCounter.Interval = 1000
        TimerCounter.Enabled = False


        ' A cancel set during Loading stops the setup here, before connectivity checks and timers.
        If bCancel Then Exit Sub

        AddEnterHandlers(Me)

        ' IsI records whether the portal host can be reached. Together with isConnected, it
        ' decides below whether btnGüncelle is enabled.
        IsI = IsInternet("uzlastirmaci.uyap.gov.tr")

        If IsI Then
            StatusLabel3.ForeColor = Color.DarkGreen
            ' The width is the text's measured width plus 2 pixels, with a floor of 110. For
            ' example, text measuring 130 gives 132, and text measuring 90 gives 110.
            StatusLabel3.Width = IIf(TextRenderer.MeasureText("İnternete bağlısınız", StatusLabel4.Font).Width + 2 < 110, 110, TextRenderer.MeasureText("İnternete bağlısınız", StatusLabel4.Font).Width + 2)
            StatusLabel3.Text = "İnternete bağlısınız"
        Else
            StatusLabel3.ForeColor = Color.DarkRed
            StatusLabel3.Width = IIf(TextRenderer.MeasureText("İnternete bağlı değilsiniz", StatusLabel4.Font).Width + 2 < 110, 110, TextRenderer.MeasureText("İnternete bağlı değilsiniz", StatusLabel4.Font).Width + 2)
            StatusLabel3.Text = "İnternete bağlı değilsiniz"
        End If

        If isConnected Then
            StatusLabel4.ForeColor = Color.DarkGreen
            ' The same width rule as above, with a floor of 65 instead of 110.
            StatusLabel4.Width = IIf(TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Portal Aktif", StatusLabel4.Font).Width + 2)
            StatusLabel4.Text = "Portal Aktif"
        Else
            StatusLabel4.ForeColor = Color.DarkRed
            StatusLabel4.Width = IIf(TextRenderer.MeasureText("Portal Pasif", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Portal Pasif", StatusLabel4.Font).Width + 2)
            StatusLabel4.Text = "Portal Pasif"
            ' Without a portal connection the stored session id is cleared, so no old session
            ' value is carried forward.
            JSESSIONID = ""
        End If

        CheckTC(txtTC.Text)

        ' Without Chrome, all three portal controls are disabled. With Chrome, btnGüncelle also
        ' needs three things at once: no connection in progress, internet access, and an active
        ' portal connection.
        If Not CheckChrome(False, False) Then
            btnGüncelle.Enabled = False
            BtnPortal.Enabled = False
            TxtURL.Enabled = False
        Else
            btnGüncelle.Enabled = Not OnConnect And IsI And isConnected
            BtnPortal.Enabled = True
            TxtURL.Enabled = True
        End If

        ' Clearing AccessibleDescription removes the start time that TimerCounter_Tick reads. That
        ' handler then does nothing even if the timer runs again.
        StatusLabel2.Image = Nothing
        StatusLabel2.AccessibleDescription = ""
        TimerCounter.Enabled = False
        StatusLabel2.Text = ""

        ' Builds the name with the sicil in parentheses. Isim "A" and Sicil "123" give "A (123)".
        ' An empty Isim with Sicil "123" gives " (123)". Both empty give "".
        lblIsim.Text = IIf(Isim <> "" Or Sicil <> "", Isim & IIf(Sicil <> "", " (" & Sicil & ")", ""), "")

        ' The resize handler is called directly so PanelT is laid out once for the current size,
        ' without waiting for an actual resize.
        PanelT_ClientSizeChanged(Nothing, Nothing)

        ' VB's And and Or evaluate both sides, so every condition is tested. The prompt appears
        ' only when a TC is entered, ShowAlert is set, and at least one of address, phone or
        ' signature image is missing.
        If txtTC.Text <> "" And ShowAlert And (Adresim = "" Or Telefonum = "" Or Imzam.Image Is Nothing) Then
            Dim myMsgBox As MsgBoxResult = MsgBoxResult.No

            ' Yes opens the personal-info editor. No does nothing for now, so the prompt can come
            ' back at the next setup. Cancel turns the reminder off for this TC in the database.
            myMsgBox = MsgBox("Gerektiğinde hazırlayacağınız çeşitli evraklarda kullanılmak üzere ADRES, TELEFON ve isterseniz ISLAK İMZANIZIN görsel bilgilerinizi kaydetmeniz gerekiyor." & vbNewLine & vbNewLine &
                              "Şimdi bu bilgileri kaydetmek ister ." & vbNewLine & vbNewLine &
                              "(bu uyarıyı bir daha görmek istemiyorsanız İptal seçeneğini kullanın)", CType(MsgBoxStyle.YesNoCancel + MsgBoxStyle.Information, MsgBoxStyle), "Elreto Uzlaştırmacı Uygulaması")

            If myMsgBox = MsgBoxResult.Yes Then
                ' The background image is dropped, and the form is shown and repainted, so the
                ' window is visible and painted before the info editor opens.
                BackgroundImage = Nothing

                Show()
                Refresh()
                BtnBilgilerim_Click(Nothing, Nothing)

                ' Focus goes to the first missing item, checked in this order: address, then
                ' phone, then signature. A missing signature opens the signature handler instead
                ' of focusing a field.
                If Adresim = "" Then
                    SetFocus(TxtAdresim.Handle)
                    TxtAdresim.Focus()
                ElseIf Telefonum = "" Then
                    SetFocus(TxtTelefonum.Handle)
                    TxtTelefonum.Focus()
                ElseIf Imzam.Image Is Nothing Then
                    BtnImza_Click(Nothing, Nothing)
                End If
            ElseIf myMsgBox = MsgBoxResult.Cancel Then
                ' The TC is passed as a parameter instead of being spliced into the SQL. Only rows
                ' whose tcme equals the entered TC are changed.
                Dim mySQl As New SQLiteCommand
                mySQl.Connection = Connection
                mySQl.CommandType = CommandType.Text

                mySQl.CommandText = "update TC set showalert=0 where tcme=@tcme"
                mySQl.Parameters.AddWithValue("@tcme", txtTC.Text)

                ' Using disposes the command once the update has run.
                Using mySQl
                    mySQl.ExecuteNonQuery()
                End Using
            End If
        End If

        ' TimerMain is started last, once all setup that its ticks might depend on has been done.
        AddHandler TimerMain.Tick, AddressOf TimerMain_Tick
        TimerMain.Tag = "0"
        TimerMain.Interval = 1000
        TimerMain.Enabled = True

        BackgroundImage = Nothing
        ' Brings the window to the foreground, passing the handle converted to a 32-bit integer.
        SetForegroundWindow(Handle.ToInt32)
        Focus()

        If txtTC.Text = "" Then ShowLesson = True

        driver = Nothing
        Dim IsCreate As Boolean = False
        Dim adminResult As RESULTAREO
        adminResult = Nothing
        ' Admin username and password are fetched with two separate requests to
        ' GetResultFromElreto as CSV text. The code checks Status and RowNumber before it reads
        ' any rows.
        adminResult = GetResultFromElreto("get", "select top 1 adminusername from ugeneral", "csv", False)
        If adminResult.Status And adminResult.RowNumber > 0 Then
            ReDim m_rdRows(-1)
            ' The CSV text is split into lines. Index 0 is skipped as the header line, and data
            ' starts at index 1. Output that is only a header gives an upper bound of 0, so
            ' nothing is read.
            m_rdRows = Split(adminResult.Result, vbNewLine)
            If m_rdRows.GetUpperBound(0) > 0 Then
                IsCreate = True
                ' If several data lines come back, each non-blank one overwrites AdminUsername in
                ' turn, so the last one wins.
                For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                    If m_rdRows(i).Trim = "" Then Continue For
                    ' A cancel inside this loop leaves the whole method, so the password request
                    ' below is never made.
                    If bCancel Or bCancelLoad Then Exit Sub
                    AdminUsername = rdElreto(i, "adminusername")
                Next
            End If
        End If
        IsCreate = False
        adminResult = Nothing
        ' Same pattern as the username request: the header line is skipped, blank lines are
        ' ignored, and the last non-blank row sets AdminPassword.
        adminResult = GetResultFromElreto("get", "select top 1 adminpassword from ugeneral", "csv", False)
        If adminResult.Status And adminResult.RowNumber > 0 Then
            ReDim m_rdRows(-1)
            m_rdRows = Split(adminResult.Result, vbNewLine)
            If m_rdRows.GetUpperBound(0) > 0 Then
                IsCreate = True
                For i As Integer = 1 To m_rdRows.GetUpperBound(0)
                    If m_rdRows(i).Trim = "" Then Continue For
                    If bCancel Or bCancelLoad Then Exit Sub
                    AdminPassword = rdElreto(i, "adminpassword")
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Once a second while a portal step runs: shows in StatusLabel2's tooltip how long it has been
    ''' running since the start time kept in its AccessibleDescription.
    ''' </summary>
    Private Sub TimerCounter_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The tick does nothing when AccessibleDescription does not parse as a date, for example
        ' after it was cleared to "" during setup.
        If Not IsDate(StatusLabel2.AccessibleDescription) Then Exit Sub
        Dim gecen As TimeSpan = Now - CDate(StatusLabel2.AccessibleDescription)
        ' Minutes come from TotalMinutes with the fraction dropped, and seconds run from 0 to 59.
        ' Each is padded to two digits: 125 seconds gives "02:05", and 75 minutes 3 seconds gives
        ' "75:03". Past 99 minutes, the minutes show three digits.
        StatusLabel2.ToolTipText = StatusLabel2.Text & " (" & Int(gecen.TotalMinutes).ToString.PadLeft(2, "0") & ":" & gecen.Seconds.ToString.PadLeft(2, "0") & ")"
    End Sub

    ''' <summary>
    ''' Returns the string unchanged unless it holds at least one of the twelve Turkish letters
    ''' tested: upper and lower case of Ç, Ğ, İ/ı, Ö, Ş and Ü. Only then is it passed through To83.
    ''' A string with none of them, including the empty string, comes back as it went in.
    ''' </summary>
    Private Shared Function To83IfTurkish(ByVal str As String) As String
        If InStr(1, str, "Ç") > 0 Or InStr(1, str, "ç") > 0 Or InStr(1, str, "Ğ") > 0 Or InStr(1, str, "ğ") > 0 Or InStr(1, str, "İ") > 0 _
            Or InStr(1, str, "ı") > 0 Or InStr(1, str, "Ö") > 0 Or InStr(1, str, "ö") > 0 Or InStr(1, str, "Ş") > 0 Or InStr(1, str, "ş") > 0 Or InStr(1, str, "Ü") > 0 Or InStr(1, str, "ü") > 0 Then
            To83IfTurkish = To83(str)
        Else
            To83IfTurkish = str
        End If
    End Function

End Class
