Imports System.Drawing
Imports System.IO
Imports System.IO.Compression

''' <summary>
''' The letters, reports and forms of the case and party menus, run in this process through their
''' menu handlers on a MainFrm that its own Loading filled from a try database (within the trial,
''' user 12345678950, one case and one party). The Word and UDF hosts are the stand-ins of
''' stubs/registry (tests/run sets MONO_REGISTRY_PATH).
''' </summary>
Public Class DocumentTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates this class anew for each test, so every test gets its own folder, database and
    ''' MainFrm, and Dispose removes them.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "elreto-doc-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Documents are written under the user's name and sicil, then under the esasNo with its slash
    ''' replaced: 2024/123 becomes 2024-123.
    ''' </summary>
    Private ReadOnly CaseFolder As String = Path.Combine(Folder, "AYŞE YILMAZ (U-1234)", "2024-123")
    Private ReadOnly Frm As MainFrm

    Public Sub New()
        Dim today As String = Now.ToString("dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Dim imza As String
        ' A red block on white: the white is made transparent when the signature is placed.
        Using bmp As New Bitmap(40, 20), g As Graphics = Graphics.FromImage(bmp), ms As New MemoryStream
            g.Clear(Color.White)
            g.FillRectangle(Brushes.Red, 10, 5, 20, 10)
            bmp.Save(ms, Imaging.ImageFormat.Png)
            ' The PNG bytes become hex digits with BitConverter's dashes removed, which fits the
            ' X'...' blob literal of the TC insert.
            imza = BitConverter.ToString(ms.ToArray()).Replace("-", "")
        End Using
        Directory.CreateDirectory(Folder)
        File.WriteAllBytes(Path.Combine(Folder, "Elreto.db"), AppRun.SeedWith(
            "insert into kod (kod,ilkzaman,zaman) values ('384951','" & today & "','" & today & "')",
            "insert into TC (tcme,isim,sicil,adres,telefon,son,showalert,defaultdoc,imza) values ('12345678950','AYŞE YILMAZ','U-1234','Atatürk Cad. 5 Ankara','05551112233',1,0,'WORD',X'" & imza & "')",
            "insert into Dosya (tcme,dosyaId,esasNo,birimAdi,dosyaDurumu,gorevlendirmeTarihi,sorusturmaNo,sorusturmaBirim,suç,raporTarihi,raporSonuc,savcı) values ('12345678950','D1','2024/123','Ankara Cumhuriyet Başsavcılığı','AÇIK','01.02.2024 10:00:00','2024/5555','Ankara Cumhuriyet Başsavcılığı','Basit Yaralama','15.03.2024',3,'Mehmet Demir')",
            "insert into Taraf (tcme,dosyaId,guncelKisiKurumNo,tcNo,adi,soyadi,kisiKurumAdi,tarafSifati,baba,ana,doğumyeri,doğumtarihi,belgeadres,belgetelefon) values ('12345678950','D1','K1','11111111111','Ali','Kaya','Ali Kaya','Şüpheli','Veli','Ayşe','Ankara','01.01.1980','Kızılay Mah. Ankara','05321234567')"))
        File.WriteAllText(Path.Combine(Folder, "kvkk"), "YES")
        File.WriteAllText(Path.Combine(Folder, "nonew"), "")
        MainModule.AppPath = Folder
        Frm = New MainFrm
        ' Loading is called directly, without Show, inside MessageBoxes.Answer so that boxes shown
        ' while loading are answered.
        MessageBoxes.Answer(Sub() CallPrivate(Frm, "Loading"))
    End Sub

    ''' <summary>Runs a menu handler, choosing the output in BelgeMethodFrm with the given button (1 UDF, 2 Word, 3 TIF) and closing message boxes.</summary>
    Private Function Run(handler As String, sender As Object, Optional button As Integer = 0) As List(Of String)
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       ' With button 0 the filter passes no forms, so no button is
                                       ' clicked; every 200 ms each open BelgeMethodFrm otherwise
                                       ' gets its Button<n> clicked.
                                       For Each f As BelgeMethodFrm In Application.OpenForms.OfType(Of BelgeMethodFrm).Where(Function(x) button > 0).ToList()
                                           CType(f.Controls.Find("Button" & button, True)(0), Button).PerformClick()
                                       Next
                                   End Sub
            timer.Start()
            Return MessageBoxes.Answer(Sub() CallPrivate(Frm, handler, sender, EventArgs.Empty))
        End Using
    End Function

    Private Function Written(pattern As String) As String
        ' Each test has a fresh folder, so exactly one file should match the pattern; more or none
        ' fails here.
        Dim files As String() = Directory.GetFiles(CaseFolder, pattern)
        Assert.Single(files)
        Return files(0)
    End Function

    Private Shared Function Entry(file As String, name As String) As String
        ' The docx and udf outputs are zip archives, and the named entry is read as text.
        Using zip As ZipArchive = ZipFile.OpenRead(file), reader As New StreamReader(zip.GetEntry(name).Open())
            Return reader.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub Reports_FillTheTemplateForTheirOutcome()
        Run("Mn_DosyaOlumsuz_Click", Frm.Mn_DosyaOlumsuz)
        Dim xml As String = Entry(Written("rapor_Olumsuz *.docx"), "word/document.xml")
        For Each value In {"UZLAŞTIRMA RAPORU", "ANKARA CUMHURİYET BAŞSAVCILIĞI", "2024/5555", "ALİ KAYA (T.C. Kimlik No: 11111111111)", "UZLAŞMA GERÇEKLEŞMEDİ", "Mehmet Demir", "Cumhuriyet Savcısı"}
            Assert.Contains(value, xml)
        Next
        ' No "Ø" and no XML comment may remain in the filled template.
        Assert.DoesNotContain("Ø", xml)
        Assert.DoesNotContain("<!--", xml)

        ' Outcome index 6 produces the Bilgilendirme Tutanağı, which carries no T.C. number; no
        ' Olumlu report may be written for it.
        Frm.txtSonuç.SelectedIndex = 6
        Run("Mn_DosyaTeklifTutanak_Click", Frm.Mn_DosyaTeklifTutanak)
        xml = Entry(Written("rapor_Bilgilendirme_Tutanağı *.docx"), "word/document.xml")
        Assert.Contains("BİLGİLENDİRME TUTANAĞI", xml)
        Assert.DoesNotContain("(T.C. Kimlik No:", xml)
        Assert.Empty(Directory.GetFiles(CaseFolder, "rapor_Olumlu*"))
    End Sub

    <Fact>
    Public Sub Report_RefusedWithoutCrimeOrWithAnotherOutcome()
        ' Each refused report shows exactly one message. With the crime emptied, no case folder is
        ' created at all.
        Assert.Single(Run("Mn_DosyaTeklifRapor_Click", Frm.Mn_DosyaTeklifRapor))
        Frm.txtSuç.Text = ""
        Assert.Single(Run("Mn_DosyaOlumsuz_Click", Frm.Mn_DosyaOlumsuz))
        Assert.False(Directory.Exists(CaseFolder))
    End Sub

    <Fact>
    Public Sub PartyLetter_WritesUdfParagraphsAndSavesItsTifPage_WithOrWithoutASignature()
        Frm.Mn_TarafDavet.AccessibleDescription = "1"
        Run("Mn_TarafDavet_Click", Frm.Mn_TarafDavet, 1)
        Dim content As String = Entry(Written("davet Ali Kaya *.udf"), "content.xml")
        Assert.Contains("Sayın ALİ KAYA", content)
        Assert.Contains("ANKARA CUMHURİYET BAŞSAVCILIĞI Uzlaştırma Bürosu", content)
        Assert.Contains("ŞÜPHELİ konumunda", content)
        ' Splitting on "<paragraph" gives one more piece than there are paragraphs, so this
        ' requires more than 19 paragraphs.
        Assert.True(content.Split({"<paragraph"}, StringSplitOptions.None).Length > 20)

        ' With the stored signature, then for a user without one (TC.imza NULL): the middle of the
        ' signature's place is red, then the plain page.
        Dim middle As Point
        For Each red As Boolean In {True, False}
            Assert.Empty(Run("Mn_TarafDavet_Click", Frm.Mn_TarafDavet, 3))
            Dim preview As ImgFrm = Application.OpenForms.OfType(Of ImgFrm).Single()
            Assert.Single(preview.ImgPages)
            ' The seeded signature is 40 × 20 with its red block spanning 10–30 and 5–15, so the
            ' point (20, 10) from its left and top lies inside the red.
            If red Then middle = New Point(preview.ImzaBitmap(0).Left + 20, preview.ImzaBitmap(0).Top + 10)
            Dim saved As String = preview.CreateMultipageTIF(preview.TxtPath.Text)
            MessageBoxes.Answer(Sub() CallPrivate(preview, "BtnClose_Click", Nothing, Nothing))
            ' CreateMultipageTIF returns "" when the save succeeds.
            Assert.Equal("", saved)
            Dim tifFile As String = Written("davet Ali Kaya *.tif")
            Using tif As New Bitmap(tifFile)
                Assert.Equal(1190, tif.Width)
                ' Red has a green value near 0. With the signature removed for the second pass,
                ' the same point must not be red.
                Assert.Equal(red, tif.GetPixel(middle.X, middle.Y).G < 100)
            End Using
            File.Delete(tifFile)
            Using cmd As New System.Data.SQLite.SQLiteCommand("update TC set imza=NULL", MainModule.Connection)
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    <Fact>
    Public Sub Segbis_OkChecksTheDateAndVazgeçCancels()
        Dim tomorrow As String = Now.AddDays(1).ToString("dd.MM.yyyy", Globalization.CultureInfo.InvariantCulture)
        ' The invalid date must raise exactly one message and keep the panel open; the cancel that
        ' follows ends the first run without writing anything. The second run accepts tomorrow's
        ' date.
        Dim answers As New Queue(Of String)({"32.13.2026", "CANCEL", tomorrow})
        Using timer As New Timer With {.Interval = 300}
            ' Answers the date and time panel once InitSegbis has put its default date in it.
            AddHandler timer.Tick, Sub()
                                       If answers.Count = 0 OrElse Frm.TxtSegbisTarih.Text <> tomorrow Then Exit Sub
                                       Dim answer As String = answers.Dequeue()
                                       If answer = "CANCEL" Then CallPrivate(Frm, "BtnTarihSaatCANCEL_Click", Nothing, Nothing) : Exit Sub
                                       Frm.TxtSegbisTarih.Text = answer
                                       CallPrivate(Frm, "BtnTarihSaatOK_Click", Nothing, Nothing)
                                       ' Restoring the default date lets the next tick recognise
                                       ' the panel as ready for the next answer.
                                       Frm.TxtSegbisTarih.Text = tomorrow
                                   End Sub
            timer.Start()
            Frm.Mn_TarafSegbis.AccessibleDescription = "1"
            Assert.Single(Run("Mn_TarafSegbis_Click", Frm.Mn_TarafSegbis, 1))
            Assert.False(Directory.Exists(CaseFolder))
            Run("Mn_TarafSegbis_Click", Frm.Mn_TarafSegbis, 1)
        End Using
        Assert.Contains(tomorrow & " günü saat", Entry(Written("segbis Ali Kaya *.udf"), "content.xml"))
    End Sub

    <Fact>
    Public Sub CaseLetter_TeslimTutanagiCarriesTheAssignmentDateAndOutcome()
        ' Button 2 chooses Word. The date comes from gorevlendirmeTarihi without its time, and
        ' with the seeded raporSonuc of 3 the outcome reads OLUMSUZ.
        Run("Mn_DosyaTutanakTeslimTutanak_Click", Frm.Mn_DosyaTutanakTeslimTutanak, 2)
        Dim xml As String = Entry(Written("tutanakteslim *.docx"), "word/document.xml")
        Assert.Contains("2024/123 sayılı Uzlaştırma Dosyası için 01.02.2024 tarihinde", xml)
        Assert.Contains("OLUMSUZ", xml)
        Assert.DoesNotContain("TUTANAKTIR", xml)
        Assert.DoesNotContain("Ø", xml)
    End Sub

    <Fact>
    Public Sub TeklifFormu_FillsThePartyTable()
        Run("Mn_TarafForm_Click", Frm.Mn_TarafForm, 2)
        Dim xml As String = Entry(Written("teklif_formu Ali Kaya *.docx"), "word/document.xml")
        ' Party values appear in upper case, with parents joined as "father - mother" and
        ' birthplace and birth date as "place - date".
        For Each value In {"11111111111", "ALİ KAYA", "ŞÜPHELİ", "VELİ - AYŞE", "ANKARA - 01.01.1980", "BASİT YARALAMA", "suçunun", "Soruşturma No"}
            Assert.Contains(value, xml)
        Next
        Assert.DoesNotContain("Ø", xml)
    End Sub

    <Fact>
    Public Sub WordDocuments_KeepAnAmpersandInTheNameAsText()
        Using cmd As New System.Data.SQLite.SQLiteCommand("update Taraf set kisiKurumAdi='Ali & Kaya Ltd.'", MainModule.Connection)
            cmd.ExecuteNonQuery()
        End Using
        ' Both the stored row and the shown grid cell get the ampersand, so whichever one the
        ' documents read carries it.
        CType(GetPrivate(Frm, "TarafList"), TarafList).ListObject.Rows(0).Cells("kisiKurumAdi").Value = "Ali & Kaya Ltd."
        Run("Mn_TarafForm_Click", Frm.Mn_TarafForm, 2)
        Run("Mn_DosyaOlumsuz_Click", Frm.Mn_DosyaOlumsuz)
        For Each pattern In {"teklif_formu *.docx", "rapor_Olumsuz *.docx"}
            Dim xml As String = Entry(Written(pattern), "word/document.xml")
            ' Parse throws on malformed XML, so this line fails if the ampersand was written
            ' unescaped.
            System.Xml.Linq.XDocument.Parse(xml)
            Assert.Contains("ALİ &amp; KAYA LTD.", xml)
        Next
    End Sub

    <Fact>
    Public Sub MessageBoxEx_AsksAndGivesTheAnswer()
        Dim answer As DialogResult
        Using timer As New Timer With {.Interval = 300}
            AddHandler timer.Tick, Sub()
                                       ' The second button is "LIBRE" (No); Mono keeps its own captions.
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType.Name.Contains("MessageBox")).ToList()
                                           f.Controls.OfType(Of Button)()(1).PerformClick()
                                       Next
                                   End Sub
            timer.Start()
            ' The captions separated by '|' name the three answers, and clicking the second button
            ' must return No.
            answer = MessageBoxEx("WORD|LIBRE|Vazgeç", "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel)
        End Using
        Assert.Equal(DialogResult.No, answer)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Frm.Dispose()
        ' Closing the shared connection and clearing the pools releases Elreto.db so the folder
        ' can be deleted.
        MainModule.Connection.Close()
        System.Data.SQLite.SQLiteConnection.ClearAllPools()
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(Folder, True)
    End Sub

End Class
