' Loads the Dosya rows for one tcme value into DosyaList, summarizes them in the status bar, and
' loads the Taraf rows for one dosyaId into TarafList. AddDosyaData first deletes extra rows that
' share an esasNo, then refills DataSetDosya and rebinds the list. It then calls GetIstatistik to
' recount, restores the earlier selection and fires the selection handler itself. AddTarafData
' binds Taraf rows sorted by name and selects the first one. Both loaders stop the timers and
' freeze their list while they work, and On Error Resume Next lets them run on past any failing
' step.
Imports System.Reflection

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks every bound grid row, counting open versus other rows and tallying raporSonuc values,
    ''' then writes the totals to StatusLabel1.
    ''' </summary>
    Private Sub GetIstatistik()
        On Error Resume Next

        AçıkDosya = 0
        KapalıDosya = 0
        dSonuç0 = 0
        dSonuç1 = 0
        dSonuç2 = 0
        dSonuç3 = 0
        dSonuç4 = 0
        dSonuç5 = 0
        dSonuç6 = 0

        Dim st As Object

        For Each Row In DosyaList.ListObject.Rows
            Application.DoEvents()

            st = UCase(Row.cells("dosyaDurumu").value)

            ' Only a value that reads exactly "AÇIK" after upper-casing and trimming counts as
            ' open; any other value, including an empty one, goes to KapalıDosya.
            If st.ToString.Trim = "AÇIK" Then
                AçıkDosya += 1
            Else
                KapalıDosya += 1
            End If

            ' A null raporSonuc is treated as 0, and every value outside 1 to 6 falls to dSonuç0,
            ' so both 0 and 7 increment dSonuç0.
            Select Case If(IsDBNull(Row.Cells("raporSonuc").Value), 0, Row.Cells("raporSonuc").Value)
                Case 1
                    dSonuç1 += 1
                Case 2
                    dSonuç2 += 1
                Case 3
                    dSonuç3 += 1
                Case 4
                    dSonuç4 += 1
                Case 5
                    dSonuç5 += 1
                Case 6
                    dSonuç6 += 1
                Case Else
                    dSonuç0 += 1
            End Select
        Next

        StatusLabel1.ForeColor = Color.DarkGreen
        ' The total comes from DataSetDosya rather than from the loop, so this must run after the
        ' data set is filled.
        StatusLabel1.Text = DataSetDosya.Tables(0).Rows.Count.ToString & " Dosya. " &
            "(Açık: " & AçıkDosya.ToString &
            ", [Olumlu: " & dSonuç1.ToString.Trim &
            ", Olumsuz: " & dSonuç2.ToString.Trim &
            ", Kısmi: " & dSonuç3.ToString.Trim &
            ", Teklif Olumsuz: " & dSonuç4.ToString.Trim &
            ", Belirsiz: " & dSonuç0.ToString.Trim & "])"
    End Sub

    Private Sub AddDosyaData(gTC As String)
        On Error Resume Next

        ' Returns without touching either list when the connection is not open.
        If Connection.State <> Data.ConnectionState.Open Then Exit Sub

        ' The value StopTimers returns is kept in st and handed back to StartTimers at the end.
        Dim st As Object = StopTimers() : Dim gSQLText As String
        Dim duplicatesQuery As New SQLite.SQLiteCommand
        duplicatesQuery.Connection = Connection
        duplicatesQuery.CommandType = CommandType.Text
        ' Finds each esasNo stored more than once; SQLite returns one dosyaId from each such
        ' group.
        duplicatesQuery.CommandText = "SELECT esasNo, dosyaId FROM Dosya GROUP BY esasNo HAVING COUNT(esasNo) > 1 ORDER BY esasNo"
        Dim dr = duplicatesQuery.ExecuteReader
        If dr.HasRows Then
            gSQLText = ""
            Do While dr.Read
                Dim esasNo As String = dr("esasNo").ToString.Trim
                Dim _dosyaId As String = dr("dosyaId").ToString.Trim
                If esasNo <> "" And _dosyaId <> "" Then
                    Dim v As Object = False
                    ' Any non-digit character skips the pair, so "120" is kept and "12a" is not.
                    For i = 1 To Len(_dosyaId)
                        If Mid(_dosyaId, i, 1) <> "0" And Mid(_dosyaId, i, 1) <> "1" And Mid(_dosyaId, i, 1) <> "2" And Mid(_dosyaId, i, 1) <> "3" And Mid(_dosyaId, i, 1) <> "4" And Mid(_dosyaId, i, 1) <> "5" And Mid(_dosyaId, i, 1) <> "6" And Mid(_dosyaId, i, 1) <> "7" And Mid(_dosyaId, i, 1) <> "8" And Mid(_dosyaId, i, 1) <> "9" Then
                            v = True
                            Exit For
                        End If
                    Next
                    If v = False Then
                        ' Matching pairs are joined with " or ". Quotes in esasNo are doubled, and
                        ' dosyaId is inserted as it stands because it holds only digits.
                        gSQLText &= IIf(gSQLText.Trim <> "", " or ", "") & "(esasNo='" & Replace(esasNo, "'", "''") & "' and dosyaId='" & _dosyaId & "')"
                    End If
                End If
            Loop : dr.Close() : dr = Nothing : Dim n As Object = 0
            Dim deleteCommandx As New SQLite.SQLiteCommand
            deleteCommandx.Connection = Connection
            deleteCommandx.CommandType = CommandType.Text
            deleteCommandx.CommandText = "delete from Dosya where " & gSQLText
            n = deleteCommandx.ExecuteNonQuery
        Else
            dr.Close()
        End If

        FreezeWindow(DosyaList.Handle, True) : StatusLabel1.Text = "Dosya yok..."

        ' The Taraf list is emptied because it belongs to the previous Dosya selection.
        TarafList.ListObject.DataSource = Nothing : TarafList.Rows = 0
        Dim _listObjectRowSelectedRow As Object = DosyaList.SelectedRow

        DosyaList.Connection = Connection
        ' Rearranges gorevlendirmeTarihi from "dd.mm.yyyy hh:mm" into "yyyy-mm-dd hh:mm" so
        ' datetime() can sort it by date, newest first. Rows are ordered within each dosyaDurumu
        ' and then by esasNo descending.
        DataAdapter = New SQLite.SQLiteDataAdapter("select * from Dosya where tcme=@tcme order by dosyaDurumu,datetime(substr(gorevlendirmeTarihi,7,4)||'-'||substr(gorevlendirmeTarihi,4,2)||'-'||substr(gorevlendirmeTarihi,1,2)||substr(gorevlendirmeTarihi,11)) desc" _
        & ",esasNo desc", Connection)
        DataAdapter.SelectCommand.Parameters.AddWithValue("@tcme", gTC)
        If Not DataSetDosya Is Nothing Then DataSetDosya.Clear()

        DataSetDosya = New DataSet
        Me.DataAdapter.Fill(DataSetDosya)

        Dim tNoLoad As Object = NoLoad
        ' NoLoad is raised while rebinding, then set back to its earlier value rather than forced
        ' to False.
        NoLoad = True
        Me.DosyaSource.DataSource = DataSetDosya.Tables(0)
        Me.DosyaList.DataSource = Me.DosyaSource

        GetIstatistik()

        ' SelectedRow is 1-based; a remembered value of zero or less becomes row 1.
        DosyaList.SelectedRow = IIf(_listObjectRowSelectedRow <= 0, 1, _listObjectRowSelectedRow)

        DosyaList_SelectionChange(0, DosyaList.SelectedRow)

        ' Position is 0-based, so row 1 maps to position 0.
        DosyaList.ListObject.DataSource.Position = DosyaList.SelectedRow - 1
        DosyaList.ListObject.Rows(DosyaList.ListObject.DataSource.Position).Selected = True
        NoLoad = tNoLoad

        FreezeWindow(DosyaList.Handle, False) : DosyaList.Refresh

        Me.TabMain.TabPages(0).AccessibleDescription = "INIT"
        StartTimers(st)
    End Sub

    Private Sub AddTarafData(gTC As String, gDosyaID As String)
        On Error Resume Next

        If Connection.State <> Data.ConnectionState.Open Then Exit Sub

        ' This flag stays True for the whole load and is reset on the last line.
        OnSelectedLoadTaraf = True
        Dim st As Object = StopTimers() : bCancelLoad = False : FreezeWindow(TarafList.Handle, True)

        TarafList.Connection = Connection

        ' Swaps Turkish letters for ASCII ones so that, for example, names starting with "Ç" sort
        ' beside "C". Under SQLite's default byte-wise comparison they would sort after "Z".
        Using DataAdapter = New SQLite.SQLiteDataAdapter("select * from Taraf where tcme=@tcme and dosyaId=@dosyaId order by " &
                        "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(soyadi,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u'), " &
                        "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(tarafSifati,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u'), " &
                        "replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(kisiKurumAdi,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u')", Connection)
            DataAdapter.SelectCommand.Parameters.AddWithValue("@tcme", gTC)
            DataAdapter.SelectCommand.Parameters.AddWithValue("@dosyaId", gDosyaID)

            If Not DataSetTaraf Is Nothing Then DataSetTaraf.Clear()

            Using DataSetTaraf = New DataSet
                DataAdapter.Fill(DataSetTaraf)
                Me.TarafSource.DataSource = DataSetTaraf.Tables(0)
                TarafList.DataSource = TarafSource : TarafList.SelectedRow = 0
                TarafList.SelectedRow = 1
            End Using
        End Using

        ' Because errors do not stop execution, any failure in the query or binding is caught here
        ' and logged under this method's name.
        If Err.Number <> 0 Then
            Dim xxf As Object = ""
            WriteLog(Err, xxf & IIf(xxf <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(xxf <> "", ")", ""), "")
        End If

        FreezeWindow(TarafList.Handle, False) : TarafList.Refresh
        DataSetTaraf = Nothing : DataAdapter = Nothing : TarafList.SelectedRow = 1
        ' The selection handler is called directly for row 1, and the matching 0-based grid row is
        ' marked selected.
        TarafList_SelectionChange(0, TarafList.SelectedRow)
        TarafList.ListObject.Rows(TarafList.SelectedRow - 1).Selected = True
        StartTimers(st) : OnSelectedLoadTaraf = False
    End Sub

End Class
