Imports System.Data.SQLite
Imports System.IO

''' <summary>
''' The parts of the portal jobs that run without the browser: the update queue and the list of
''' incoming cases. Offline, as here, every portal call stops at its guard.
''' </summary>
Public Class PortalJobsTests

    <Fact>
    Public Sub Queue_RunsItsHeadItem_AndAnUnfinishedCaseListLeavesTheCasesOpen()
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(file, AppRun.SeedWith("insert into Dosya (tcme,dosyaId,esasNo,dosyaDurumu) values ('12345678950','101','2024/15','AÇIK')"))
        Connection = New SQLiteConnection("Data Source=" & file & ";Version=3;")
        Connection.Open()
        Try
            Dim frm As New MainFrm
            ' ProcessAdd queues a job whose text names the case-list update, with the user number
            ' after a dash. The tick below takes the job from the head of ProcessList.
            CallPrivate(frm, "ProcessAdd", "Dosya Listesi Güncelleniyor-12345678950")
            ' Offline, the job stops at its guard. The queue must still end empty, and the open
            ' case must keep AÇIK, because an unfinished case list does not mark any case closed.
            CallPrivate(frm, "TimerProcess_Tick", Nothing, EventArgs.Empty)
            Assert.Equal(0, frm.ProcessList.Items.Count)
            Using cmd As New SQLiteCommand("select dosyaDurumu from Dosya where dosyaId='101'", Connection)
                Assert.Equal("AÇIK", cmd.ExecuteScalar())
            End Using
        Finally
            ' Closing the connection and clearing the pools frees the pooled handle, so the temp
            ' file can be deleted.
            Connection.Close()
            Connection = Nothing
            SQLiteConnection.ClearAllPools()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub GelenIsler_ListsTheIncomingCasesWithTheirRetAndKabulButtons()
        Dim frm As New MainFrm
        frm.BtnGelen.Text = "Gelen İşler (1)"
        ' The button keeps one incoming case as fields joined by '='. The click turns them into
        ' one label, whose AccessibleDescription joins the fourth, second and third fields with
        ' '^' (101, 3312, 2024/15).
        frm.BtnGelen.AccessibleDescription = "0=3312=2024/15=101=ANKARA CBS UZLAŞTIRMA BÜROSU=05.03.2024 10:20:00"
        CallPrivate(frm, "BtnGelen_Click", frm.BtnGelen, EventArgs.Empty)
        Dim row As Label = frm.PanelGelen.Controls.OfType(Of Label).Single()
        Assert.Contains("ANKARA CBS UZLAŞTIRMA BÜROSU", row.Text)
        Assert.Contains("2024/15", row.Text)
        Assert.Equal("101^3312^2024/15", row.AccessibleDescription)
        Assert.Equal({"Ret", "Kabul"}, frm.PanelGelen.Controls.OfType(Of Button).Select(Function(b) b.Text).ToArray())
    End Sub

    <Fact>
    Public Sub PortalLists_KeepEachValueUnderItsHeader_WhenTheFirstFieldIsEmptyOrMissing()
        ' Three objects: dosyaId empty, dosyaId missing, and dosyaId a number. Each row must still
        ' hold one '~', so dosyaNo stays in the second column, and 102 is written without quotes.
        Dim rows As String = JSonToCSV("[{""dosyaId"":"""",""dosyaNo"":""2024/15""},{""dosyaNo"":""2024/16""},{""dosyaId"":102,""dosyaNo"":""2024/17""}]", "~")
        Assert.Equal("dosyaId~dosyaNo" & vbCrLf & "~2024/15" & vbCrLf & "~2024/16" & vbCrLf & "102~2024/17", rows)
    End Sub

End Class
