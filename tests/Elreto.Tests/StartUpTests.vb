Imports System.IO

''' <summary>The start as Sub Main runs it: CheckDLL, MainFrm and its Loading, offline.</summary>
Public Class StartUpTests

    ''' <summary>
    ''' Uses the program's dd.MM.yyyy layout in the invariant culture, so the kod row's first use is
    ''' now and the trial is at its full 30 days.
    ''' </summary>
    Private Shared ReadOnly Today As String = Now.ToString("dd.MM.yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

    ''' <summary>A try database of an older schema: TC without the column defaultdoc.</summary>
    Private Shared Function Older() As Byte()
        ' SeedWith runs the statements in order. The last one drops defaultdoc after the rows are
        ' in, so the migration has to rebuild a table that already holds data, including an
        ' apostrophe and a NULL.
        Return AppRun.SeedWith(
            "insert into kod (kod,ilkzaman,zaman) values ('384951','" & Today & "','" & Today & "')",
            "insert into TC (tcme,isim,sicil,son,showalert) values ('12345678950','AYŞE YILMAZ','U-1234',1,0)",
            "insert into Savcılar (tcme,savcı) values ('12345678950','AHMET D''ANGELO'), ('12345678950',NULL)",
            "alter table TC drop column defaultdoc")
    End Function

    <Fact>
    Public Sub FirstRun_WritesTheSeedDatabase()
        Using app As New AppRun(Nothing)
            ' No database is given, so the program must write its own seed before its window
            ' appears.
            Assert.NotNull(app.WaitForWindow(AppRun.Title, 90))
            Assert.Equal("11", app.Query("select count(*) from sqlite_master where type='table' and name in ('TC','kod','Dosya','Taraf','Talep','Savcılar','ptt','Reddiyat','Ozet','Istatistik','Komisyon')"))
            ' All eleven tables exist but no kod row or user is seeded.
            Assert.Equal("0", app.Query("select (select count(*) from kod) + (select count(*) from TC)"))
            Assert.True(File.Exists(Path.Combine(app.Folder, "firstrun")))
        End Using
    End Sub

    <Fact>
    Public Sub Offline_WithoutKodRow_TellsTheUserAndCloses()
        Using app As New AppRun(AppRun.SeedWith())
            Dim message As String = app.WaitForWindow(AppRun.Title, 90)
            Assert.NotNull(message)
            ' Answering the message with Enter must let the process end within a minute with exit
            ' code 0.
            app.PressEnter(message)
            Assert.True(app.Program.WaitForExit(60000))
            Assert.Equal(0, app.Program.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub CheckDataBase_MigratesAnOlderDatabaseKeepingItsRows()
        Using app As New AppRun(Older(), "kvkk", "nonew")
            ' Polls every two seconds for up to twenty minutes for the backup file, which appears
            ' once Elreto.db is moved aside. The loop also stops if the program exits.
            Dim until As Date = Now.AddMinutes(20)
            Do Until File.Exists(Path.Combine(app.Folder, "Elreto_Eski_Sürüm.db")) Or Now > until Or app.Program.HasExited
                Threading.Thread.Sleep(2000)
            Loop
            ' Leaves the migration time to finish after the backup appears, before the new
            ' database is queried.
            Threading.Thread.Sleep(3000)
            Assert.Equal("1", app.Query("select count(*) from pragma_table_info('TC') where name='defaultdoc'"))
            Assert.Equal("AYŞE YILMAZ", app.Query("select isim from TC where tcme='12345678950'"))
            Assert.Equal("384951", app.Query("select kod from kod"))
            ' Text goes over as it is: an apostrophe stays, and so does a NULL.
            Assert.Equal("AHMET D'ANGELO", app.Query("select savcı from Savcılar where savcı like '%''%'"))
            Assert.Equal("1", app.Query("select count(*) from Savcılar where savcı is null"))
        End Using
    End Sub

    <Fact>
    Public Sub CheckDataBase_WhenTheOlderFileCannotBeMovedAside_GoesOnWithTheDatabase()
        Using app As New AppRun(Older(), "kvkk", "nonew")
            ' A folder under the backup's name makes the move of Elreto.db fail.
            Directory.CreateDirectory(Path.Combine(app.Folder, "Elreto_Eski_Sürüm.db"))
            ' The failed move raises a message under the program's title, and up to 1200 seconds
            ' are allowed for it.
            Dim message As String = app.WaitForWindow(AppRun.Title, 1200)
            Assert.NotNull(message)
            app.PressEnter(message)
            ' After Enter, the main window's title with the version and 30 trial days shows that
            ' the start went on with the database left in place.
            Assert.NotNull(app.WaitForWindow(AppRun.Title & "... (Sürüm: 1.0.0.0) Deneme kullanımı için 30 gün kaldı.", 120))
        End Using
    End Sub

End Class
