Imports System.Data.SQLite
Imports System.Drawing
Imports System.IO

''' <summary>
''' The user's own details: signature editor, Bilgilerim, the case sheet, choosing the user. In
''' process through the main window's default instance, never shown (closing it ends the process),
''' on a try database that Connection points at; the reminder at the start in the built program.
''' </summary>
Public Class UserDetailsTests
    Implements IDisposable

    ''' <summary>
    ''' Uses the timestamp layout the program reads, in the invariant culture, so the kod row's
    ''' times are today.
    ''' </summary>
    Private Shared ReadOnly Today As String = Now.ToString("dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    Private ReadOnly DbFile As String = Path.GetTempFileName()
    ''' <summary>
    ''' All tests in the class share this one form. A test that changes its lists or check box must
    ''' put them back, as the user-choice test does in its Finally.
    ''' </summary>
    Private ReadOnly Main As MainFrm = Global.Elreto.My.MyProject.Forms.MainFrm

    Public Sub New()
        ' Two users are seeded. The selected first user has a case with one party, whose address
        ' joins its kind and text with '<#>'. The second user has an address, a phone and a case
        ' of its own, used when the choice changes.
        File.WriteAllBytes(DbFile, AppRun.SeedWith(
            "insert into kod (kod,ilkzaman,zaman) values ('384951','" & Today & "','" & Today & "')",
            "insert into TC (tcme,isim,sicil,son) values ('12345678950','AYŞE YILMAZ','U-1234',1)",
            "insert into TC (tcme,isim,sicil,adres,telefon) values ('10000000146','MEHMET KARA','U-5678','Atatürk Cad. No 5 Ankara','532 111 2233')",
            "insert into Dosya (tcme,dosyaId,esasNo,sorusturmaBirim,sorusturmaNo,gorevlendirmeTarihi,suç,notlar) values ('12345678950','111-0','2024/15 UZL','ANKARA CBS','2024/999','01.03.2024 10:00:00','Basit yaralama','Taraflar arandi.')",
            "insert into Taraf (tcme,dosyaId,guncelKisiKurumNo,tcNo,kisiKurumAdi,tarafSifati,telefon,adres) values ('12345678950','111-0','5001','10000000078','ZEYNEP CELIK','Musteki','05059998877','Ev<#>KIZILAY MAH. 5. SOK. NO 3')",
            "insert into Dosya (tcme,dosyaId,esasNo,gorevlendirmeTarihi) values ('10000000146','222-0','2024/88 UZL','05.03.2024 10:00:00')"))
        ' The program's global Connection points at the temp copy, so the form's handlers read and
        ' write it.
        Connection = New SQLiteConnection("Data Source=" & DbFile & ";Version=3;")
        Connection.Open()
        ' Selects the first user for the handlers that go by txtTC.
        Main.txtTC.Text = "12345678950"
    End Sub

    ''' <summary>
    ''' Returns the first column of the first row, so each query here asks for a single value.
    ''' </summary>
    Private Function Query(sql As String) As Object
        Using cmd As New SQLiteCommand(sql, Connection)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Save must show exactly one message box, under the application's caption. The user's imza is
    ''' then read back as bytes.
    ''' </summary>
    Private Function ImzaAfterSave(frm As ImzaFrm) As Byte()
        Assert.Equal({"Elreto Uzlaştırmacı Uygulaması"}, MessageBoxes.Answer(Sub() frm.BtnSave.PerformClick()))
        Return Query("select imza from TC where tcme='12345678950'")
    End Function

    <Fact>
    Public Sub Imza_SizeAndSave_StoresTheBitmapInTC()
        ' BtnSetUp fits the image to a width of 200, keeping its proportion: 400×150 becomes
        ' 200×75, the size the saved image must have.
        Using frm As New ImzaFrm With {.iClone = New Bitmap(400, 150)}
            frm.Show()
            frm.BtnSetUp.PerformClick()
            Dim bytes As Byte() = ImzaAfterSave(frm)
            ' The bytes start with "BM", and the 32-bit size at offset 2 equals the array length,
            ' so a whole BMP file is stored.
            Assert.Equal("BM", System.Text.Encoding.ASCII.GetString(bytes, 0, 2))
            Assert.Equal(BitConverter.ToInt32(bytes, 2), bytes.Length)
            Using saved As Image = Image.FromStream(New MemoryStream(bytes))
                Assert.Equal(New Size(200, 75), saved.Size)
            End Using
            ' The main window's signature box takes the new image too.
            Assert.Equal(200, Main.Imzam.Image.Width)
        End Using
    End Sub

    <Fact>
    Public Sub Imza_SaveRightAfterUndo_StoresTheSignatureNotAnEmptyValue()
        Using frm As New ImzaFrm With {.iClone = New Bitmap(400, 150)}
            frm.Show()
            frm.BtnSetUp.PerformClick()
            ' The second sizing leaves the width at 200. Undo steps back to the first 200-wide
            ' result, which Save must store rather than an empty value.
            frm.BtnSetUp.PerformClick()
            frm.BtnUndo.PerformClick()
            Using saved As Image = Image.FromStream(New MemoryStream(ImzaAfterSave(frm)))
                Assert.Equal(200, saved.Width)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub Imza_DraggingWithTheHand_PansByTheDistanceMoved()
        ' A bitmap much larger than the view, so there is room to pan.
        Using frm As New ImzaFrm With {.iClone = New Bitmap(2000, 1000)}
            frm.Show()
            frm.BtnToolGeneral.PerformClick()
            frm.Imzam.Refresh()
            ' SizeX, a private field, is read before the drag and compared after it.
            Dim left As Integer = GetPrivate(frm, "SizeX")
            ' Press at x 500, then two moves of 10 to the left. SizeX must fall by 20. Counting
            ' each move from the press point (10, then 20) would give 30.
            CallPrivate(frm, "Imzam_MouseDown", frm.Imzam, New MouseEventArgs(MouseButtons.Left, 1, 500, 300, 0))
            CallPrivate(frm, "Imzam_MouseMove", frm.Imzam, New MouseEventArgs(MouseButtons.Left, 0, 490, 300, 0))
            CallPrivate(frm, "Imzam_MouseMove", frm.Imzam, New MouseEventArgs(MouseButtons.Left, 0, 480, 300, 0))
            Assert.Equal(left - 20, GetPrivate(frm, "SizeX"))
        End Using
    End Sub

    <Fact>
    Public Sub Imza_UndoAfterANewEdit_GoesBackToTheStateBeforeIt()
        Using frm As New ImzaFrm With {.iClone = New Bitmap(400, 150)}
            frm.Show()
            ' Heights: 150 becomes 75, then 200 becomes 100, and Undo gives 75 back. Then 300
            ' becomes 150, and Undo must give 75 again, the state left after the first undo, not
            ' the 100 that was undone.
            frm.BtnSetUp.PerformClick()
            frm.iClone = New Bitmap(400, 200)
            frm.BtnSetUp.PerformClick()
            frm.BtnUndo.PerformClick()
            frm.iClone = New Bitmap(400, 300)
            frm.BtnSetUp.PerformClick()
            frm.BtnUndo.PerformClick()
            Assert.Equal(75, frm.iClone.Height)
        End Using
    End Sub

    <Fact>
    Public Sub Imza_CancellingTheFileDialog_KeepsTheImageAndItsHistory()
        Using frm As New ImzaFrm With {.iClone = New Bitmap(400, 150)}
            frm.Show()
            frm.BtnSetUp.PerformClick()
            frm.BtnSetUp.PerformClick()
            ' Dismiss presses the file dialog's CancelButton. Neither the 200-wide image nor the
            ' Undo history may change.
            MessageBoxes.Dismiss(Sub() frm.BtnChooseFile.PerformClick())
            Assert.Equal(200, frm.iClone.Width)
            Assert.True(frm.BtnUndo.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Bilgilerim_ShowsAddressAndPhone_AndLeavingEachBoxSavesIt()
        ' These globals are what the click fills the two boxes with.
        Adresim = "Kızılay Mah. No 9" : Telefonum = "532 123 4567"
        CallPrivate(Main, "BtnBilgilerim_Click", Nothing, EventArgs.Empty)
        Assert.Equal("Kızılay Mah. No 9", Main.TxtAdresim.Text)
        Assert.Equal("532 123 4567", Main.TxtTelefonum.Text)
        ' Losing focus saves each box in a normal form. Each word of the address is capitalised,
        ' and the ten-digit phone is grouped 3-3-4: 5051112233 becomes 505 111 2233.
        Main.TxtAdresim.Text = "bahçe sok. no 3"
        CallPrivate(Main, "TxtAdresim_LostFocus", Nothing, EventArgs.Empty)
        Main.TxtTelefonum.Text = "5051112233"
        CallPrivate(Main, "TxtTelefonum_LostFocus", Nothing, EventArgs.Empty)
        Assert.Equal("Bahçe Sok. No 3", Query("select adres from TC where tcme='12345678950'"))
        Assert.Equal("505 111 2233", Query("select telefon from TC where tcme='12345678950'"))
    End Sub

    <Fact>
    Public Sub PrintBilgi_PrintsTheCaseSheetOnTheDefaultPrinter()
        ' The default printer is expected to write PDF files into a PDF folder in the user's home.
        ' Files already there are left out, so only this print counts.
        Dim printed As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        Directory.CreateDirectory(printed)
        Dim before As String() = Directory.GetFiles(printed)
        Isim = "AYŞE YILMAZ" : Sicil = "U-1234"
        CallPrivate(Main, "AddDosyaData", "12345678950")
        ' Accept presses the dialog's AcceptButton. The only dialog seen must be captioned
        ' "Print".
        Assert.Equal({"Print"}, MessageBoxes.Accept(Sub() CallPrivate(Main, "Mn_DosyaBilgi_Click", Nothing, EventArgs.Empty)))
        Dim page As String = Nothing
        Dim until As Date = Now.AddSeconds(60)
        ' Polls twice a second, for up to a minute, for the new file.
        Do While page Is Nothing And Now < until
            Threading.Thread.Sleep(500)
            page = Directory.GetFiles(printed).Except(before).FirstOrDefault
        Loop
        Assert.NotNull(page)
        Threading.Thread.Sleep(1000)
        ' With -layout, pdftotext keeps labels and values on one line, so the patterns can allow
        ' runs of spaces between them. "-" sends the text to standard output.
        Using p As Process = Process.Start(New ProcessStartInfo("pdftotext", "-layout """ & page & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim text As String = p.StandardOutput.ReadToEnd()
            Assert.Matches("NO +: 2024/15 UZL", text)
            Assert.Matches("MA +: ANKARA CBS - 2024/999", text)
            Assert.Contains("ZEYNEP CELIK (10000000078) - Musteki", text)
            ' The party's phone 05059998877 prints as 505 999 8877, without the leading zero, and
            ' "<#>" in the address prints as " = ".
            Assert.Matches("505 999 8877 +Ev = KIZILAY MAH. 5. SOK. NO 3", text)
            Assert.Contains("Taraflar arandi.", text)
        End Using
        File.Delete(page)
    End Sub

    <Fact>
    Public Sub ChoosingAnotherUser_LoadsTheirCasesNameSignatureAddressAndRememberedPassword()
        ' The password is encrypted with the same Encrypt call and key the program uses, so the
        ' form can show it back in plain text.
        Dim eparola As String = MainFrm.Encrypt("gizli1", "23032010")
        Using ms As New MemoryStream, imza As New Bitmap(200, 60)
            imza.Save(ms, Imaging.ImageFormat.Bmp)
            Using cmd As New SQLiteCommand("update TC set imza=@imza, hatırla=1, eparola=@eparola where tcme='10000000146'", Connection)
                cmd.Parameters.AddWithValue("@imza", ms.ToArray())
                cmd.Parameters.AddWithValue("@eparola", eparola)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        ' A 75-high image first, so a height of 60 afterwards proves the chosen user's signature
        ' was loaded.
        Main.Imzam.Image = New Bitmap(200, 75)
        Main.txtTC.Items.AddRange({"12345678950", "10000000146"})
        Main.txtKim.Items.AddRange({"AYŞE YILMAZ", "MEHMET KARA"})
        Try
            ' Changing the selection alone must load the user's name with sicil, address, phone,
            ' signature, remembered password and case list.
            Main.txtTC.SelectedIndex = 1
            Assert.Equal("MEHMET KARA (U-5678)", Main.lblIsim.Text)
            Assert.Equal("Atatürk Cad. No 5 Ankara", Main.TxtAdresim.Text)
            Assert.Equal("532 111 2233", Main.TxtTelefonum.Text)
            Assert.Equal(60, Main.Imzam.Image.Height)
            ' Hatırla follows the chosen user, as at the start, and the stored password stays.
            Assert.Equal("gizli1", Main.txtPass.Text)
            Assert.Equal(CheckState.Checked, Main.chkHatırla.CheckState)
            Assert.Equal(eparola, Query("select eparola from TC where tcme='10000000146'"))
            ' get_DosyaList is the getter of a private property, called as a method.
            Dim cases As DosyaList = CallPrivate(Main, "get_DosyaList")
            Assert.Equal(1, cases.ListObject.Rows.Count)
            ' Only the second user's case is listed, not the first user's.
            Assert.Equal("2024/88 UZL", cases.ListObject.Rows(0).Cells("esasNo").Value)
        Finally
            ' Restores the shared form, so other tests start with empty lists and an unchecked
            ' box.
            Main.txtTC.Items.Clear() : Main.txtKim.Items.Clear() : Main.chkHatırla.Checked = False
        End Try
    End Sub

    <Fact>
    Public Sub Hatirla_StoresTheEncryptedPortalPasswordAndClearsIt()
        Main.txtPass.Text = "parola1"
        ' Checking the box writes at once: eparola holds the password in encrypted form, and
        ' hatırla becomes true.
        Main.chkHatırla.Checked = True
        Assert.NotEqual("", Query("select eparola from TC where tcme='12345678950'"))
        Assert.NotEqual("parola1", Query("select eparola from TC where tcme='12345678950'"))
        Assert.Equal(True, Query("select hatırla from TC where tcme='12345678950'"))
        ' Unchecking empties eparola and sets hatırla false.
        Main.chkHatırla.Checked = False
        Assert.Equal("", Query("select eparola from TC where tcme='12345678950'"))
        Assert.Equal(False, Query("select hatırla from TC where tcme='12345678950'"))
    End Sub

    <Fact>
    Public Sub Start_AsksForMissingDetails_AndYesPutsTheCursorInTheAddress()
        ' This user has a phone but no address, so the built program asks for the missing detail
        ' at the start.
        Dim db As Byte() = AppRun.SeedWith(
            "insert into kod (kod,ilkzaman,zaman) values ('384951','" & Today & "','" & Today & "')",
            "insert into TC (tcme,isim,sicil,telefon,son) values ('12345678950','AYŞE YILMAZ','U-1234','532 123 4567',1)")
        Using app As New AppRun(db, "kvkk", "nonew")
            Dim question As String = app.WaitForWindow(AppRun.Title, 90)
            Assert.NotNull(question)
            ' Enter answers Yes. After a pause for the cursor to reach the address box, the typed
            ' text and Tab leave the box, which saves it.
            app.PressEnter(question)
            Threading.Thread.Sleep(2000)
            app.TypeAndTab("Blok7")
            Dim until As Date = Now.AddSeconds(20)
            ' Polls for up to 20 seconds until the address is written.
            Do Until app.Query("select adres from TC") <> "" Or Now > until
                Threading.Thread.Sleep(500)
            Loop
            Assert.Equal("Blok7", app.Query("select adres from TC"))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing the connection and clearing the pools frees the temp file, so it can be deleted.
        Connection.Close()
        SQLiteConnection.ClearAllPools()
        File.Delete(DbFile)
    End Sub
End Class
