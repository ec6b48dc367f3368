' Shows or hides the main form's first-launch guide: fourteen floating tip panels (indices 0 to
' 13) held in the TipPanel array, each placed next to the form control it explains. The first
' visible panel found makes the whole routine act as a toggle, hiding every tip and returning.
' Otherwise each panel is created once or given a new colour, then has its help text stored in Tag
' and is sized and moved in form coordinates. Several tips take their position from tips placed
' before them, so the order of the blocks matters. A final pass sets the z-order so that tip 13
' ends up on top.
Imports System.Xml.Serialization
Imports System.Net.NetworkInformation
Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Web
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports Spire.Pdf


Partial Public Class MainFrm
    Inherits Form

#Region " Define Tips At First Launch  "
    ''' <summary>
    ''' Calling this while any tip is showing hides them all, and calling it again shows them all.
    ''' Panels and their event handlers are created only on the first call, so later calls reuse the
    ''' same controls.
    ''' </summary>
    Private Sub ShowLessonViews()
        ' With On Error Resume Next, a statement that throws is skipped and execution continues
        ' with the next one. A control that is missing, or an index outside the TipPanel array,
        ' therefore does not stop the remaining tips from being laid out.
        On Error Resume Next

        ' if any views are visible then hide it .
        For Each p As Panel In TipPanel
            If p IsNot Nothing Then
                ' One visible panel is enough to switch the whole set off. Elements that are still
                ' Nothing (before the first show) are skipped, so on first launch the loop falls
                ' through to the showing code.
                If p.Visible = True Then

                    For Each tp As Panel In TipPanel
                        If tp IsNot Nothing Then
                            tp.Visible = False
                        End If
                    Next
                    ' Returning here makes the routine a pure hide. Nothing below runs, so the
                    ' panels keep their current colours, text and positions until the next show.
                    Exit Sub
                End If
            End If
        Next

        ' show lessons 

        Dim i = 0
#Region " i = 0   btnBağlan "

        ' first lesson connect web 
        If TipPanel(i) Is Nothing Then
            ' A new panel starts hidden so it is not drawn before its size and position are set
            ' further down. Its text colour is computed from its randomly chosen background, and
            ' it shares the form's font.
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            ' A fresh GraphicsPath is stored at the same index in TipPath, pairing it one-to-one
            ' with the panel.
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            ' Handlers are attached only in this creation branch. Re-showing the tips therefore
            ' never adds duplicate Paint, Click or mouse handlers to an existing panel.
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            ' An existing panel only gets a new random background and a matching text colour. Its
            ' handlers and path are left as they are.
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        ' The help text is kept in Tag rather than Text. Every tip below follows the same pattern.
        TipPanel(i).Tag = "T.C. Kimlik Numaranızı ve e-Devlet Şifrenizi buraya yazarak, Bağlan butonunu ile Uzlaştırmacı Portala bağlantınızı sağlayabilirsiniz." & vbNewLine & vbNewLine & "Uygulama bağlantınızı kabul ettiğinde, tüm dosya listeniz (geçmişe dönük de dahil olmak üzere) getirilecek ve aşağıdaki liste doldurulacaktır." & vbNewLine & vbNewLine & "Portala bağlı olduğunuz sürece Güncelle butonunu kullanarak her zaman verilerinizin güncelliğinden emin olabilirsiniz." & vbNewLine & vbNewLine & "Portal tarafından güncelleyerek aldığınız her türlü veri bu uygulamada size ait veritabanında güven altında kalacaktır."

        ' Makes the tip span from the left edge of txtTC to the right edge of btnGüncelle, plus
        ' 10. For example, txtTC.Left = 20, btnGüncelle.Left = 300 and btnGüncelle.Width = 80 give
        ' 300 + 80 - 20 + 10 = 370.
        TipPanel(i).Width = btnGüncelle.Left + btnGüncelle.Width - txtTC.Left + 10
        TipPanel(i).Height = 150
        ' Adding Parent.Left turns txtTC's position, which is relative to its container, into form
        ' coordinates, because the panel itself was added straight to the form's Controls.
        TipPanel(i).Left = txtTC.Parent.Left + txtTC.Left + 50
        ' Places the tip just under the text box, overlapping its bottom edge by 5 pixels.
        TipPanel(i).Top = txtTC.Parent.Top + txtTC.Top + txtTC.Height - 5

        ' Set after the geometry so the panel appears directly at its final place. Refresh below
        ' forces an immediate repaint.
        TipPanel(i).Visible = True
        ' Every tip is given the string flag "0" here. The final loop resets all flags and then
        ' marks only tip 13 with "1".
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()

#End Region


        i = 1
#Region "i = 1  btnTümGüncelle "
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Portala bağlıyken, istediğiniz her zaman, dosya listesinde seçili durumda olan dosyanın taraf bilgilerinin tümünü (kimlik, telefon, adres, cezaevi, vasi bilgileri vb.) güncelleyebilirsiniz."

        TipPanel(i).Width = 200
        TipPanel(i).Height = 150
        ' Left-aligned with btnTümGüncelle and hung 5 pixels into its bottom edge, in form
        ' coordinates, as for tip 0.
        TipPanel(i).Left = btnTümGüncelle.Parent.Left + btnTümGüncelle.Left
        TipPanel(i).Top = btnTümGüncelle.Parent.Top + btnTümGüncelle.Top + btnTümGüncelle.Height - 5

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region

        i = 2

#Region " i = 2   Reddiyatlar"
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Süreci tamamlayarak Uzlaştırma Bürosuna teslim ettiğiniz dosyalarınıza ait olan ödeme bilgilerini burada görebilirsiniz." & vbNewLine & vbNewLine & "Portala bağlı olduğunuz sürece istediğiniz her zaman Reddiyatlar listenizi güncelleyebilir ve veritabanına kaydedilmesini sağlayabilirsiniz."

        ' Left must be set before Width, because the next line measures the width from this Left.
        TipPanel(i).Left = TabMain.Parent.Left + TabMain.Left + 5
        ' Stretches the tip from just inside TabMain up to 60 pixels short of tip 0, so tip 0 must
        ' already be placed. For example, tip 0 at Left 600 and this Left at 15 give a width of
        ' 600 - 15 - 60 = 525.
        TipPanel(i).Width = TipPanel(0).Left - TipPanel(i).Left - 60
        TipPanel(i).Height = 150
        TipPanel(i).Top = TabMain.Parent.Top + TabMain.Top + 15

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()

#End Region


        i = 3

#Region " i = 3   Elreto Portal"
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Bu uygulama size aynı zamanda bağlı olduğunuz portalı bağımsız olarak kullanma şansı da sunar." & vbNewLine & vbNewLine & "Burada portalınızı görebilir ve kullanabilirsiniz."

        TipPanel(i).Height = 339
        ' Starts 5 pixels to the right of tip 2, so tips 0 and 2 must both be positioned first.
        TipPanel(i).Left = TipPanel(2).Left + TipPanel(2).Width + 5
        ' Extends to the right edge of tip 0. With tip 2 at Left 15 and Width 525, Left becomes
        ' 545. With tip 0 at Left 600 and Width 370, its right edge is 970, so the width is 970 -
        ' 545 = 425.
        TipPanel(i).Width = TipPanel(0).Left + TipPanel(0).Width - TipPanel(i).Left
        ' Shares tip 2's top, so the two tips form one row under TabMain's header.
        TipPanel(i).Top = TipPanel(2).Top

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()

#End Region


        i = 4
#Region " i = 4   Dosya Evrakları"
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Dosya listesinde seçili durumda olan dosyanıza ait tüm evrak listesi burada görülebilir." & vbNewLine & vbNewLine & "Bu evrakları doğrudan bu listeden açabilir veya kaydedebilirsiniz. Ayrıca tek tıkla tüm evrakları uygulamanızın klasörüne kaydedebilmeniz mümkün."

        TipPanel(i).Width = 200
        TipPanel(i).Height = 204
        TipPanel(i).Left = TabDetay.Parent.Left + TabDetay.Left - 100
        ' Sits above TabDetay, with its bottom edge 10 pixels inside the tab control. For example,
        ' TabDetay at form Top 400 gives 400 - 204 + 10 = 206.
        TipPanel(i).Top = TabDetay.Parent.Top + TabDetay.Top - TipPanel(i).Height + 10

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()

#End Region


        i = 5
#Region " i = 5 Dosya Talep ve Yanıtları"
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Dosya listesinde seçili durumda olan dosyanız ile ilgili olarak sizin talepleriniz ve bunlara ait sonuçları burada görebilirsiniz."
        TipPanel(i).Width = 200
        TipPanel(i).Height = 162
        ' Placed 10 pixels to the right of tip 4 and bottom-aligned the same way against TabDetay,
        ' so tip 4 must be laid out first.
        TipPanel(i).Left = TipPanel(4).Left + TipPanel(4).Width + 10
        TipPanel(i).Top = TabDetay.Parent.Top + TabDetay.Top - TipPanel(i).Height + 10

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region

        i = 6
#Region " i = 6  Uzlaşma metni"
        ' Selects the page named "Genel", which holds BtnRaporMetni, so the control this tip
        ' points at is the one on display.
        TabDetay.SelectTab("Genel")

        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Dosya listesinde seçili durumda olan dosyanız için düzenleyeceğiniz raporda kullanılmasını istediğiniz uzlaşma metnini buraya yazarak kaydedebilirsiniz." & vbNewLine & vbNewLine & "Gelecekte bu dosya ile ilgili bilgi edinmeniz gerektiğinde sizin için bir arşiv değerinde olabilir."

        TipPanel(i).Width = 200
        TipPanel(i).Height = 246
        ' Adds three nesting levels (TabDetay in its parent, the Genel page in TabDetay, the
        ' button in the page) to reach form coordinates, then shifts 150 pixels left.
        TipPanel(i).Left = TabDetay.Parent.Left + TabDetay.Left + Genel.Left + BtnRaporMetni.Left - 150
        ' Uses the same summed offsets vertically and subtracts the tip's height, so the tip rises
        ' above the button with a 10-pixel overlap.
        TipPanel(i).Top = TabDetay.Parent.Top + TabDetay.Top + Genel.Top + BtnRaporMetni.Top - TipPanel(i).Height + 10

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region

        i = 7
#Region "  i = 7  Gelen İşler"
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Portala bağlıyken tarafınıza atanmış olan yeni gelen işler otomatik olarak algılanır ve burada size bildirilir." & vbNewLine & vbNewLine & "Gelen bu işler için buradan kabul veya red işlemleri yapabilirsiniz."

        TipPanel(i).Width = 200
        TipPanel(i).Height = 276
        ' Begins 125 pixels left of BtnGelen so the 200-pixel-wide tip hangs roughly under the
        ' button rather than running off to the right.
        TipPanel(i).Left = BtnGelen.Parent.Left + BtnGelen.Left - 125
        TipPanel(i).Top = BtnGelen.Parent.Top + BtnGelen.Top + BtnGelen.Height - 5

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region


        i = 8
#Region " i = 8   Hakkında"
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        ' The text is built by concatenating paragraphs with blank lines between them. It is by
        ' far the longest tip, which is why this panel gets the largest size below.
        TipPanel(i).Tag = "Merhaba." &
vbNewLine & vbNewLine & "Biz, aynı zamanda Uzlaştırmacı olan Bilgisayar Programcıları Ahmet KAYA, Elif KAYA ve Mert Can ÖZTÜRK..." &
vbNewLine & vbNewLine & "Bu uygulamayı kendimiz için olduğu kadar, tüm Türkiye'deki diğer uzlaştırmacı arkadaşlarımız için de tasarladık ve kullanıyoruz. Kullanım için genel olarak internet bağlantısı gerektirmez. Portala bağlanabilmenizi sağlarken, bağlı olunan portaldan veri çekebilir ve bu verileri kendi veritabanına kaydeder." &
vbNewLine & vbNewLine & "Bu özellik, portala bağlı iken elde edilen verilere, portala ve hatta internete bile bağlı değilken de erişebilmenizi sağlar. Uygulama hem evinizdeki internet hem de UYAP ağına ait internet üzerinde kullanılabilir." &
vbNewLine & vbNewLine & "Portala bağlı iken tüm dosya evraklarına ulaşımı sağlarken, isterseniz her türlü dosya evrakını kendi bünyesinde belge olarak kaydetmenize imkan sağlar." &
vbNewLine & vbNewLine & "Dosyalarınızdaki tüm taraflara ait kimlik ve diğer tüm verileri otomatik olarak sunucudan alır ve kaydeder ki bu sayede uzlaştırmacı olarak siz evrak hazırlamak zorunda kalmazsınız, uygulamanın otomatik olarak oluşturduğu evrakları kullanabilirsiniz." &
vbNewLine & vbNewLine & "Bu uygulamanın kullanımı için her hangi bir kurulum işlemine gerek duyulmaz. Uygulama klasörünü örneğin USB Flash Belleğinize yerleştirebilir ve böylece her zaman her türlü bilgisayarda uygulamanızı kullanmaya devam edebilirsiniz. Ya da evinizdeki, iş yerinizdeki bilgisayarda sabit olarak kullanabilirsiniz." &
vbNewLine & vbNewLine & "Ayrıca www.destek.example/uygulama adresinden CANLI DESTEK ile bizle irtibata geçebilirsiniz." &
vbNewLine & vbNewLine & "İyi çalışmalar dileklerimizle..." &
vbNewLine & vbNewLine & "İletişim :" &
vbNewLine & "0(500) 000 0001 - 0(500) 000 0002" &
vbNewLine & "0(500) 000 0003 (Dahili: 1000)" &
vbNewLine & "ahmet.kaya@destek.example, ahmet.kaya.iletisim@destek.example, mert.ozturk@destek.example"

        TipPanel(i).Width = 800
        TipPanel(i).Height = 390
        ' Aligned 10 pixels inside tip 2's left edge, so tip 2 must already be placed.
        TipPanel(i).Left = TipPanel(2).Left + 10
        ' Bottom edge 10 pixels below the top of StatusStrip1, so the large tip rests on the
        ' status bar.
        TipPanel(i).Top = StatusStrip1.Top - TipPanel(i).Height + 10

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region


        i = 9
#Region " i = 9   İmza ve Kimliklerim"
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Bu uygulama ile hazırlayacağınız çeşitli evrak tiplerinde kullanılması gereken size ait Adres, Telefon ve istiyorsanız ıslak imza görselinizi burada düzenleyebilirsiniz." & vbNewLine & vbNewLine & "Bu bilgiler gerektiğinde otomatik olarak kullanılacaktır."

        TipPanel(i).Width = 200
        TipPanel(i).Height = 339
        ' Same placement rule as tip 7: 125 pixels left of the button's form position and
        ' overlapping its bottom by 5 pixels.
        TipPanel(i).Left = BtnBilgilerim.Parent.Left + BtnBilgilerim.Left - 125
        TipPanel(i).Top = BtnBilgilerim.Parent.Top + BtnBilgilerim.Top + BtnBilgilerim.Height - 5

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region


        i = 10
#Region " i = 10  Taraf Bilgileri"

        ' PanelBilgi is made visible before the tip is placed next to it, so the area the tip
        ' describes is on screen while the tip is shown.
        PanelBilgi.Visible = True

        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Taraf listesinde seçili olan tarafa ait kimlik bilgileri portaldan otomatik olarak çekilir ve burada görüntülenir. Çekilen veriler taraf için ilgili alanlara kaydedilmiştir."

        TipPanel(i).Width = 200
        TipPanel(i).Height = 148
        ' Continues the row started by tips 4 and 5, 10 pixels to the right of tip 5.
        TipPanel(i).Left = TipPanel(5).Left + TipPanel(5).Width + 10
        ' PanelBilgi is nested two containers deep, so both parents' Top values are added before
        ' subtracting the tip's height. The tip therefore sits above the panel with a 10-pixel
        ' overlap.
        TipPanel(i).Top = PanelBilgi.Parent.Parent.Top + PanelBilgi.Parent.Top + PanelBilgi.Top - TipPanel(i).Height + 10

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region


        i = 11
#Region " i = 11  Kod "
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Uygulamanızın lisanslama işlemlerinde kullanılacak olan sadece size ait olan kodunuz."

        TipPanel(i).Width = 400
        TipPanel(i).Height = 60
        ' Puts the 400-pixel tip to the left of LblKod, overlapping it by 5 pixels. For example, a
        ' label at form Left 900 gives 900 - 400 + 5 = 505.
        TipPanel(i).Left = LblKod.Parent.Left + LblKod.Left - TipPanel(i).Width + 5
        TipPanel(i).Top = LblKod.Parent.Top + LblKod.Top - 5

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region


#Region " i = 12  Manua giriş  "
        ' Unlike the other blocks, the index is set inside the region. The effect is the same.
        i = 12
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "Portal bağlantısını kayıtlı e-Devlet şifreniz ile otomatik olarak yapabileceğiniz gibi, bu seçenek ile manual olarak kendi girişinizle de yapabilirsiniz."

        TipPanel(i).Width = 400
        TipPanel(i).Height = 60
        ' Starts 10 pixels right of chkManual's left edge and hangs under the check box with a
        ' 5-pixel overlap.
        TipPanel(i).Left = chkManual.Parent.Left + chkManual.Left + 10
        TipPanel(i).Top = chkManual.Parent.Top + chkManual.Top + chkManual.Height - 5

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()
#End Region


        i = 13

#Region " i = 13  Bilgilendirme "
        If TipPanel(i) Is Nothing Then
            TipPanel(i) = New Panel With {
                .BackColor = RandomRGBColor(),
                .ForeColor = IdealTextColor(.BackColor),
                .BorderStyle = BorderStyle.None,
                .Font = Font,
                .Visible = False
            }
            TipPath(i) = New GraphicsPath
            Controls.Add(TipPanel(i))
            AddHandler TipPanel(i).Paint, AddressOf TipPanel_Paint
            AddHandler TipPanel(i).Click, AddressOf TipPanel_Click
            AddHandler TipPanel(i).DoubleClick, AddressOf TipPanel_DoubleClick
            AddHandler TipPanel(i).MouseEnter, AddressOf TipPanel_MouseEnter
            AddHandler TipPanel(i).MouseLeave, AddressOf TipPanel_MouseLeave
        Else
            TipPanel(i).BackColor = RandomRGBColor()
            TipPanel(i).ForeColor = IdealTextColor(TipPanel(i).BackColor)
        End If
        TipPanel(i).Tag = "ÖNEMLİ BİLGİLENDİRME..." & vbNewLine & vbNewLine & "Elreto Uzlaştırmacı Uygulaması hiçbir şekilde, size ait olan e-Devlet şifrenizi kendi tarafında ve/veya kendi sunucularında kaydetmez ve gelecekte de kaydetmeyeceğini vadeder." & vbNewLine & vbNewLine & "Uygulamayı kullanırken, şifrenizi hatırlama özelliğini seçmiş olsanız bile, şifreniz size ait yerel veri tabanınızda, ikinci bir şifreleme yöntemi ile şifrelenerek kayıtlı tutulur. Siz dahi bu kayda haricen erişemezsiniz."

        TipPanel(i).Width = 400
        TipPanel(i).Height = 100
        ' Centres the tip on the form's outer Width. The / operator divides as Double and the
        ' result is rounded on assignment to the Integer Left. For example, Width 1025 gives 512.5
        ' - 200 = 312.5, which rounds to even as 312.
        TipPanel(i).Left = Width / 2 - TipPanel(i).Width / 2
        ' Centres vertically in the same way, using the form's outer Height rather than its client
        ' area.
        TipPanel(i).Top = Height / 2 - TipPanel(i).Height / 2

        TipPanel(i).Visible = True
        TipPanel(i).AccessibleDescription = "0"
        TipPanel(i).Refresh()

#End Region

        ' Generator is set to Nothing every time the tips are shown, before the z-order pass.
        Generator = Nothing

        ' Brings each created tip to the front in index order, so a tip with a higher index
        ' overlaps a lower one where they meet. All flags are also reset to "0" here.
        For Each p As Panel In TipPanel
            If p IsNot Nothing Then
                p.AccessibleDescription = "0"
                p.BringToFront()
            End If
        Next
        ' Tip 13 is handled last on purpose. It gets the only "1" flag and the topmost z-order, so
        ' this centred notice covers any tip beneath it.
        TipPanel(13).AccessibleDescription = "1"
        TipPanel(13).BringToFront()
    End Sub
#End Region
End Class
