Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' The main window, started in this process as Sub Main starts it (Show, then its start-up), on a
''' try database: user 12345678950 within the trial, three cases (an open one with documents and a
''' request, an overdue one, a cancelled closed one), their parties and a ptt number.
''' </summary>
Public Class CaseWindow
    Implements IDisposable

    ''' <summary>
    ''' One CaseWindow serves every test in CaseTests through xUnit's class fixture, so this window
    ''' and its database carry each test's changes into the tests that run after it.
    ''' </summary>
    Public ReadOnly Frm As MainFrm
    ''' <summary>
    ''' This is a fresh temporary folder for each fixture. It holds the seeded Elreto.db and the
    ''' kvkk and nonew files, becomes AppPath, and is deleted in Dispose.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "elreto-cases-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' This is the list MessageBoxes.Answer returned around the window's start-up; the case-list
    ''' test requires it to be empty.
    ''' </summary>
    Public ReadOnly Shown As List(Of String)
    ''' <summary>
    ''' Field initializers run before the constructor body, so this captures the thread's culture
    ''' before the switch to tr-TR, and Dispose puts it back.
    ''' </summary>
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    ''' <summary>
    ''' The three cases' assignment dates are counted back from now so their standing does not
    ''' depend on the run date. With a period of 30, a case assigned 10 days ago is still within it,
    ''' while cases assigned 40 and 50 days ago are past it.
    ''' </summary>
    Public Shared Function CaseData() As String()
        ' Both dates are formatted with the invariant culture so the '.' and ':' separators do not
        ' depend on the culture of the machine running the tests.
        Dim now As String = Date.Now.ToString("dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim days = Function(n As Integer) Date.Now.AddDays(-n).ToString("dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        ' Document 5002 has the same id as the ptt row's eid, and its send time contains colons;
        ' the Evraklar test checks both the tracking number and the full time.
        Dim documents As String = JSonParse("{""tumEvraklar"":{""Gelen Evraklar"":[{""evrakId"":""5001"",""tur"":""Uzlastirma Bürosuna Gönderme Karari"",""evrakTarihi"":""01.12.2026""},{""evrakId"":""5002"",""tur"":""Uzlaştırmacı Görevlendirme-Teslim Tutanağı"",""evrakTarihi"":""05.12.2026"",""sistemeGonderildigiTarih"":""05.12.2026 14:30:00""}]},""son20Evrak"":[]}")
        ' This prefix fixes tcme and leaves the parenthesis open; each case's insert appends its
        ' remaining values and closes it.
        Dim dosya As String = "insert into Dosya (tcme,dosyaId,esasNo,birimAdi,dosyaDurumu,uzlastirmaciDosyaDurumu,gorevlendirmeTarihi,gorevlendirmeSuresi,sorusturmaNo,suç,savcı,evrakQueryId,evrakResponse) values ('12345678950',"
        Dim taraf As String = "insert into Taraf (tcme,dosyaId,guncelKisiKurumNo,tcNo,adi,soyadi,kisiKurumAdi,tarafSifati,bilgi,adres,telefon) values ('12345678950',"
        ' The single Talep row carries talepTuru=1, which the Talep test expects to see translated
        ' into a request name.
        Return {
            "insert into kod (kod,ilkzaman,zaman) values ('384951','" & now & "','" & now & "')",
            "insert into TC (tcme,isim,sicil,son,showalert) values ('12345678950','AYŞE YILMAZ','U-1234',1,0)",
            dosya & "'100001','2026/501 UZL','Ankara Uzlaştırma Bürosu','AÇIK','Görevlendirildi','" & days(10) & "','30','2026/1234','Hırsızlık','AHMET KAYA','100001','" & documents.Replace("'", "<apos>") & "')",
            dosya & "'100002','2026/502 UZL','Ankara Uzlaştırma Bürosu','AÇIK','Görevlendirildi','" & days(40) & "','30','2026/2222','Tehdit','AHMET KAYA','100002','')",
            dosya & "'100003','2026/503 UZL','Ankara Uzlaştırma Bürosu','KAPALI','İptal Edildi','" & days(50) & "','30','2026/3333','Hakaret','AHMET KAYA','100003','')",
            taraf & "'100001','9001','11111111111','MEHMET','DEMİR','MEHMET DEMİR','Şüpheli','Baba adı: HASAN Ana adı: ELİF','Kadıköy/İstanbul<#>Moda Cad. No:5','05551112233')",
            taraf & "'100001','9002','22222222222','ZEYNEP','ÇELİK','ZEYNEP ÇELİK','Mağdur','Bilgi yok','Çankaya/Ankara<#>Atatürk Cad. No:1','05554445566')",
            taraf & "'100002','9003','33333333333','ALİ','ŞAHİN','ALİ ŞAHİN','Şüpheli','Bilgi yok','Kadıköy/İstanbul<#>Moda Cad. No:5','05551112233')",
            taraf & "'100003','9005','55555555555','CAN','ÖZ','CAN ÖZ','Şüpheli','Bilgi yok','Kadıköy/İstanbul<#>Moda Cad. No:5','05551112233')",
            "insert into Talep (tcme,dosyaId,ggEvrakId,talepevrak) values ('12345678950','100001','7001','talepTuru=1<^>talepTarihi=08.12.2026<^>ggEvrakId=7001')",
            "insert into ptt (eid,takipno) values ('5002','1234567890123')"}
    End Function

    ''' <summary>
    ''' The order is needed: the database and files must exist and AppPath must be set before
    ''' MainFrm is created, and the culture must be tr-TR before its start-up reads dates.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Folder)
        File.WriteAllBytes(Path.Combine(Folder, "Elreto.db"), AppRun.SeedWith(CaseData()))
        File.WriteAllText(Path.Combine(Folder, "kvkk"), "YES")
        File.WriteAllText(Path.Combine(Folder, "nonew"), "")
        AppPath = Folder
        ' The program's dates are dd.MM.yyyy; the README starts it under tr-TR.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("tr-TR")
        Frm = New MainFrm
        ' Messages are pumped until the list holds all three seeded cases or two minutes pass. If
        ' loading stalls, the tests then fail on row counts instead of hanging.
        Shown = MessageBoxes.Answer(Sub()
                                        Frm.Show()
                                        Dim until As Date = Now.AddMinutes(2)
                                        Do While Cases.Rows < 3 And Now < until
                                            Application.DoEvents()
                                        Loop
                                    End Sub)
    End Sub

    Public ReadOnly Property Cases As DosyaList
        Get
            ' The private DosyaList is read anew on each access, so callers always get the control
            ' the form currently holds.
            Return GetPrivate(Frm, "DosyaList")
        End Get
    End Property

    Public ReadOnly Property Parties As TarafList
        Get
            Return GetPrivate(Frm, "TarafList")
        End Get
    End Property

    ''' <summary>A value from the program's own open database.</summary>
    Public Function Db(sql As String) As String
        ' This runs on the program's own Connection, so the program sees the test's writes at
        ' once. A statement with no result, or a NULL value, comes back as "" through
        ' Convert.ToString.
        Using cmd As New SQLiteCommand(sql, Connection)
            Return Convert.ToString(cmd.ExecuteScalar())
        End Using
    End Function

    ''' <summary>Selects a case in the list as a click does.</summary>
    Public Sub SelectCase(dosyaId As String)
        ' Grid rows are 0-based while SelectedRow is 1-based, hence i + 1. With no match the
        ' selection stays unchanged; with duplicates the last match wins.
        For i As Integer = 0 To Cases.ListObject.Rows.Count - 1
            If Cases.ListObject.Rows(i).Cells("dosyaId").Value.ToString = dosyaId Then Cases.SelectedRow = i + 1
        Next
        ' DoEvents lets the selection's handlers fill the detail fields before the caller reads
        ' them.
        Application.DoEvents()
    End Sub

    Public Sub SelectParty(guncelKisiKurumNo As String)
        For i As Integer = 0 To Parties.ListObject.Rows.Count - 1
            If Parties.ListObject.Rows(i).Cells("guncelKisiKurumNo").Value.ToString = guncelKisiKurumNo Then Parties.SelectedRow = i + 1
        Next
        Application.DoEvents()
    End Sub

    ''' <summary>Leaving a Genel field: the form's LostFocus handlers call CheckChanges.</summary>
    Public Sub LeaveGenel()
        ' The selected row is passed as a Long, the type CheckChanges is called with here.
        CallPrivate(Frm, "CheckChanges", CLng(Cases.SelectedRow))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposed, never closed: MainFrm's FormClosing ends the process.
        Frm.Dispose()
        ' The connection is closed and the pools are cleared so nothing still holds Elreto.db when
        ' the folder is deleted.
        Connection.Close()
        SQLiteConnection.ClearAllPools()
        Threading.Thread.CurrentThread.CurrentCulture = Culture
        ' The current directory is moved to the temp path so that it is not inside the folder
        ' being deleted.
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(Folder, True)
    End Sub
End Class

''' <summary>
''' xUnit does not fix the order of tests within a class. Each test therefore selects its own case
''' first, and a test that adds rows removes them or leaves the list at three cases.
''' </summary>
Public Class CaseTests
    Implements IClassFixture(Of CaseWindow)

    Private ReadOnly W As CaseWindow

    Public Sub New(window As CaseWindow)
        W = window
    End Sub

    <Fact>
    Public Sub CaseList_ShowsTheUsersCases_AndReloadsFromTheDatabase()
        Assert.Empty(W.Shown)
        Assert.Equal(3L, W.Cases.Rows)
        W.Db("insert into Dosya (tcme,dosyaId,esasNo,dosyaDurumu) values ('12345678950','100009','2026/509 UZL','AÇIK')")
        W.Frm.Mn_DosyaRefresh.PerformClick()
        Assert.Equal(4L, W.Cases.Rows)
        W.Db("delete from Dosya where dosyaId='100009'")
        W.Frm.Mn_DosyaRefresh.PerformClick()
        Assert.Equal(3L, W.Cases.Rows)
    End Sub

    <Fact>
    Public Sub SelectingACase_FillsGenelAndItsParties_AndLeavingAFieldSavesOnlyWhatChanged()
        ' Case 100002 has a single party, so that party is row 0 of the party list.
        W.SelectCase("100002")
        Assert.Equal("Tehdit", W.Frm.txtSuç.Text)
        Assert.Equal("ALİ ŞAHİN", W.Parties.ListObject.Rows(0).Cells("kisiKurumAdi").Value)
        ' A value the window does not show: an update of every field would overwrite it.
        W.Db("update Dosya set suç='Tehdit ve hakaret' where dosyaId='100002'")
        ' This is the only field edited in the window, so CheckChanges should write this column
        ' and leave suç at the value set just before.
        W.Frm.txtMahkeme.Text = "Ankara 5. Asliye Ceza"
        W.LeaveGenel()
        Assert.Equal("Ankara 5. Asliye Ceza", W.Db("select mahkeme from Dosya where dosyaId='100002'"))
        Assert.Equal("Tehdit ve hakaret", W.Db("select suç from Dosya where dosyaId='100002'"))
    End Sub

    <Fact>
    Public Sub ANewProsecutor_GoesIntoSavcılarAndTheList()
        W.SelectCase("100001")
        W.Frm.txtSavcı.Text = "MEHMET ÖZ"
        W.LeaveGenel()
        Assert.Equal("MEHMET ÖZ", W.Db("select savcı from Dosya where dosyaId='100001'"))
        Assert.Equal("1", W.Db("select count(*) from Savcılar where tcme='12345678950' and savcı='MEHMET ÖZ'"))
        Assert.Contains("MEHMET ÖZ", W.Frm.txtSavcı.Items.Cast(Of Object).Select(Function(o) o.ToString))
    End Sub

    <Fact>
    Public Sub AClosedCase_StaysReadOnly_AndAnOpenOneIsEditable()
        W.SelectCase("100003")
        Assert.True(W.Frm.txtMahkeme.ReadOnly)
        Assert.False(W.Frm.txtSavcı.Enabled)
        W.SelectCase("100001")
        Assert.False(W.Frm.txtMahkeme.ReadOnly)
        Assert.True(W.Frm.txtSavcı.Enabled)
    End Sub

    <Fact>
    Public Sub RemovingACancelledCase_DeletesItsRows_AndTheItemIsOffForOtherCases()
        W.Db("insert into Dosya (tcme,dosyaId,esasNo,dosyaDurumu,uzlastirmaciDosyaDurumu) values ('12345678950','100004','2026/504 UZL','KAPALI','İptal Edildi')")
        W.Db("insert into Taraf (tcme,dosyaId,guncelKisiKurumNo,soyadi) values ('12345678950','100004','9009','KAYA')")
        W.Frm.Mn_DosyaRefresh.PerformClick()
        W.SelectCase("100002")
        ' The handler opens DosyaMenu, so the test closes it before reading the item's state.
        CallPrivate(W.Frm, "DosyaList_RowMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0), CLng(W.Cases.SelectedRow))
        W.Frm.DosyaMenu.Close()
        Assert.False(W.Frm.Mn_DosyaRemove.Enabled)

        W.SelectCase("100004")
        CallPrivate(W.Frm, "DosyaList_RowMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0), CLng(W.Cases.SelectedRow))
        W.Frm.DosyaMenu.Close()
        Assert.True(W.Frm.Mn_DosyaRemove.Enabled)
        W.Frm.Mn_DosyaRemove.PerformClick()
        ' Adding the two counts in one scalar requires both the case row and its party row to be
        ' gone.
        Assert.Equal("0", W.Db("select (select count(*) from Dosya where dosyaId='100004') + (select count(*) from Taraf where dosyaId='100004')"))
        Assert.Equal("1", W.Db("select count(*) from Dosya where dosyaId='100002'"))
        ' Removing case 100004 must leave the list at the three seeded cases.
        Assert.Equal(3L, W.Cases.Rows)
    End Sub

    <Fact>
    Public Sub PartyInput_SavesParentsAndBirth_AndAddsAPhone()
        W.SelectCase("100001")
        W.SelectParty("9002")
        W.Frm.Mn_TarafInput.PerformClick()
        Assert.True(W.Frm.PanelInput.Visible)
        W.Frm.txtBaba.Text = "HASAN"
        W.Frm.txtAna.Text = "AYSE"
        W.Frm.txtDYeri.Text = "ANKARA"
        W.Frm.txtDTarihi.Text = "01011990"
        W.Frm.txtYeniTel.Text = "5321234567"
        W.Frm.BtnTelAdresEkle.PerformClick()
        ' The same number added twice, then the selected one removed: the other stays.
        W.Frm.txtYeniTel.Text = "5321234567"
        W.Frm.BtnTelAdresEkle.PerformClick()
        W.Frm.BtnTelSil.PerformClick()
        W.Frm.btnInputSave.PerformClick()
        Assert.Equal("HASAN|AYSE|ANKARA|01.01.1990", W.Db("select baba||'|'||ana||'|'||doğumyeri||'|'||doğumtarihi from Taraf where dosyaId='100001' and guncelKisiKurumNo='9002'"))
        ' The number is stored formatted as "532 123 4567". Splitting on it gives one more piece
        ' than it has occurrences, so exactly one copy gives two pieces and a result of 1.
        Assert.Equal(1, Split(W.Db("select telefonyeni from Taraf where dosyaId='100001' and guncelKisiKurumNo='9002'"), "532 123 4567").Length - 1)
    End Sub

    <Fact>
    Public Sub InfoPane_RightClickOpensItsMenu_WhichSetsTheSelectedTextAsTheFather()
        W.SelectCase("100001")
        W.SelectParty("9001")
        Dim at As Integer = W.Frm.TxtBilgi.Text.IndexOf("HASAN")
        Assert.True(at >= 0)
        W.Frm.TxtBilgi.Select(at, 5)
        ' A right-click reaches the box as WM_CONTEXTMENU. Mono opens the menu in Control's
        ' context_menu ahead of the ContextMenuStrip: a TextBox's own edit menu stands there (its
        ' ContextMenu property hides it) unless the program clears it, and then this call returns
        ' only once that menu is dismissed.
        Assert.Null(GetType(Control).GetField("context_menu", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(W.Frm.TxtBilgi))
        ' An lParam of -1 is the WM_CONTEXTMENU form that carries no mouse position, as a
        ' keyboard-opened menu sends.
        CallPrivate(W.Frm.TxtBilgi, "WndProc", Message.Create(W.Frm.TxtBilgi.Handle, &H7B, W.Frm.TxtBilgi.Handle, New IntPtr(-1)))
        Assert.True(W.Frm.BilgiMenu.Visible)
        W.Frm.Mn_BilgiBaba.PerformClick()
        W.Frm.BilgiMenu.Close()
        Assert.Equal("HASAN", W.Db("select baba from Taraf where dosyaId='100001' and guncelKisiKurumNo='9001'"))
    End Sub

    <Fact>
    Public Sub Evraklar_BuildsTheTreeFromTheStoredDocuments_AndShowsTheirPttNumber()
        W.SelectCase("100001")
        W.Frm.TabDetay.SelectedTab = W.Frm.TabDetay.TabPages("Evraklar")
        CallPrivate(W.Frm, "AddEvrakData", "12345678950", "100001")
        Dim group As TreeNode = W.Frm.EvrakTree.Nodes("Dosyadaki Tüm Evraklar")
        Assert.NotNull(group)
        Dim docs As TreeNodeCollection = group.Nodes(0).Nodes
        Assert.Equal("Gelen Evraklar", group.Nodes(0).Text)
        Assert.Equal({"Uzlastirma Bürosuna Gönderme Karari", "Uzlaştırmacı Görevlendirme-Teslim Tutanağı"}, docs.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
        ' Selecting the second document, 5002, fills the detail panel. Its tracking number comes
        ' from the ptt row whose eid is 5002.
        W.Frm.EvrakTree.SelectedNode = docs(1)
        Application.DoEvents()
        Dim shown = W.Frm.PanelEvrakDetay.Controls.OfType(Of TextBox).Where(Function(t) t.Visible)
        Assert.Contains(shown, Function(t) t.Text = "1234567890123")
        ' A time's colon stays in its value.
        Assert.Contains(shown, Function(t) t.Text = "05.12.2026 14:30:00")
    End Sub

    <Fact>
    Public Sub Talep_ShowsTheRequestsWithTheirCodesTranslated()
        W.SelectCase("100001")
        CallPrivate(W.Frm, "AddTalepData", "12345678950", "100001")
        ' When AllowUserToAddRows is set, the grid's empty new-row placeholder is left out of the
        ' count.
        Assert.Equal(1, W.Frm.TalepList.Rows.Count - If(W.Frm.TalepList.AllowUserToAddRows, 1, 0))
        Assert.Equal("Ek Süre Talep Dilekçesi", W.Frm.TalepList.Rows(0).Cells("talepTuru").Value)
    End Sub

    <Fact>
    Public Sub KeysOtherThanTheArrows_KeepTheSelectedCaseAndParty()
        W.SelectCase("100002")
        Dim row As Long = W.Cases.SelectedRow
        CallPrivate(W.Cases, "DosyaList_PreviewKeyDown", W.Cases, New PreviewKeyDownEventArgs(Keys.Escape))
        CallPrivate(W.Parties, "TarafList_PreviewKeyDown", W.Parties, New PreviewKeyDownEventArgs(Keys.F5))
        Assert.Equal(row, W.Cases.SelectedRow)
        Assert.Equal(1L, W.Parties.SelectedRow)
        CallPrivate(W.Cases, "DosyaList_PreviewKeyDown", W.Cases, New PreviewKeyDownEventArgs(Keys.Home))
        Assert.Equal(1L, W.Cases.SelectedRow)
    End Sub

    <Fact>
    Public Sub Komisyon_ShowsTheUsersScore_AndNoneOfItForAUserWithoutOne()
        W.Db("insert into Komisyon (tcme,veri) values ('12345678950','72=65=40=01.12.2026')")
        CallPrivate(W.Frm, "AddKomisyonData", "12345678950")
        Assert.Equal({"72", "65", "40"}, {W.Frm.txtPuan.Text, W.Frm.txtOrtalama.Text, W.Frm.txtUzAdet.Text})
        CallPrivate(W.Frm, "AddKomisyonData", "10000000146")
        Assert.Equal({"", "", ""}, {W.Frm.txtPuan.Text, W.Frm.txtOrtalama.Text, W.Frm.txtUzAdet.Text})
    End Sub

    <Fact>
    Public Sub Reddiyatlarım_ListsThePaymentsWithTheirTotal()
        ' The totals are parsed under tr-TR, so '999999,99' has a comma decimal: 999999.99 + 320 =
        ' 1000319.99, and 1500 + 300 = 1800 for ucret. The expected strings are formatted with "N"
        ' in the same culture so their separators match.
        W.Db("insert into Reddiyat (tcme,dosyaNo,birimAdi,masraf,ucret,toplamMiktar,yatirilanMiktar,gelirVergisi,damgaVergisi,ggEvrakId) values ('12345678950','2026/401 UZL','Ankara','100','1500','999999,99','1400','150','50','8001'), ('12345678950','2026/402 UZL','Ankara','20','300','320','280','30','10','8002')")
        CallPrivate(W.Frm, "AddReddiyatData", "12345678950")
        Dim grid As DataGridView = W.Frm.ReddiyatList
        ' The grid holds the two payments plus the totals row, and the second inserted payment is
        ' listed first.
        Assert.Equal(3, grid.Rows.Count)
        Assert.Equal("2026/402 UZL", grid.Rows(0).Cells("Reddiyat_dosyaNo").Value)
        Assert.Equal("TOPLAM :", grid.Rows(2).Cells("Reddiyat_birimAdi").Value)
        Assert.Equal(1800.0F.ToString("N"), grid.Rows(2).Cells("Reddiyat_ucret").Value)
        Assert.Equal(1000319.99D.ToString("N"), grid.Rows(2).Cells("Reddiyat_toplamMiktar").Value)
        ' A query that fails leaves only the totals row; a cancel after 3 s ends a fill that loops.
        W.Db("alter table Reddiyat rename to Redd")
        Using guard As New Timer With {.Interval = 3000}
            AddHandler guard.Tick, Sub() bCancel = True
            guard.Start()
            Try
                CallPrivate(W.Frm, "AddReddiyatData", "12345678950")
            Finally
                bCancel = False
                W.Db("alter table Redd rename to Reddiyat")
            End Try
        End Using
        Assert.Equal(1, grid.Rows.Count)
    End Sub

    <Fact>
    Public Sub GönderenSavcı_IsTheNameAboveTheTitle_PastALineThatStartsWithDigits()
        ' The name is the line just above "Cumhuriyet Savcısı", once the line beginning with
        ' digits between them is skipped; the result is stored in gönderensavcı.
        W.Db("update Dosya set göndermekararı='<content>' || char(10) || 'Gereği düşünüldü.' || char(10) || 'AHMET KAYA' || char(10) || '2026/45 Esas' || char(10) || 'Cumhuriyet Savcısı' || char(10) || '</content>' where dosyaId='100002'")
        W.Frm.Mn_DosyaRefresh.PerformClick()
        W.SelectCase("100002")
        CallPrivate(W.Frm, "GetGönderenSavcıName", "12345678950", "100002", New TreeNode("Uzlaştırma Bürosuna Gönderme Kararı"))
        Assert.Equal("AHMET KAYA", W.Db("select gönderensavcı from Dosya where dosyaId='100002'"))
    End Sub

    <Fact>
    Public Sub HoverTooltip_ListsTheParties_MaskedInDemoMode()
        ' Each taraflar line is first name, last name, role and a flag, with lines separated by
        ' CRLF. The tooltip numbers the lines as "n - NAME (role)".
        W.Db("update Dosya set taraflar='MEHMET,DEMİR,Şüpheli,false' || char(13) || char(10) || 'ZEYNEP,ÇELİK,Mağdur,false' where dosyaId='100001'")
        W.Db("update Dosya set taraflar='ALİ,ŞAHİN,Şüpheli,false' where dosyaId='100002'")
        W.Frm.Mn_DosyaRefresh.PerformClick()
        ' Rows are 1-based for DosyaList_RowMouseEnter and RowToolTip, and 0-based in the grid,
        ' hence i - 1. An unknown id gives Nothing.
        Dim tooltip = Function(dosyaId As String) As String
                          For i As Integer = 1 To CInt(W.Cases.Rows)
                              If W.Cases.ListObject.Rows(i - 1).Cells("dosyaId").Value.ToString = dosyaId Then
                                  CallPrivate(W.Frm, "DosyaList_RowMouseEnter", CLng(i))
                                  Return W.Cases.RowToolTip(i)
                              End If
                          Next
                          Return Nothing
                      End Function
        Assert.Equal("1 - MEHMET DEMİR (Şüpheli)" & vbCrLf & "2 - ZEYNEP ÇELİK (Mağdur)", tooltip("100001"))
        ' In demo mode each name word keeps its first letter and the rest becomes dashes, so a
        ' six-letter word shows as one letter and five dashes. Finally turns the mode off so later
        ' tests see real names.
        ModeDemo = True
        Try
            Assert.Equal("1 - M----- D---- (Şüpheli)" & vbCrLf & "2 - Z----- Ç---- (Mağdur)", tooltip("100001"))
            Assert.Equal("1 - A-- Ş---- (Şüpheli)", tooltip("100002"))
        Finally
            ModeDemo = False
        End Try
    End Sub

    <Fact>
    Public Sub RemovingDownloadedDocuments_DeletesBothFolders_OnlyWhenConfirmed()
        W.SelectCase("100001")
        ' The folder name is the case's esasNo with its slash replaced by a dash.
        Dim folder As String = W.Frm.MyDocumentsPath & "\2026-501 UZL"
        IO.Directory.CreateDirectory(folder & "\Dosyadaki Tüm Evraklar")
        IO.Directory.CreateDirectory(folder & "\Son Eklenen 20 Evrak")
        CallPrivate(W.Frm, "DosyaList_RowMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0), CLng(W.Cases.SelectedRow))
        W.Frm.DosyaMenu.Close()
        Assert.True(W.Frm.Mn_DosyaClear.Enabled)
        ' Each click must show exactly one question. Answering No must keep the folders, and Yes
        ' must delete both subfolders while the case folder itself stays.
        Assert.Single(MessageBoxes.Answer(Sub() W.Frm.Mn_DosyaClear.PerformClick(), DialogResult.No))
        Assert.True(IO.Directory.Exists(folder & "\Son Eklenen 20 Evrak"))
        Assert.Single(MessageBoxes.Answer(Sub() W.Frm.Mn_DosyaClear.PerformClick(), DialogResult.Yes))
        Assert.False(IO.Directory.Exists(folder & "\Dosyadaki Tüm Evraklar"))
        Assert.False(IO.Directory.Exists(folder & "\Son Eklenen 20 Evrak"))
        Assert.True(IO.Directory.Exists(folder))
    End Sub

    <Fact>
    Public Sub ALawyerLinkedToAParty_IsSavedAndRemoved()
        W.SelectCase("100001")
        W.SelectParty("9001")
        ' The name is saved in upper case under tr-TR, so a lowercase i becomes a dotted İ. Only
        ' the start of vekil is checked, because more fields follow after the second <#>.
        W.Frm.Mn_TarafVekilSeç.PerformClick()
        Assert.True(W.Frm.Panel7.Visible)
        W.Frm.txtEkAd.Text = "Av. Deniz Ak"
        W.Frm.txtEkTC.Text = "66666666666"
        W.Frm.Button7.PerformClick()
        Assert.StartsWith("AV. DENİZ AK<#>66666666666<#>", W.Db("select vekil from Taraf where dosyaId='100001' and guncelKisiKurumNo='9001'"))
        W.SelectParty("9001")
        W.Frm.Mn_TarafVekilSeç.PerformClick()
        ' Button3 removes the link, leaving vekil empty or NULL, which Db returns as "" either
        ' way; it also hides the panel.
        W.Frm.Button3.PerformClick()
        Assert.Equal("", W.Db("select vekil from Taraf where dosyaId='100001' and guncelKisiKurumNo='9001'"))
        Assert.False(W.Frm.Panel7.Visible)
    End Sub

End Class
