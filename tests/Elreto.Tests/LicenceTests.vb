Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Reflection

''' <summary>
''' The licence and trial check (InitLisansDurum, CheckLisansAlarm), the licence panel's key box and
''' the central server's client, in the test process on a try database with a kod row. The central
''' server can't be reached here.
''' </summary>
Public Class LicenceTests
    Implements IDisposable

    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "elreto-" & Guid.NewGuid.ToString("N"))
    Private Frm As MainFrm

    Public Sub New()
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Path.Combine(Folder, "nonew"), "YES")
        AppPath = Folder
        Kodum = ""
        LisansAlarm = 0
        bCancel = False
        bCancelLoad = False
    End Sub

    ''' <summary>
    ''' A main window whose start-up counts as done (Shown runs it once), with InitLisansDurum run
    ''' under this culture on a try database whose kod row was first used daysAgo days ago (and
    ''' licensed licenceDaysAgo days ago, if given). Returns the captions of the message boxes it showed.
    ''' </summary>
    Private Function StartLicence(daysAgo As Integer, culture As String, Optional licenceDaysAgo As Integer = -1) As List(Of String)
        Dim first As String = Now.AddDays(-daysAgo).ToString("dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture)
        Dim licence As String = If(licenceDaysAgo < 0, "0,''", "1,'" & Now.AddDays(-licenceDaysAgo).ToString("dd.MM.yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "'")
        File.WriteAllBytes(Path.Combine(Folder, "Elreto.db"), AppRun.SeedWith(
            "insert into kod (kod,ilkzaman,zaman,lisans,lisanszaman) values ('384951','" & first & "','" & first & "'," & licence & ")",
            "insert into TC (tcme,isim,sicil,son,showalert) values ('12345678950','AYŞE YILMAZ','U-1234',1,0)"))
        Connection = New SQLiteConnection("Data Source=" & Path.Combine(Folder, "Elreto.db") & ";Version=3;")
        Connection.Open()
        Frm = New MainFrm
        GetType(MainFrm).GetField("isFirstOpen", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(Frm, True)
        Dim before As CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo(culture)
        Try
            Return MessageBoxes.Answer(Sub() CallPrivate(Frm, "InitLisansDurum"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = before
        End Try
    End Function

    <Theory>
    <InlineData("", 30, False)>
    <InlineData("", 31, True)>
    <InlineData("tr-TR", 30, False)>
    <InlineData("tr-TR", 31, True)>
    Public Sub Trial_EndsAfter30DaysUnderTheInvariantAndTheTurkishCulture(culture As String, daysAgo As Integer, over As Boolean)
        Dim shown As List(Of String) = StartLicence(daysAgo, culture)
        If over Then
            Assert.Equal(30, LisansAlarm)
            Assert.Single(shown)
            Assert.True(Frm.PanelLisansYöntem.Visible)
        Else
            Assert.Equal(0, LisansAlarm)
            Assert.Empty(shown)
            Assert.EndsWith(" Deneme kullanımı için 0 gün kaldı.", Frm.Text)
        End If
    End Sub

    <Fact>
    Public Sub TrialOver_StopsAReportAndOpensTheLicencePanelAgain()
        StartLicence(45, "tr-TR")
        Frm.BtnAnahtarCancel.PerformClick()
        Assert.False(Frm.PanelLisansYöntem.Visible)
        Dim shown As List(Of String) = MessageBoxes.Answer(Sub() CallPrivate(Frm, "Mn_TamEdimli_Click", Nothing, Nothing))
        Assert.Single(shown)
        Assert.True(Frm.PanelLisansYöntem.Visible)
        Assert.Equal("(Satın Al)", Frm.LblLisans.Text)
    End Sub

    <Fact>
    Public Sub LicenceYearOver_TellsWhyAndOpensTheLicencePanel()
        Dim shown As List(Of String) = StartLicence(420, "", 400)
        Assert.Equal(365, LisansAlarm)
        Assert.Single(shown)
        Assert.True(Frm.PanelLisansYöntem.Visible)
        Assert.Equal("0", Convert.ToString(New SQLiteCommand("select lisans from kod", Connection).ExecuteScalar()))
    End Sub

    <Fact>
    Public Sub KeyBox_TakesDigitsOnlyAndRefusesWrongKeys()
        Frm = New MainFrm
        Kodum = "384951"
        Dim letter As New KeyPressEventArgs("a"c), digit As New KeyPressEventArgs("7"c)
        CallPrivate(Frm, "TxtLisansAnahtar_KeyPress", Frm.TxtLisansAnahtar, letter)
        CallPrivate(Frm, "TxtLisansAnahtar_KeyPress", Frm.TxtLisansAnahtar, digit)
        Assert.Equal(ChrW(0), letter.KeyChar)
        Assert.Equal("7"c, digit.KeyChar)
        ' A key is 100000 or more and, for this code, less than the code: 000000 and the code are wrong.
        For Each key As String In {"", "38495", "000000", "384951"}
            Assert.False(CallPrivate(Frm, "CheckAnahtar", key), key)
        Next
        Frm.TxtLisansAnahtar.Text = "384951"
        Assert.Equal("(ANAHTAR YANLIŞ)", Frm.Label28.Text)
        Assert.False(Frm.BtnAnahtar.Enabled)
    End Sub

    <Fact>
    Public Sub CentralServer_Unreachable_GivesStatusFalseAndTheErrorText()
        Dim watch As Stopwatch = Stopwatch.StartNew
        Dim result As RESULTAREO = GetResultFromElreto("get", "select CONVERT(varchar,GETDATE(),104)+' '+CONVERT(varchar,GETDATE(),108) as buzaman", "csv", False)
        Assert.False(result.Status)
        Assert.Equal(0, result.RowNumber)
        Assert.NotEqual("", result.ErrDescription.Trim)
        Assert.True(watch.Elapsed.TotalSeconds < mTimeOut, watch.Elapsed.ToString)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposed, never closed: MainFrm_FormClosing ends the process.
        If Frm IsNot Nothing Then Frm.Dispose()
        If Connection IsNot Nothing Then Connection.Close() : Connection = Nothing
        SQLiteConnection.ClearAllPools()
        Kodum = ""
        LisansAlarm = 0
        Environment.CurrentDirectory = Path.GetTempPath()
        Directory.Delete(Folder, True)
    End Sub

End Class
