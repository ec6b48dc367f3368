' Rebuilds the local SQLite database when its column layout differs from a template database
' stored in the application's resources. The template bytes are written out as ElretoEmpty.db and
' opened on ConnectionYedek. The schema of both databases is read through GetSchema into text
' snapshots held in DataStructureLocal and DataStructureMain. Only the column rows of the two
' snapshots are compared. On any difference, each local table's rows are copied into the template,
' limited to columns that both databases have. The files are then swapped, Elreto.db is kept as
' Elreto_Eski_Sürüm.db, and Connection is reopened; Connection must already be open when this
' runs.
Imports System.IO
Imports System.Data.SQLite
Imports System.Reflection
Imports System.Drawing.Printing
Imports System.Security.AccessControl
Imports System.Data.Common

Partial Public Class MainFrm
    Inherits Form

    ''' <summary>
    ''' Returns early through QuitSub or QuitErr, which both hand the timer state back to
    ''' StartTimers. The path that reopens the database and fails ends the program instead.
    ''' </summary>
    Private Sub CheckDataBase()

        ' Until TryDBUpdate, a failing statement is skipped and the next one runs. Err.Number
        ' keeps the last error until Err.Clear, and the check after the schema loop depends on
        ' that.
        On Error Resume Next
        ' StopTimers' return value is kept so that both exits can pass it back to StartTimers.
        Dim Timers As Object = StopTimers()


        ' The working directory is set in two ways, but every path below is still built in full
        ' from AppPath.
        ChDir(AppPath)
        My.Computer.FileSystem.CurrentDirectory = AppPath
        Dim ByteArray As Object = Nothing

        ByteArray = Nothing
        ' GetObject returns Nothing when the resource set has no such entry, and the method then
        ' ends without touching any file.
        ByteArray = ResourceSet.GetObject("ElretoYedek")

        If ByteArray Is Nothing Then GoTo QuitSub

        ' A stale copy from an earlier run is removed first. If the file is missing, DeleteFile
        ' throws, and On Error Resume Next lets that pass.
        My.Computer.FileSystem.DeleteFile(AppPath & "\ElretoEmpty.db")
        IO.File.WriteAllBytes(AppPath & "\ElretoEmpty.db", ByteArray)


        ' Under Resume Next a failed write raises nothing, so the only sign of failure is that the
        ' file does not exist.
        If My.Computer.FileSystem.FileExists(AppPath & "\ElretoEmpty.db") = False Then
            MsgBox("Veri tabanı dosyası oluşturulamadı.", MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
            Close()
            GoTo QuitSub
        End If


        ' The template copy is opened with pooling on. That is why the pools must be cleared
        ' before the file can be moved later.
        ConnectionYedek = New SQLiteConnection("Data Source=" & AppPath & "\ElretoEmpty.db" & ";Version=3;" & "Pooling=True;" & "Max Pool Size=200;")
        ' The error is cleared just before Open, so Err.Description in the message below describes
        ' the Open failure and not an earlier skipped error.
        Err.Clear()
        ConnectionYedek.Open()
        Dim HrMs2 As Object
        If ConnectionYedek.State <> ConnectionState.Open Then
            HrMs2 = ""
            ' HrMs2 is empty, so neither IIf adds a parenthesis and the log label is just the
            ' method name, "CheckDataBase".
            WriteLog(Err, HrMs2 & IIf(HrMs2 <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(HrMs2 <> "", ")", ""), "")
            MsgBox("Yedek veri dosyasına erişilemiyor..." & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
            ' The unusable copy is deleted before closing so no template file is left in AppPath.
            Call My.Computer.FileSystem.DeleteFile(AppPath & "\ElretoEmpty.db")
            Close()
            GoTo QuitSub
        End If

        Dim dataTypes As Object = ""
        Dim sField As Object
        Dim sRows As Object
        Dim sIndexes As Object
        Dim k As Integer = 0

        ' This runs exactly twice. With k = 0 it reads the local database through Connection into
        ' DataStructureLocal; with k = 1 it reads ElretoEmpty.db through ConnectionYedek into
        ' DataStructureMain. Each snapshot is "[TABLES]", "[COLUMNS]" and "[INDEXES]" sections
        ' separated by blank lines, each section being a header line followed by one
        ' semicolon-separated line per schema row.
        Do
            sIndexes = ""
            sIndexes = "[INDEXES]" & vbNewLine &
                       "TABLE_NAME;" &
                       "INDEX_NAME;" &
                       "PRIMARY_KEY;" &
                       "UNIQUE;" &
                       "CLUSTERED;" &
                       "TYPE;" &
                       "FILL_FACTOR;" &
                       "INITIAL_SIZE;" &
                       "NULLS;" &
                       "SORT_BOOKMARKS;" &
                       "AUTO_UPDATE;" &
                       "NULL_COLLATION;" &
                       "ORDINAL_POSITION;" &
                       "COLUMN_NAME;" &
                       "COLUMN_GUID;" &
                       "COLUMN_PROPID;" &
                       "COLLATION;" &
                       "CARDINALITY;" &
                       "PAGES;" &
                       "INTEGRATED"

            Dim schemaRowset As DataTable = Nothing

            If k = 0 Then
                schemaRowset = Connection.GetSchema("Indexes")
            Else
                schemaRowset = ConnectionYedek.GetSchema("Indexes")
            End If


            ' DoEvents keeps the form responding while large schemas are read row by row.
            For Each row As DataRow In schemaRowset.Rows
                Application.DoEvents()

                ' A DBNull field gives "" from ToString, so missing values become empty fields and
                ' the field count per line stays fixed. The header line already fills sIndexes, so
                ' every schema row starts on a new line.
                sIndexes += IIf(sIndexes <> "", vbNewLine, "") &
                                   IIf(row("TABLE_NAME") Is Nothing Or String.IsNullOrEmpty(row("TABLE_NAME").ToString()), "", row("TABLE_NAME").ToString.Trim) & ";" &
                                   IIf(row("INDEX_NAME") Is Nothing Or String.IsNullOrEmpty(row("INDEX_NAME").ToString()), "", row("INDEX_NAME").ToString.Trim) & ";" &
                                   IIf(row("PRIMARY_KEY") Is Nothing Or String.IsNullOrEmpty(row("PRIMARY_KEY").ToString()), "", row("PRIMARY_KEY").ToString.Trim) & ";" &
                                   IIf(row("UNIQUE") Is Nothing Or String.IsNullOrEmpty(row("UNIQUE").ToString()), "", row("UNIQUE").ToString.Trim) & ";" &
                                   IIf(row("CLUSTERED") Is Nothing Or String.IsNullOrEmpty(row("CLUSTERED").ToString()), "", row("CLUSTERED").ToString.Trim) & ";" &
                                   IIf(row("TYPE") Is Nothing Or String.IsNullOrEmpty(row("TYPE").ToString()), "", row("TYPE").ToString.Trim) & ";" &
                                   IIf(row("FILL_FACTOR") Is Nothing Or String.IsNullOrEmpty(row("FILL_FACTOR").ToString()), "", row("FILL_FACTOR").ToString.Trim) & ";" &
                                   IIf(row("INITIAL_SIZE") Is Nothing Or String.IsNullOrEmpty(row("INITIAL_SIZE").ToString()), "", row("INITIAL_SIZE").ToString.Trim) & ";" &
                                   IIf(row("NULLS") Is Nothing Or String.IsNullOrEmpty(row("NULLS").ToString()), "", row("NULLS").ToString.Trim) & ";" &
                                   IIf(row("SORT_BOOKMARKS") Is Nothing Or String.IsNullOrEmpty(row("SORT_BOOKMARKS").ToString()), "", row("SORT_BOOKMARKS").ToString.Trim) & ";" &
                                   IIf(row("AUTO_UPDATE") Is Nothing Or String.IsNullOrEmpty(row("AUTO_UPDATE").ToString()), "", row("AUTO_UPDATE").ToString.Trim) & ";" &
                                   IIf(row("NULL_COLLATION") Is Nothing Or String.IsNullOrEmpty(row("NULL_COLLATION").ToString()), "", row("NULL_COLLATION").ToString.Trim) & ";" &
                                   IIf(row("ORDINAL_POSITION") Is Nothing Or String.IsNullOrEmpty(row("ORDINAL_POSITION").ToString()), "", row("ORDINAL_POSITION").ToString.Trim) & ";" &
                                   IIf(row("COLUMN_NAME") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_NAME").ToString()), "", row("COLUMN_NAME").ToString.Trim) & ";" &
                                   IIf(row("COLUMN_GUID") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_GUID").ToString()), "", row("COLUMN_GUID").ToString.Trim) & ";" &
                                   IIf(row("COLUMN_PROPID") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_PROPID").ToString()), "", row("COLUMN_PROPID").ToString.Trim) & ";" &
                                   IIf(row("COLLATION") Is Nothing Or String.IsNullOrEmpty(row("COLLATION").ToString()), "", row("COLLATION").ToString.Trim) & ";" &
                                   IIf(row("CARDINALITY") Is Nothing Or String.IsNullOrEmpty(row("CARDINALITY").ToString()), "", row("CARDINALITY").ToString.Trim) & ";" &
                                   IIf(row("PAGES") Is Nothing Or String.IsNullOrEmpty(row("PAGES").ToString()), "", row("PAGES").ToString.Trim) & ";" &
                                   IIf(row("INTEGRATED") Is Nothing Or String.IsNullOrEmpty(row("INTEGRATED").ToString()), "", row("INTEGRATED").ToString.Trim)
            Next

            schemaRowset.Dispose()
            schemaRowset = Nothing

            sRows = ""
            sRows = "[TABLES]" & vbNewLine &
                   "TABLE_NAME;" &
                   "TABLE_TYPE"


            Dim schemaTable As DataTable = Nothing

            If k = 0 Then
                ' The restriction array filters on its fourth slot, the table type, so only plain
                ' tables are listed.
                schemaTable = Connection.GetSchema("Tables", {Nothing, Nothing, Nothing, "TABLE"})
            Else
                schemaTable = ConnectionYedek.GetSchema("Tables", {Nothing, Nothing, Nothing, "TABLE"})
            End If

            For Each row As Object In schemaTable.Rows
                Application.DoEvents()
                sRows += IIf(sRows <> "", vbNewLine, "") & IIf(row("TABLE_NAME") Is Nothing Or String.IsNullOrEmpty(row("TABLE_NAME").ToString()), "", row("TABLE_NAME").ToString.Trim) & ";" & IIf(row("TABLE_TYPE") Is Nothing Or String.IsNullOrEmpty(row("TABLE_TYPE").ToString()), "", row("TABLE_TYPE").ToString.Trim)
            Next
            schemaTable.Dispose()
            schemaTable = Nothing

            sField = ""
            sField = "[COLUMNS]" & vbNewLine &
                   "TABLE_NAME;" &
                   "COLUMN_NAME;" &
                   "COLUMN_GUID;" &
                   "COLUMN_PROPID;" &
                   "ORDINAL_POSITION;" &
                   "COLUMN_HASDEFAULT;" &
                   "COLUMN_DEFAULT;" &
                   "COLUMN_FLAGS;" &
                   "IS_NULLABLE;" &
                   "DATA_TYPE;" &
                   "TYPE_GUID;" &
                   "CHARACTER_MAXIMUM_LENGTH;" &
                   "CHARACTER_OCTET_LENGTH;" &
                   "NUMERIC_PRECISION;" &
                   "NUMERIC_SCALE;" &
                   "DATETIME_PRECISION;" &
                   "CHARACTER_SET_CATALOG;" &
                   "CHARACTER_SET_SCHEMA;" &
                   "CHARACTER_SET_NAME;" &
                   "COLLATION_CATALOG;" &
                   "COLLATION_SCHEMA;" &
                   "COLLATION_NAME;" &
                   "DOMAIN_CATALOG;" &
                   "DOMAIN_NAME;" &
                   "DESCRIPTION"

            Dim dt As Object = Nothing

            If k = 0 Then
                ' The table list is read again here, this time to drive one Columns query per
                ' table.
                dt = Connection.GetSchema("Tables", {Nothing, Nothing, Nothing, "TABLE"})
            Else
                dt = ConnectionYedek.GetSchema("Tables", {Nothing, Nothing, Nothing, "TABLE"})
            End If

            Dim schemaRowset2 As DataTable

            For Each row2 As Object In dt.Rows
                Application.DoEvents()

                schemaRowset2 = Nothing

                If k = 0 Then
                    ' The third restriction is the table name, so the columns are gathered one
                    ' table at a time and stay grouped by table in sField.
                    schemaRowset2 = Connection.GetSchema("Columns", {Nothing, Nothing, row2("TABLE_NAME").ToString.Trim, Nothing})
                Else
                    schemaRowset2 = ConnectionYedek.GetSchema("Columns", {Nothing, Nothing, row2("TABLE_NAME").ToString.Trim, Nothing})
                End If

                For Each row As DataRow In schemaRowset2.AsEnumerable
                    Application.DoEvents()

                    ' Each line starts with table name;column name. The comparison and copy below
                    ' rely on those two leading fields.
                    sField += IIf(sField <> "", vbNewLine, "") & IIf(row("TABLE_NAME") Is Nothing Or String.IsNullOrEmpty(row("TABLE_NAME").ToString()), "", row("TABLE_NAME").ToString.Trim) & ";" &
                                                  IIf(row("COLUMN_NAME") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_NAME").ToString()), "", row("COLUMN_NAME").ToString.Trim) & ";" &
                                                  IIf(row("COLUMN_GUID") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_GUID").ToString()), "", row("COLUMN_GUID").ToString.Trim) & ";" &
                                                  IIf(row("COLUMN_PROPID") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_PROPID").ToString()), "", row("COLUMN_PROPID").ToString.Trim) & ";" &
                                                  IIf(row("ORDINAL_POSITION") Is Nothing Or String.IsNullOrEmpty(row("ORDINAL_POSITION").ToString()), "", row("ORDINAL_POSITION").ToString.Trim) & ";" &
                                                  IIf(row("COLUMN_HASDEFAULT") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_HASDEFAULT").ToString()), "", row("COLUMN_HASDEFAULT").ToString.Trim) & ";" &
                                                  IIf(row("COLUMN_DEFAULT") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_DEFAULT").ToString()), "", row("COLUMN_DEFAULT").ToString.Trim) & ";" &
                                                  IIf(row("COLUMN_FLAGS") Is Nothing Or String.IsNullOrEmpty(row("COLUMN_FLAGS").ToString()), "", row("COLUMN_FLAGS").ToString.Trim) & ";" &
                                                  IIf(row("IS_NULLABLE") Is Nothing Or String.IsNullOrEmpty(row("IS_NULLABLE").ToString()), "", row("IS_NULLABLE").ToString.Trim) & ";" &
                                                  IIf(row("DATA_TYPE") Is Nothing Or String.IsNullOrEmpty(row("DATA_TYPE").ToString()), "", row("DATA_TYPE").ToString.Trim) & ";" &
                                                  IIf(row("TYPE_GUID") Is Nothing Or String.IsNullOrEmpty(row("TYPE_GUID").ToString()), "", row("TYPE_GUID").ToString.Trim) & ";" &
                                                  IIf(row("CHARACTER_MAXIMUM_LENGTH") Is Nothing Or String.IsNullOrEmpty(row("CHARACTER_MAXIMUM_LENGTH").ToString()), "", row("CHARACTER_MAXIMUM_LENGTH").ToString.Trim) & ";" &
                                                  IIf(row("CHARACTER_OCTET_LENGTH") Is Nothing Or String.IsNullOrEmpty(row("CHARACTER_OCTET_LENGTH").ToString()), "", row("CHARACTER_OCTET_LENGTH").ToString.Trim) & ";" &
                                                  IIf(row("NUMERIC_PRECISION") Is Nothing Or String.IsNullOrEmpty(row("NUMERIC_PRECISION").ToString()), "", row("NUMERIC_PRECISION").ToString.Trim) & ";" &
                                                  IIf(row("NUMERIC_SCALE") Is Nothing Or String.IsNullOrEmpty(row("NUMERIC_SCALE").ToString()), "", row("NUMERIC_SCALE").ToString.Trim) & ";" &
                                                  IIf(row("DATETIME_PRECISION") Is Nothing Or String.IsNullOrEmpty(row("DATETIME_PRECISION").ToString()), "", row("DATETIME_PRECISION").ToString.Trim) & ";" &
                                                  IIf(row("CHARACTER_SET_CATALOG") Is Nothing Or String.IsNullOrEmpty(row("CHARACTER_SET_CATALOG").ToString()), "", row("CHARACTER_SET_CATALOG").ToString.Trim) & ";" &
                                                  IIf(row("CHARACTER_SET_SCHEMA") Is Nothing Or String.IsNullOrEmpty(row("CHARACTER_SET_SCHEMA").ToString()), "", row("CHARACTER_SET_SCHEMA").ToString.Trim) & ";" &
                                                  IIf(row("CHARACTER_SET_NAME") Is Nothing Or String.IsNullOrEmpty(row("CHARACTER_SET_NAME").ToString()), "", row("CHARACTER_SET_NAME").ToString.Trim) & ";" &
                                                  IIf(row("COLLATION_CATALOG") Is Nothing Or String.IsNullOrEmpty(row("COLLATION_CATALOG").ToString()), "", row("COLLATION_CATALOG").ToString.Trim) & ";" &
                                                  IIf(row("COLLATION_SCHEMA") Is Nothing Or String.IsNullOrEmpty(row("COLLATION_SCHEMA").ToString()), "", row("COLLATION_SCHEMA").ToString.Trim) & ";" &
                                                  IIf(row("COLLATION_NAME") Is Nothing Or String.IsNullOrEmpty(row("COLLATION_NAME").ToString()), "", row("COLLATION_NAME").ToString.Trim) & ";" &
                                                  IIf(row("DOMAIN_CATALOG") Is Nothing Or String.IsNullOrEmpty(row("DOMAIN_CATALOG").ToString()), "", row("DOMAIN_CATALOG").ToString.Trim) & ";" &
                                                  IIf(row("DOMAIN_NAME") Is Nothing Or String.IsNullOrEmpty(row("DOMAIN_NAME").ToString()), "", row("DOMAIN_NAME").ToString.Trim) & ";" &
                                                  IIf(row("DESCRIPTION") Is Nothing Or String.IsNullOrEmpty(row("DESCRIPTION").ToString()), "", row("DESCRIPTION").ToString.Trim)

                    Dim dataType As Object = IIf(row("DATA_TYPE") Is Nothing Or String.IsNullOrEmpty(row("DATA_TYPE").ToString()), "", row("DATA_TYPE").ToString.Trim)

                    If InStr(1, vbNewLine & dataTypes & vbNewLine, vbNewLine & dataType & vbNewLine, CompareMethod.Text) <= 0 Then
                        dataTypes += IIf(dataTypes <> "", vbNewLine, "") & dataType
                    End If

                Next

                schemaRowset2.Dispose()
                schemaRowset2 = Nothing
            Next

            ' Release resources.
            dt.dispose()
            dt = Nothing

            If k = 0 Then
                ' The local snapshot holds sections in the order TABLES, COLUMNS, INDEXES. The
                ' extraction below depends on [COLUMNS] coming before [INDEXES].
                DataStructureLocal = sRows & vbNewLine & vbNewLine & sField & vbNewLine & vbNewLine & sIndexes
            Else
                DataStructureMain = sRows & vbNewLine & vbNewLine & sField & vbNewLine & vbNewLine & sIndexes
            End If

            k = k + 1
        Loop While k <= 1

        ' A schema read that failed leaves a snapshot without some tables or columns, which would
        ' start a rebuild that leaves them empty: the update is then not tried.
        If DataStructureLocal = "" Or DataStructureMain = "" Or Err.Number <> 0 Then GoTo QuitSub

        Dim lsDataStructureMain As String = ""
        Dim lsDataStructureLocal As String = ""
        Dim sTmp As String = ""
        Dim sTmp2 As String = ""
        Dim lasDataStructureMain() As String = Split(DataStructureMain, vbNewLine)
        Dim lasDataStructureLocal() As String = Split(DataStructureLocal, vbNewLine)
        Dim Okunabilir As Object = False

        ' This keeps only the data lines of the [COLUMNS] section, skipping the header line, which
        ' is recognised by its first five field names. For example, "[COLUMNS]", then the header,
        ' "T;Id;...", "", "[INDEXES]" yields just "T;Id;...".
        For Each sTmp In lasDataStructureMain

            Application.DoEvents()

            If Okunabilir = False And sTmp.Trim <> "" And sTmp.Trim = "[COLUMNS]" Then
                Okunabilir = True
            ElseIf Okunabilir = True Then
                If sTmp.Trim <> "" And sTmp.Trim <> "[INDEXES]" And InStr(1, sTmp, "TABLE_NAME;COLUMN_NAME;COLUMN_GUID;COLUMN_PROPID;ORDINAL_POSITION;", CompareMethod.Text) <= 0 Then
                    lsDataStructureMain = lsDataStructureMain & IIf(lsDataStructureMain <> "", vbNewLine, "") & sTmp
                ElseIf sTmp.Trim = "[INDEXES]" Then
                    Exit For
                End If
            End If

        Next

        ' The flag is reset so that the local snapshot is scanned from its start in the same way.
        Okunabilir = False
        For Each sTmp2 In lasDataStructureLocal

            Application.DoEvents()

            If Okunabilir = False And sTmp2.Trim <> "" And sTmp2.Trim = "[COLUMNS]" Then
                Okunabilir = True
            ElseIf Okunabilir = True Then
                If sTmp2.Trim <> "" And sTmp2.Trim <> "[INDEXES]" And InStr(1, sTmp2, "TABLE_NAME;COLUMN_NAME;COLUMN_GUID;COLUMN_PROPID;ORDINAL_POSITION;", CompareMethod.Text) <= 0 Then
                    lsDataStructureLocal = lsDataStructureLocal & IIf(lsDataStructureLocal <> "", vbNewLine, "") & sTmp2
                ElseIf sTmp2.Trim = "[INDEXES]" Then
                    Exit For
                End If
            End If

        Next


        lasDataStructureMain = Nothing
        ' If no column lines were found, Split gives one empty element, which the Trim <> "" tests
        ' below skip.
        lasDataStructureMain = Split(lsDataStructureMain, vbNewLine)

        lasDataStructureLocal = Nothing
        lasDataStructureLocal = Split(lsDataStructureLocal, vbNewLine)

        ' Every template column line must appear, as a whole trimmed line, among the local ones. A
        ' change in any attribute, such as DATA_TYPE or ORDINAL_POSITION, makes the line differ
        ' and starts the rebuild. Index differences alone do not, because the [INDEXES] section is
        ' not compared.
        For Each sTmp In lasDataStructureMain

            Application.DoEvents()

            If sTmp.Trim <> "" Then

                Dim okFound As Object = False

                For Each sTmp2 In lasDataStructureLocal

                    Application.DoEvents()

                    If sTmp2.Trim = sTmp.Trim Then
                        okFound = True
                        Exit For
                    End If
                Next


                If okFound = False Then GoTo TryDBUpdate

            End If

        Next

        ' The reverse check catches columns that exist only locally, such as one the template
        ' dropped.
        For Each sTmp2 In lasDataStructureLocal

            Application.DoEvents()

            If sTmp2.Trim <> "" Then

                Dim okFound As Object = False

                For Each sTmp In lasDataStructureMain

                    Application.DoEvents()

                    If sTmp2.Trim = sTmp.Trim Then
                        okFound = True
                        Exit For
                    End If
                Next


                If okFound = False Then GoTo TryDBUpdate

            End If

        Next

        ' Both layouts match, so QuitSub only deletes the template copy and restores the status
        ' bar.
        GoTo QuitSub

TryDBUpdate:

        ' From here on, any runtime error jumps to QuitErr instead of being skipped.
        On Error GoTo QuitErr

        Err.Clear()

        ' The form is shown and repainted so that the progress bar is visible during the copy.
        Me.BackgroundImage = Nothing
        Show()
        Refresh()

        ToolStripProgressBar1.Visible = True
        ToolStripProgressBar1.Minimum = 0
        ' Maximum starts at 0 and grows by the estimates below, so that it roughly matches the
        ' number of steps the copy takes.
        ToolStripProgressBar1.Maximum = 0
        ToolStripProgressBar1.Value = 0

        ' The label is made as wide as its text plus 2 pixels, but never less than 65, which is
        ' the width both exits restore.
        StatusLabel4.Width = IIf(TextRenderer.MeasureText("Veri tabanı güncelleştiriliyor...", StatusLabel4.Font).Width + 2 < 65, 65, TextRenderer.MeasureText("Veri tabanı güncelleştiriliyor...", StatusLabel4.Font).Width + 2)
        StatusLabel4.Text = "Veri tabanı güncelleştiriliyor..."

        ' This turns an upper bound into a count. For example, 5 lines give an upper bound of 4
        ' and so h = 5, while an empty array (upper bound -1) gives 0.
        Dim h As Object = -1
        h = lasDataStructureLocal.GetUpperBound(0)
        If h < 0 Then
            h = 0
        Else
            h = lasDataStructureLocal.GetUpperBound(0) + 1
        End If
        ToolStripProgressBar1.Maximum += h

        Dim s_Table As Object = ""
        Dim Table_Name As Object
        Dim sChar As Object
        Dim Table_Name2 As Object
        Dim sField2 As Object
        Dim Column_Name As Object
        Dim Fields As Object
        Dim Answer As Object
        Dim arColumns As Object

        For Each sTmp2 In lasDataStructureLocal

            Application.DoEvents()

            ' The first field of a column line is the table name.
            Table_Name = Split(sTmp2, ";")(0).Trim

            ' Names are wrapped in commas so that only whole entries match, and CompareMethod.Text
            ' ignores case. For example, checking "A" against "AB" tests ",AB," for ",A,", which
            ' is not found, so "A" is added.
            If InStr(1, "," & s_Table & ",", "," & Table_Name & ",", CompareMethod.Text) <= 0 Then
                s_Table = s_Table & IIf(s_Table <> "", ",", "") & Table_Name
            End If
        Next

        Dim lasTableMain As Object = Split(s_Table, ",")


        h = -1
        h = lasTableMain.GetUpperBound(0)
        If h < 0 Then
            h = 0
        Else
            h = lasTableMain.GetUpperBound(0) + 1
        End If
        ToolStripProgressBar1.Maximum += h

        ' This estimation pass walks the same nesting as the copy loop below, so each copy step
        ' has a unit in Maximum.
        For Each TblMain In lasTableMain

            Application.DoEvents()

            Column_Name = ""

            h = -1
            h = lasDataStructureLocal.GetUpperBound(0)
            If h < 0 Then
                h = 0
            Else
                h = lasDataStructureLocal.GetUpperBound(0) + 1
            End If
            ToolStripProgressBar1.Maximum += h

            For Each sTmp2 In lasDataStructureLocal

                Application.DoEvents()

                Table_Name = Split(sTmp2, ";")(0).Trim

                If Table_Name = TblMain Then

                    sChar = Split(sTmp2, ";")(1).Trim

                    h = -1
                    h = lasDataStructureMain.GetUpperBound(0)
                    If h < 0 Then
                        h = 0
                    Else
                        h = lasDataStructureMain.GetUpperBound(0) + 1
                    End If
                    ToolStripProgressBar1.Maximum += h

                    For Each sTmp In lasDataStructureMain

                        Application.DoEvents()

                        If sTmp.Trim <> "" Then
                            Table_Name2 = Split(sTmp, ";")(0).Trim
                            sField2 = Split(sTmp, ";")(1).Trim

                            If Table_Name2 = Table_Name And sField2 = sChar Then
                                ' Only a column present under the same table name in both layouts
                                ' is collected. Columns that exist on one side only are left out.
                                Column_Name = Column_Name & IIf(Column_Name <> "", ", ", "") & "@" & sField2
                            End If
                        End If

                    Next
                End If

            Next

            If Column_Name <> "" Then

                ' The row count of the local table scales the per-row estimate. The table name is
                ' placed directly in the SQL text.
                Using Command2 As New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "select count(*) from " & TblMain & ""}
                    Answer = Command2.ExecuteScalar
                End Using

                arColumns = Split(Column_Name, ",")

                h = -1
                h = arColumns.GetUpperBound(0)
                If h < 0 Then
                    h = 0
                Else
                    h = arColumns.GetUpperBound(0) + 1
                End If
                ' This adds one unit per column per row. For example, 3 shared columns and 100
                ' rows add 300.
                ToolStripProgressBar1.Maximum += h * Answer

            End If

        Next

        ' s_Table is rebuilt in the same order, and this pass also advances the bar one step per
        ' local column line.
        s_Table = ""
        For Each sTmp2 In lasDataStructureLocal

            Application.DoEvents()

            Table_Name = Split(sTmp2, ";")(0).Trim
            If InStr(1, "," & s_Table & ",", "," & Table_Name & ",", CompareMethod.Text) <= 0 Then
                s_Table = s_Table & IIf(s_Table <> "", ",", "") & Table_Name
            End If

            ' Value only grows while it stays within Maximum, because setting it beyond Maximum
            ' throws.
            ToolStripProgressBar1.Value += IIf(ToolStripProgressBar1.Value + 1 <= ToolStripProgressBar1.Maximum, 1, 0)
            ToolStripProgressBar1.Invalidate()
        Next

        lasTableMain = Split(s_Table, ",")

        ' Tables are copied in the order their column lines appear in the local snapshot.
        For Each TblName In lasTableMain

            Application.DoEvents()

            Fields = ""
            Column_Name = ""

            For Each sTmp2 In lasDataStructureLocal

                Application.DoEvents()

                Table_Name = Split(sTmp2, ";")(0).Trim
                If Table_Name = TblName Then

                    sChar = Split(sTmp2, ";")(1).Trim

                    For Each sTmp In lasDataStructureMain

                        Application.DoEvents()

                        If sTmp.Trim <> "" Then
                            Table_Name2 = Split(sTmp, ";")(0).Trim
                            sField2 = Split(sTmp, ";")(1).Trim

                            If Table_Name2 = Table_Name And sField2 = sChar Then
                                ' Fields lists the shared columns for the SELECT and INSERT, and
                                ' Column_Name holds the matching @parameter names. For example,
                                ' shared Id and Ad give "Id, Ad" and "@Id, @Ad". A template-only
                                ' column gets no value and takes what the template defines for it.
                                Fields = Fields & IIf(Fields <> "", ", ", "") & sField2
                                Column_Name = Column_Name & IIf(Column_Name <> "", ", ", "") & "@" & sField2
                            End If
                        End If

                        ToolStripProgressBar1.Value += IIf(ToolStripProgressBar1.Value + 1 <= ToolStripProgressBar1.Maximum, 1, 0)
                        ToolStripProgressBar1.Invalidate()
                    Next
                End If

                ToolStripProgressBar1.Value += IIf(ToolStripProgressBar1.Value + 1 <= ToolStripProgressBar1.Maximum, 1, 0)
                ToolStripProgressBar1.Invalidate()
            Next

            If Fields <> "" And Column_Name <> "" Then

                Command = Nothing

                ' Rows are read from the local database through Connection and written into the
                ' template through ConnectionYedek.
                Command = New SQLiteCommand With {.Connection = Connection, .CommandType = CommandType.Text, .CommandText = "select " & Fields & " from " & TblName & ""}

                ' rd is a shared form field, so any reader still open from an earlier table is
                ' closed before it is replaced.
                If rd IsNot Nothing Then If Not rd.IsClosed Then rd.Close()

                If Command IsNot Nothing Then

                    rd = Nothing
                    rd = Command.ExecuteReader
                    If rd IsNot Nothing Then

                        If rd.HasRows Then

                            Do While rd.Read
                                Application.DoEvents()

                                Command1 = Nothing

                                Err.Clear()
                                ' The column list and the parameter list keep the same order, so
                                ' each value lands in its own column.
                                Command1 = New SQLiteCommand With {.Connection = ConnectionYedek, .CommandText = "insert into " & TblName & " (" & Fields & ") values (" & Column_Name & ")"}

                                If Err.Number = 0 And Command1 IsNot Nothing Then

                                    arColumns = Nothing
                                    ' Splitting "@Id, @Ad" on "," gives "@Id" and " @Ad". Trim
                                    ' removes the space, so the parameter name matches the one in
                                    ' the SQL text.
                                    arColumns = Split(Column_Name, ",")

                                    If arColumns IsNot Nothing Then

                                        For Each sCol In arColumns

                                            Dim cmCol As String = ""
                                            ' cmCol is derived from sCol through ReplaceStr with
                                            ' "@" and an empty string, and it is used as the
                                            ' reader column name.
                                            cmCol = ReplaceStr(sCol.ToString.Trim, "@", "", 1, -1, CompareMethod.Text)

                                            ' Values go in as they are: as parameters, text needs
                                            ' no quote replaced, and a NULL stays NULL.
                                            Command1.Parameters.AddWithValue(sCol.ToString.Trim, rd(cmCol))

                                            ToolStripProgressBar1.Value += IIf(ToolStripProgressBar1.Value + 1 <= ToolStripProgressBar1.Maximum, 1, 0)
                                            ToolStripProgressBar1.Invalidate()
                                        Next

                                        Err.Clear()
                                        ' No transaction is opened, so each insert is committed by
                                        ' itself as it runs.
                                        Dim Result As Object = Command1.ExecuteNonQuery
                                        If Err.Number <> 0 Then

                                            HrMs2 = ""
                                            WriteLog(Err, HrMs2 & IIf(HrMs2 <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(HrMs2 <> "", ")", ""), "")
                                            MsgBox("Veri tabanı güncelleştirme sırasında oluşan hatalar var..." & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")

                                            ' An insert failure abandons the update before any
                                            ' file is moved: QuitSub deletes the partly filled
                                            ' ElretoEmpty.db, and Elreto.db is left as it was.
                                            GoTo QuitSub

                                        End If

                                    End If
                                End If

                                ' Each row gets its own command, which is disposed once its insert
                                ' has run.
                                Command1.Dispose()

                                ToolStripProgressBar1.Value += IIf(ToolStripProgressBar1.Value + 1 <= ToolStripProgressBar1.Maximum, 1, 0)
                                ToolStripProgressBar1.Invalidate()

                            Loop

                        End If

                        If rd IsNot Nothing Then If Not rd.IsClosed Then rd.Close()

                    End If

                    Command.Dispose()

                End If


            End If

            ToolStripProgressBar1.Value += IIf(ToolStripProgressBar1.Value + 1 <= ToolStripProgressBar1.Maximum, 1, 0)
            ToolStripProgressBar1.Invalidate()

        Next

        ' The bar is filled, since the estimate and the steps taken can differ.
        ToolStripProgressBar1.Value = ToolStripProgressBar1.Maximum
        ToolStripProgressBar1.Invalidate()

        ' rd, Command and Command1 are form fields, so they are released here before the
        ' connections close.
        If rd IsNot Nothing Then
            rd.Close()
            rd.Dispose()
            rd = Nothing
        End If
        If Command IsNot Nothing Then
            Command.Dispose()
            Command = Nothing
        End If
        If Command1 IsNot Nothing Then
            Command1.Dispose()
            Command1 = Nothing
        End If

        ' Both connections are closed and the pools cleared so that no pooled handle keeps
        ' Elreto.db or ElretoEmpty.db open, which would make the moves below fail.
        Connection.Close()
        SQLiteConnection.ClearAllPools()
        Connection = Nothing

        ConnectionYedek.Close()
        SQLiteConnection.ClearAllPools()
        ConnectionYedek = Nothing

        ' File attributes are reset to Normal so that a read-only flag cannot block the delete and
        ' moves below.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") Then File.SetAttributes(AppPath & "\Elreto.db", FileAttributes.Normal)
        If My.Computer.FileSystem.FileExists(AppPath & "\ElretoYedek.db") Then File.SetAttributes(AppPath & "\ElretoYedek.db", FileAttributes.Normal)
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto_Eski_Sürüm.db") Then File.SetAttributes(AppPath & "\Elreto_Eski_Sürüm.db", FileAttributes.Normal)

        ' MoveFile fails when the target exists, so an older backup is removed first.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto_Eski_Sürüm.db") Then My.Computer.FileSystem.DeleteFile(AppPath & "\Elreto_Eski_Sürüm.db")

        ' The current database is kept as Elreto_Eski_Sürüm.db.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") Then My.Computer.FileSystem.MoveFile(AppPath & "\Elreto.db", AppPath & "\Elreto_Eski_Sürüm.db")

        ' The loop waits up to 10 seconds for Elreto.db to disappear, pumping messages as it
        ' waits. Math.Abs keeps a clock set backwards from stretching the wait.
        Dim StartTime As Object = Now


        Do
            Application.DoEvents()
        Loop Until My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") = False Or Math.Abs(DateDiff(DateInterval.Second, StartTime, Now)) >= 10

        ' If Elreto.db is still there, the update is abandoned: QuitSub discards the new copy, and
        ' Loading opens Elreto.db again.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") Then GoTo QuitSub

        ' The filled template copy becomes the new Elreto.db.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") = False Then My.Computer.FileSystem.MoveFile(AppPath & "\ElretoEmpty.db", AppPath & "\Elreto.db")

        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") Then

            If Connection IsNot Nothing Then
                If Connection.State <> ConnectionState.Closed Then
                    Connection.Close()
                End If
            End If
            SQLiteConnection.ClearAllPools()
            Connection = Nothing


            ' The new file is opened without the pooling options used for the template copy.
            Connection = New SQLiteConnection("Data Source=" & AppPath & "\Elreto.db" & ";Version=3;")

            Connection.Open()

            ' If the new database cannot be opened, the program cannot continue, so after logging
            ' it closes the form and ends.
            If Connection.State <> ConnectionState.Open Then
                HrMs2 = ""
                WriteLog(Err, HrMs2 & IIf(HrMs2 <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(HrMs2 <> "", ")", ""), "")
                MsgBox("Veri dosyasına erişilemiyor..." & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")

                Close()
                End
            End If

        End If

        ' Attributes are reset again on the files now in place. Both branches end at QuitSub.
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") Then File.SetAttributes(AppPath & "\Elreto.db", FileAttributes.Normal)
        If My.Computer.FileSystem.FileExists(AppPath & "\ElretoYedek.db") Then File.SetAttributes(AppPath & "\ElretoYedek.db", FileAttributes.Normal)
        If My.Computer.FileSystem.FileExists(AppPath & "\Elreto_Eski_Sürüm.db") Then File.SetAttributes(AppPath & "\Elreto_Eski_Sürüm.db", FileAttributes.Normal) : GoTo QuitSub

        GoTo QuitSub

QuitErr:

        ' On this path QuitErr logs Err and shows its description, then restores the status bar
        ' and timers.
        HrMs2 = ""
        WriteLog(Err, HrMs2 & IIf(HrMs2 <> "", "(", "") & MethodBase.GetCurrentMethod().Name & IIf(HrMs2 <> "", ")", ""), "")
        MsgBox("Veri tabanı güncelleştirmesi sırasında hata oluştu." & vbNewLine & vbNewLine & Err.Description, MsgBoxStyle.OkOnly, "Elreto Uzlaştırmacı Uygulaması")
        ' A move that failed after the connections were closed may leave the database under its
        ' backup name: it is put back, and Loading opens it again.
        If Connection Is Nothing Then If Not My.Computer.FileSystem.FileExists(AppPath & "\Elreto.db") Then My.Computer.FileSystem.MoveFile(AppPath & "\Elreto_Eski_Sürüm.db", AppPath & "\Elreto.db")

        ' Exit Sub below returns from here, so the QuitSub steps, which close ConnectionYedek and
        ' delete the template copy, do not run on this path.
        ToolStripProgressBar1.Visible = False
        StatusLabel4.Width = 65
        StatusLabel4.Text = ""
        StartTimers(Timers)

        Exit Sub

' This is the common exit. It runs both when no update is needed and after an update, and any
' ElretoEmpty.db still present is deleted.
QuitSub:

        ' ConnectionYedek is Nothing after a completed swap, so it is checked before its state is
        ' read.
        If ConnectionYedek IsNot Nothing Then If ConnectionYedek.State <> ConnectionState.Closed Then ConnectionYedek.Close()

        ' After a completed swap the template file has already become Elreto.db, so here it only
        ' exists when no update ran or the update was abandoned.
        If My.Computer.FileSystem.FileExists(AppPath & "\ElretoEmpty.db") Then My.Computer.FileSystem.DeleteFile(AppPath & "\ElretoEmpty.db")

        ToolStripProgressBar1.Visible = False
        StatusLabel4.Width = 65
        StatusLabel4.Text = ""

        ' Timers stopped at the start are restarted on every path that reaches this exit.
        StartTimers(Timers)

    End Sub

End Class
