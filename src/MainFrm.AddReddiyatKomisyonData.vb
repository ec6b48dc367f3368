' Loads one user's records, selected by the tcme value, from the SQLite connection into two parts
' of the main form. AddReddiyatData fills the ReddiyatList grid and appends a totals row, and
' AddKomisyonData splits one delimited field into three text boxes and a tooltip. Both methods run
' under On Error Resume Next, so a failing statement is skipped and the next one runs. Both return
' at once unless Connection is open. Both pause the timers with StopTimers and give the returned
' value back to StartTimers at the end. They share the Command, rd, DataSet and DataAdapter fields
' and replace them on each call.
Imports Spire
Imports Spire.Pdf
Imports Spire.Pdf.Widget
Imports System.Data.SQLite

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Refills the grid in place rather than rebuilding it. Columns are made only on the first
    ''' call. Existing rows are overwritten by position, the totals row follows the data, and any
    ''' rows left over are removed.
    ''' </summary>
    Private Sub AddReddiyatData(gTC As String)
        On Error Resume Next

        Dim q As Object
        Dim i As Object

        Dim CaseCol As DataGridViewTextBoxColumn

        ' This exit comes before StopTimers and FreezeWindow, so there is nothing to undo yet.
        If Connection.State <> ConnectionState.Open Then Exit Sub
        ' vTimer holds whatever StopTimers returned. Both the normal path and the cancel path
        ' reach StartTimers(vTimer) at the end.
        Dim vTimer = StopTimers()

        ' The grid is frozen here and unfrozen after label 10, so the freeze is undone even when
        ' loading is cancelled.
        FreezeWindow(ReddiyatList.Handle, True)

        ReddiyatList.SuspendLayout()

        ' The columns are built only when the grid has none, and later calls reuse them. They are
        ' added in display order. Every name after Reddiyat_No is "Reddiyat_" followed by one
        ' field of the SELECT, and the cell-filling loop depends on that.
        If ReddiyatList.Columns.Count <= 0 Then

            ReddiyatList.Rows.Clear()
            ReddiyatList.Columns.Clear()

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "No"
                    .Name = "Reddiyat_No"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopRight}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "Dosya No"
                    .Name = "Reddiyat_dosyaNo"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopLeft}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "Birim"
                    .Name = "Reddiyat_birimAdi"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopLeft}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "Masrafı"
                    .Name = "Reddiyat_masraf"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopRight}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "Ücret"
                    .Name = "Reddiyat_ucret"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopRight}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "Toplam"
                    .Name = "Reddiyat_toplamMiktar"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopRight}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "Yatan"
                    .Name = "Reddiyat_yatirilanMiktar"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopRight}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "G.Vergisi"
                    .Name = "Reddiyat_gelirVergisi"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopRight}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "D.Vergisi"
                    .Name = "Reddiyat_damgaVergisi"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopRight}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "Evrak"
                    .Name = "Reddiyat_gGEvrakId"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopLeft}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using

            Using column As New DataGridViewTextBoxColumn()
                CaseCol = column
                With CaseCol
                    .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                    .HeaderText = "aciklama"
                    .Name = "Reddiyat_aciklama"
                    .ReadOnly = True
                    .Resizable = DataGridViewTriState.True
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                    .DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.TopLeft}
                End With
                ReddiyatList.Columns.Add(CaseCol)
            End Using


        End If

        '******************************

        q = "SELECT dosyaNo , birimAdi , masraf , ucret , toplamMiktar , yatirilanMiktar , gelirVergisi , damgaVergisi , gGEvrakId , aciklama " _
          & " FROM Reddiyat where tcme=@tcme ORDER By CAST(ggEvrakId as INTEGER) DESC"


        ' This drops the last row, which after a completed earlier call is that call's totals row,
        ' so the remaining rows are data rows for reuse. On an empty grid the index is -1 and the
        ' error is skipped.
        ReddiyatList.Rows.RemoveAt(ReddiyatList.Rows.Count - 1)

        Dim Masraf As Decimal = 0
        Dim Ucret As Decimal = 0
        Dim ToplamMiktar As Decimal = 0
        Dim YatirilanMiktar As Decimal = 0
        Dim GelirVergisi As Decimal = 0
        Dim DamgaVergisi As Decimal = 0
        Dim row As DataGridViewRow = Nothing

        Dim rowNumber = 0

        ' A new command replaces the shared Command field on each call. It is disposed once
        ' reading ends.
        Command = New SQLiteCommand()

        Command.Connection = Connection

        Command.CommandType = CommandType.Text

        Command.CommandText = q

        ' The user value goes in as a parameter rather than being joined into the SQL text.
        Command.Parameters.AddWithValue("@tcme", gTC)

        ' The shared reader may still be open from an earlier call, for example one that found no
        ' rows and so never reached the Close below. It is closed before it is replaced.
        If rd IsNot Nothing Then

            If Not rd.IsClosed Then

                rd.Close()

            End If

        End If

        ' A failed query leaves Err set, and its rows are then not read: under Resume Next a
        ' failing Read would enter the loop body again and again, adding rows.
        Err.Clear()
        rd = Command.ExecuteReader()

        If Err.Number = 0 AndAlso rd.HasRows Then

            While rd.Read

                rowNumber = rowNumber + 1

                ' This lets pending window messages run between records. bCancel is checked
                ' straight after it.
                Application.DoEvents()

                ' Cancelling resumes the layout and jumps to label 10. That skips the totals row,
                ' the removal of trailing rows and the INIT marker, but the grid is still unfrozen
                ' and the timers restarted.
                If bCancel = True Then ReddiyatList.ResumeLayout(False) : GoTo 10

                ' Rows are reused by position. rowNumber is the 1-based record count, so a new
                ' row is added only when the grid has fewer rows than records read so far.
                If ReddiyatList.Rows.Count < rowNumber Then
                    ReddiyatList.Rows.Add(1)
                    row = ReddiyatList.Rows(ReddiyatList.Rows.Count - 1)
                Else
                    row = ReddiyatList.Rows(rowNumber - 1)
                End If

                ' The columns are walked in grid order. The No column gets the running record
                ' number, and every other column gets the reader field it names.
                For Each column As DataGridViewColumn In ReddiyatList.Columns

                    Application.DoEvents()

                    If bCancel = True Then ReddiyatList.ResumeLayout(False) : GoTo 10

                    If column.Name <> "Reddiyat_No" Then

                        ' The reader field name comes from the column name and its "Reddiyat_"
                        ' prefix, passed through ReplaceStr. A column whose remaining name is not
                        ' a selected field raises an error, which is skipped, and that cell keeps
                        ' its old value.
                        row.Cells(column.Name).Value = rd(ReplaceStr(column.Name, "Reddiyat_", "", 1, -1, CompareMethod.Text))

                    Else

                        row.Cells(column.Name).Value = rowNumber

                    End If

                Next

                ' Only records with a non-blank dosyaNo count toward the totals. Such rows are
                ' still shown in the grid.
                If rd("dosyaNo").ToString.Trim <> "" Then

                    ' CDec parses the text with the current culture's number format. If one field
                    ' does not convert, for example an empty one, the whole assignment is skipped
                    ' and only that total keeps its previous value.
                    Masraf = Masraf + CDec(rd("masraf").ToString.Trim)
                    Ucret = Ucret + CDec(rd("ucret").ToString.Trim)
                    ToplamMiktar = ToplamMiktar + CDec(rd("toplamMiktar").ToString.Trim)
                    YatirilanMiktar = YatirilanMiktar + CDec(rd("yatirilanMiktar").ToString.Trim)
                    GelirVergisi = GelirVergisi + CDec(rd("gelirVergisi").ToString.Trim)
                    DamgaVergisi = DamgaVergisi + CDec(rd("damgaVergisi").ToString.Trim)


                End If


            End While

            ' The reader is closed only on this path. When the query failed or returned nothing,
            ' it stays open until the next call closes it.
            rd.Close()

        End If

        Command.Dispose()

        ' The totals row goes at index rowNumber, right after the data rows. For example, if 5
        ' old data rows remain and 3 records are read, row 3 is cleared and reused for totals, and
        ' the loop below removes row 4, leaving 4 rows.
        If ReddiyatList.Rows.Count <= rowNumber Then
            ' With exactly rowNumber rows, for example 3 data rows and a row count of 3, no spare
            ' row exists, so one is added for the totals.
            ReddiyatList.Rows.Add(1)
            row = ReddiyatList.Rows(ReddiyatList.Rows.Count - 1)
        Else
            row = ReddiyatList.Rows(rowNumber)
            ' A reused row is emptied in every cell, including No, so no values from an old record
            ' show in the totals row.
            For Each cell As DataGridViewCell In row.Cells
                cell.Value = Nothing
            Next
        End If

        ' The label goes in the unit column, aligned right so that it sits against the amounts
        ' beside it.
        row.Cells("Reddiyat_birimAdi").Value = "TOPLAM :"
        row.Cells("Reddiyat_birimAdi").Style.Alignment = DataGridViewContentAlignment.TopRight
        ' Format "N" uses the current culture with group separators and two decimals. In an en-US
        ' culture, 1234.5 becomes "1,234.50".
        row.Cells("Reddiyat_masraf").Value = Masraf.ToString("N").Trim
        row.Cells("Reddiyat_ucret").Value = Ucret.ToString("N").Trim
        row.Cells("Reddiyat_toplamMiktar").Value = ToplamMiktar.ToString("N").Trim
        row.Cells("Reddiyat_yatirilanMiktar").Value = YatirilanMiktar.ToString("N").Trim
        row.Cells("Reddiyat_gelirVergisi").Value = GelirVergisi.ToString("N").Trim
        row.Cells("Reddiyat_damgaVergisi").Value = DamgaVergisi.ToString("N").Trim

        '*******TOPLAM vs. INIT...*******


        For i = ReddiyatList.Rows.Count - 1 To rowNumber + 1 Step -1

            ' Every row after the totals row is removed, from the end backwards so that the
            ' remaining indexes stay valid. i is an Object, so the loop runs late-bound.
            ReddiyatList.Rows.RemoveAt(i)

        Next i

        ReddiyatList.ResumeLayout(False)

        ' The INIT marker is set only when loading finishes. A cancelled load jumps past it.
        TabMain.TabPages(1).AccessibleDescription = "INIT"

10:

        FreezeWindow(ReddiyatList.Handle, False)

        ' The redraw is forced once the grid is unfrozen, so rows written while frozen become
        ' visible.
        ReddiyatList.Refresh()

        StartTimers(vTimer)

    End Sub

    ''' <summary>
    ''' Reads the user's Komisyon row and splits its "veri" text on "=" into parts. Part 0 is the
    ''' score, part 1 the average, part 2 the count, and part 3 a date shown in the tooltip.
    ''' </summary>
    Private Sub AddKomisyonData(gTC As String)
        'komisyon'dan ortalama uzlaştırma sayısı vs. yazacak
        On Error Resume Next

        Dim q As Object

        If Connection.State <> ConnectionState.Open Then Exit Sub

        Dim vTimer = StopTimers()

        q = "SELECT * FROM Komisyon where tcme=@tcme"

        DataAdapter = New SQLiteDataAdapter(q, Connection)

        DataAdapter.SelectCommand.Parameters.AddWithValue("@tcme", gTC)

        ' An earlier call leaves DataSet set to Nothing, so this Clear can raise. The error is
        ' skipped, and a new DataSet is made on the next line either way.
        DataSet.Clear()

        DataSet = New DataSet

        ' Fill writes the result into table 0. If no row matches, Rows(0) below raises and every
        ' step that reads Veri is skipped.
        DataAdapter.Fill(DataSet)

        Dim Veri As Object = ""

        ' The boxes are emptied first, so a user without a row, or with fewer parts, is not shown
        ' the previous user's values.
        txtPuan.Text = "" : txtOrtalama.Text = "" : txtUzAdet.Text = ""
        Veri = DataSet.Tables(0).Rows(0).Item("veri").ToString

        ' A value of the form 85=70=4= followed by a date part yields 85, 70 and 4 in the three
        ' boxes. If "veri" has fewer parts, the missing index raises and that box stays empty.
        txtPuan.Text = Split(Veri, "=")(0)
        txtOrtalama.Text = Split(Veri, "=")(1)
        txtUzAdet.Text = Split(Veri, "=")(2)

        ' This is fixed Turkish help text. It explains each field and how the automatic assignment
        ' uses the scores.
        Dim ToolText = "Uzlaştırmacı Sayısı alanı, komisyon alanına karşılık gelen komisyondaki aktif uzlaştırmacıların sayısını," & vbNewLine _
        & "Aktiflik alanı, komisyondaki dosya alma durumunuzu, Puan alanı, komisyon alanına karşılık gelen komisyondaki" & vbNewLine _
        & "puanınızı, Ort. Puan alanı ise, komisyon alanına karşılık gelen komisyonda görevli tüm uzlaştırmacıların" & vbNewLine _
        & "ortalama puanlarını göstermektedir." & vbNewLine & vbNewLine _
        & "Durumu aktif olan kullanıcılar ilgili Cumhuriyet Başsavcılıklarından dosya alabileceklerdir." & vbNewLine & vbNewLine _
        & "Görevlendirme Sistemi Nasıl Çalışır?" & vbNewLine _
        & "Dosya görevlendirmeleri otomatik tevdi sistemi ile yapılmaktadır. Bu hususla, uzlaştırmacının aldığı dosya" & vbNewLine _
        & "sayısı, olumlu-olumsuz cevap verdiği dosya sayısı, reddetiği görevlendirme sayısı, aktif/pasif işlemleri gibi" & vbNewLine _
        & "temel kriterlerle birlikte, suç türü/taraf sayısı gibi tüm bileşenler ele alınarak oluşturulmuş bir algoritma" & vbNewLine _
        & "ile her uzlaştırmacının puanı hesaplanır. Her uzlaştırmacının bağlı olduğu komsiyonlarında yer alan tüm aktif" & vbNewLine _
        & "uzlaştırmacıların puanları ile oluşan ortalama komisyon puanına göre otomatik görevlendirme yapılır."

        ' CType parses part 3 with the current culture, and Format writes it as dd.MM.yyyy. If
        ' part 3 is missing or does not parse, SetToolTip is skipped and the earlier tooltip
        ' stays.
        MyToolTip.SetToolTip(txtPuan, "Puan güncelleme tarihi : " & Format(CType(Split(Veri, "=")(3), Date), "dd.MM.yyyy") & vbCrLf & vbCrLf & ToolText)

        ' Val reads digits up to the first character it cannot use, with a period as the decimal
        ' point. A score above the average shows dark red, and an equal or lower one shows dark
        ' green. For example, 85 against 70 is red.
        txtPuan.ForeColor = IIf(Val(txtPuan.Text) > Val(txtOrtalama.Text), Color.DarkRed, Color.DarkGreen)

        ' Both shared objects are disposed and set to Nothing. This is why the next call's Clear
        ' can find DataSet empty.
        DataSet.Dispose()
        DataSet = Nothing
        DataAdapter.Dispose()
        DataAdapter = Nothing

        ' The timers are restarted on every path that got past the connection check, because
        ' skipped errors never leave the method early.
        StartTimers(vTimer)

    End Sub

End Class
