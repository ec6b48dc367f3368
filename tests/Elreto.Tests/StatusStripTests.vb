Imports System.IO
Imports System.Reflection

''' <summary>The main window's status strip and keys: WhatsApp contacts, the KVKK notice, Esc.</summary>
Public Class StatusStripTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own folder under the temp directory, which the constructor makes AppPath.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "elreto-" & Guid.NewGuid.ToString("N"))
    ''' <summary>
    ''' Field initialisers run before the constructor body, so this keeps the AppPath from before it
    ''' is set to Folder. Dispose puts it back, with the current directory.
    ''' </summary>
    Private ReadOnly OldAppPath As String = AppPath
    Private ReadOnly OldDirectory As String = Environment.CurrentDirectory

    Public Sub New()
        Directory.CreateDirectory(Folder)
        AppPath = Folder
    End Sub

    <Fact>
    Public Sub WhatsAppContacts_StartTheirLinkWithThePrefilledText()
        Dim links As String() = {
            "https://api.whatsapp.com/send/?phone=905550000001&text=Destek sorumlusu AHMET YILMAZ, Elreto Uzlaştırmacı Yazılımı hakkında size yardımcı olabilir.&type=phone_number&app_absent=0",
            "https://api.whatsapp.com/send/?phone=905550000002&text=Yazılmcı MEHMET DEMİR, Elreto Uzlaştırmacı Yazılımı hakkında size yardımcı olabilir.&type=phone_number&app_absent=0",
            "https://api.whatsapp.com/send/?phone=905550000003&text=Pazarlama sorumlusu AYŞE KAYA, Elreto Uzlaştırmacı Yazılımı hakkında size yardımcı olabilir.&type=phone_number&app_absent=0"}
        ' Mono's Process.Start looks for what it is given as a program under the current directory,
        ' which the program sets to AppPath at its start: a script put where each expected link
        ' points writes down that it ran.
        Environment.CurrentDirectory = Folder
        For Each link As String In links
            ' Plain concatenation, so every '/' in the link becomes a folder level under Folder,
            ' and the script sits where the link string resolves as a relative program path.
            Dim target As String = Folder & "/" & link
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            ' The script appends $0, the path it was started by, to "opened" in the current
            ' directory (Folder). The final assert compares these lines with the expected paths,
            ' in order.
            File.WriteAllText(target, "#!/bin/sh" & vbLf & "echo ""$0"" >> opened" & vbLf)
            ' Without the executable bit the script could not be started as a program.
            Process.Start("chmod", "+x """ & target & """").WaitForExit()
        Next

        Dim opened As String = Path.Combine(Folder, "opened")
        Using frm As New MainFrm
            For Each item As ToolStripMenuItem In {frm.Mn_WhatsAppEvnelor, frm.Mn_WhatsAppMelrelio, frm.Mn_WhatsAppLorroza}
                ' The lines are counted before each click, so the wait ends once this click adds
                ' its line, or after ten seconds.
                Dim before As Integer = If(File.Exists(opened), File.ReadAllLines(opened).Length, 0)
                item.PerformClick()
                Dim until As Date = Now.AddSeconds(10)
                Do Until (File.Exists(opened) AndAlso File.ReadAllLines(opened).Length > before) Or Now > until
                    Threading.Thread.Sleep(100)
                Loop
            Next
        End Using
        ' The items are clicked in the same order as the links, so the lines must match them one
        ' by one.
        Assert.Equal(links.Select(Function(l) Folder & "/" & l), File.ReadAllLines(opened))
    End Sub

    <Fact>
    Public Sub KVKKFrm_WritesTheConsentKeepsItAndRemovesAFileWithout()
        Dim kvkk As String = Path.Combine(Folder, "kvkk")
        Using frm As New KVKKFrm With {.Tag = ""}
            frm.Show()
            Assert.Contains("AYDINLATMA METNİ", frm.RichTextBox1.Text)
            frm.CheckBox1.Checked = True
            frm.Button1.PerformClick()
        End Using
        ' After consent, the file starts with YES, carries the notice text itself, and KVKKOnay
        ' becomes true.
        Assert.StartsWith("YES", File.ReadAllText(kvkk))
        Assert.Contains("AYDINLATMA METNİ", File.ReadAllText(kvkk))
        Assert.True(KVKKOnay)

        ' Given consent shows locked and stays.
        Using frm As New KVKKFrm With {.Tag = ""}
            frm.Show()
            Assert.True(frm.CheckBox1.Checked)
            Assert.False(frm.CheckBox1.Enabled)
            frm.Button1.PerformClick()
        End Using
        Assert.StartsWith("YES", File.ReadAllText(kvkk))

        ' A file that holds no consent goes when the box is left unchecked.
        File.WriteAllText(kvkk, "")
        Using frm As New KVKKFrm With {.Tag = ""}
            frm.Show()
            frm.Button1.PerformClick()
        End Using
        Assert.False(File.Exists(kvkk))
        Assert.False(KVKKOnay)
    End Sub

    <Fact>
    Public Sub Escape_ClosesTheTipsAndEveryOpenPanel()
        File.WriteAllText(Path.Combine(Folder, "nonew"), "")
        ' Shown without the start-up (Loading, timers), which the first Activated runs. The form is
        ' left to Dispose: closing it ends the process.
        Dim frm As New MainFrm
        GetType(MainFrm).GetField("isFirstOpen", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(frm, True)
        frm.Show()
        ' ShowLessonViews makes every tip panel visible, which the first assert checks before
        ' Escape.
        CallPrivate(frm, "ShowLessonViews")
        ' TipPanel is private, so reflection reads the array of panels the form keeps.
        Dim tips As Panel() = GetType(MainFrm).GetField("TipPanel", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)
        Assert.All(tips, Sub(p) Assert.True(p.Visible))
        ' Seven panels are opened by hand, so Escape must hide each one, not only the tips.
        Dim panels As Control() = {frm.PanelTarihSaat, frm.RequestList, frm.Panel3, frm.PanelLisansYöntem, frm.PanelInput, frm.Panel7, frm.PanelAdresSeç}
        For Each p As Control In panels
            p.Visible = True
        Next

        ' OnKeyDown is called directly with Escape, so no real key event or focus is needed.
        CallPrivate(frm, "OnKeyDown", New KeyEventArgs(Keys.Escape))

        Assert.All(tips, Sub(p) Assert.False(p.Visible))
        Assert.All(panels, Sub(p) Assert.False(p.Visible))
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Restores both globals, so later tests in the same process don't run against the deleted
    ''' folder.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        AppPath = OldAppPath
        Environment.CurrentDirectory = OldDirectory
        Directory.Delete(Folder, True)
    End Sub

End Class
