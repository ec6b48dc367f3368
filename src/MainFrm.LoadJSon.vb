Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.ListView
Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Support.UI
Imports System.Drawing.Imaging

Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the tree in tv by counting the leading tabs on each line, so the text must be
    ''' indented with one tab per nesting level. One-tab keys become group nodes and two-tab keys
    ''' become subgroups. Four-tab fields describe one document and six-tab fields one attachment. A
    ''' line containing son20Evrak ends this pass and starts the recent-documents branch, whose
    ''' levels sit one tab shallower.
    ''' </summary>
    Private Sub LoadJSon(ByVal jsonstr As String, tv As System.Windows.Forms.TreeView, ByVal gTC As String,
                         ByVal gDosyaID As String)
        ' Any runtime error moves on to the next statement. A bad line, a missing cell or an index
        ' past the end of rows therefore does not stop the build, and nodes added before the error
        ' stay in the tree.
        On Error Resume Next
        ' Root lines join the top-level nodes of tv. Those are the groups built in the first pass
        ' and the "Son Eklenen 20 Evrak" branch added after Label5, and all of them go straight
        ' into tv.Nodes.
        tv.ShowRootLines = True
        ' Evraks receives the evrakTypes text of the matching listing row, and only the type
        ' lookups read it. When no row matches, it stays empty. Every lookup then finds nothing,
        ' documents keep the generic icon, and attachments keep whatever icname already held.
        Dim Evraks = ""
        ' evrakId is the first part of every lookup key, which is built as evrakId=id= before
        ' Evraks is searched. It is read from the same listing row as Evraks, so the prefix and
        ' the type list always come from one entry.
        Dim evrakId = ""
        Dim evrakSecilMi = -1
        ' These variables are declared As Object and hold strings and numbers, so their
        ' comparisons and arithmetic are resolved at run time. nodeText, ggEvrakId, icname,
        ' dosyaId and the ND node fields carry state from one nested loop to the next and on to
        ' Label2 and Label7. Where each is set or cleared therefore decides what ends up in a
        ' node.
        Dim icname, sfname, nodeText, dosyaId, ggEvrakId, evrakId2, rowText, tvis, ht, cx, xyz, ggEvrakId2, evrakId3, rowsek As Object
        Dim rows() As String
        ' j is the character position shared by every leading-tab count in this method. Each count
        ' restarts it at 1, so no count depends on an earlier one. The count is j - 1 at the first
        ' character that is not a tab.
        Dim j As Integer
        ' Finds the listing row for this person and file. Its evrakTypes text supplies the icon
        ' types, and its index is reused for the mahkeme check. If no row matches, evrakSecilMi
        ' stays -1.
        For k As Integer = 0 To Me.DosyaList.ListObject.Rows.Count - 1
            ' Lets the form process pending messages while the list is scanned.
            System.Windows.Forms.Application.DoEvents()
            ' And evaluates both comparisons, and Convert.ToString turns a Nothing or DBNull cell
            ' into an empty string. A row with a missing tcme or dosyaId therefore fails the match
            ' instead of raising an error.
            If Convert.ToString(Me.DosyaList.ListObject.Rows(k).Cells("tcme").Value) = gTC And _
            Convert.ToString(Me.DosyaList.ListObject.Rows(k).Cells("dosyaId").Value) = gDosyaID Then
                ' These reads call ToString on the cell value directly. If a value is Nothing, On
                ' Error Resume Next passes over the error and the assignment does not happen, so
                ' the variable keeps its empty start value. An evrakId left empty this way is then
                ' replaced by gDosyaID in the step below.
                Evraks = Me.DosyaList.ListObject.Rows(k).Cells("evrakTypes").Value.ToString.Trim
                evrakId = Me.DosyaList.ListObject.Rows(k).Cells("evrakQueryId").Value.ToString.Trim
                ' An empty evrakQueryId falls back to gDosyaID as the prefix for every lookup in
                ' Evraks.
                If evrakId.ToString.Trim = "" Then
                    evrakId = gDosyaID
                End If
                ' The index is kept rather than the cell value, so each later mahkeme check reads
                ' the cell again at the moment it runs. Exit For keeps the first matching row, and
                ' later rows with the same person and file are never looked at.
                evrakSecilMi = k
                Exit For
            End If
        Next
        ' The generic icon is loaded first, so the fallback key exists before any node refers to
        ' it.
        icname = "generic"
        ' Here icname is always "generic". Every IIf therefore picks icname itself, and the
        ' temporary file is AppPath\generic.generic. Because of the ContainsKey test, the write,
        ' query and delete run only while ImageList1 has no image under that key, so later builds
        ' reuse the stored icon without touching the disk.
        If Not ImageList1.Images.ContainsKey(IIf(icname = "", "generic", icname)) Then
            shinfo = New SHFILEINFO
            ' The file has to exist when it is queried. The only flag passed is SHGFI_ICON,
            ' without SHGFI_USEFILEATTRIBUTES, so SHGetFileInfo looks at the real path instead of
            ' using only the FILE_ATTRIBUTE_NORMAL argument.
            System.IO.File.WriteAllText(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname), "1")
            ' cbFileInfo is given as Marshal.SizeOf(shinfo), the unmanaged size of the structure,
            ' so the API knows how much of shinfo it may fill. shinfo has just been recreated, so
            ' hIcon holds no handle from an earlier lookup when the call returns.
            SHGetFileInfo(CStr(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname)), _
            FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON)
            ' The temporary file is removed right after the query. What gets stored is the icon
            ' handle returned in shinfo.hIcon, not the file.
            My.Computer.FileSystem.DeleteFile(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname))
            ' The image is stored under the same key that nodes later give as ImageKey and
            ' SelectedImageKey. A node whose key has no stored image shows no icon, so each icon
            ' is added before any node names its key.
            ImageList1.Images.Add(IIf(icname = "", "generic", icname), System.Drawing.Icon.FromHandle(shinfo.hIcon))
            ' SHGetFileInfo with SHGFI_ICON gives the caller an icon handle that must be released
            ' with DestroyIcon. The release comes after Images.Add because the Icon built by
            ' FromHandle still refers to that handle.
            DestroyIcon(CLng(shinfo.hIcon))
            ' A fresh shinfo after each lookup means no handle that DestroyIcon has already
            ' released is left in the structure for a later block to read.
            shinfo = New SHFILEINFO
        End If
        ' The Windows folder path is queried only for its folder icon, which is stored under the
        ' key "folder".
        sfname = Environment.GetFolderPath(Environment.SpecialFolder.Windows)
        If Not ImageList1.Images.ContainsKey("folder") Then
            shinfo = New SHFILEINFO
            ' The query runs on an existing folder path, so no temporary file is written or
            ' deleted. The icon is added under the fixed key "folder", which every group, subgroup
            ' and recent-branch root node uses.
            SHGetFileInfo(CStr(sfname), FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON)
            ImageList1.Images.Add("folder", System.Drawing.Icon.FromHandle(shinfo.hIcon))
            DestroyIcon(CLng(shinfo.hIcon))
            shinfo = New SHFILEINFO
        End If
        icname = "folder"
        ' The tree is emptied before the empty-input test below, so an empty or blank jsonstr
        ' still clears whatever tree was shown before the call.
        tv.Nodes.Clear()
        ' Empty or whitespace-only input leaves the tree cleared, although the icons above are
        ' still loaded.
        If jsonstr.Trim = "" Then Exit Sub
        ' cnt holds the leading-tab count of the line in str. Every depth test reads it right
        ' after it is computed, and the count is redone for each line read.
        Dim cnt As Integer = 0
        Dim str As String = ""
        ' row is the only index into rows for the whole method. Every nested loop reads and
        ' advances this same variable, so when an inner loop stops, the loop around it carries on
        ' from the line where it stopped instead of going back over lines already handled.
        Dim row As Integer = 0
        ' çeşitli yazı kaymalarını ayarlayıp, parametreleri gruplandırmaya yarar
        rows = jsonstr.Split(vbCrLf)
        cx = 0
        str = ""
        ' cx receives the leading-tab count of the second line, counted the same way as cnt below.
        ' A line made only of tabs, or an empty one, leaves it at 0.
        str = rows(1).Replace(vbLf, "")
        For j = 1 To str.Length
            If Mid(str, j, 1) <> vbTab Then
                cx = j - 1
                Exit For
            End If
        Next
        ' Entering at Label4 runs the bound check before any line is read. The check is row <=
        ' upper bound - 2. With a two-line text the upper bound is 1, so 0 <= -1 fails, nothing is
        ' read, and control goes straight on to Label5.
        GoTo Label4
Label0:
        ' Label0 is the top of the group loop. Each pass looks at rows(row) for a one-tab key
        ' line. A line that opens no group drops through to the step that advances row just before
        ' Label4.
        str = ""
        ' String.Split receives only the first character of vbCrLf here, so the text splits at
        ' carriage returns. Every line after the first still begins with its line feed, which this
        ' Replace removes before the tabs are counted.
        str = rows(row).Replace(vbLf, "")
        ' The test ignores case and looks at the whole line, so the text son20Evrak anywhere in a
        ' line ends the first pass, whether it is in a key or a value and at any depth. The same
        ' test is repeated at each deeper level, so the jump to Label5 can happen from inside any
        ' nested loop.
        If InStr(1, str, "son20Evrak", vbTextCompare) > 0 Then GoTo Label5
        cnt = 0
        ' cnt becomes the number of leading tabs. For two tabs followed by "tur": "x", the first
        ' non-tab character is at j = 3, so cnt = 2. A blank line, or one made only of tabs,
        ' leaves cnt at 0.
        For j = 1 To str.Length
            If Mid(str, j, 1) <> vbTab Then
                cnt = j - 1
                Exit For
            End If
        Next
        ' Only one-tab lines can open a group. Lines at other depths met at this level, such as
        ' the outer brace at depth zero, produce nothing and are passed over one at a time.
        If cnt = 1 Then
            ' Lines that hold only a bracket, brace or comma carry no key and are skipped.
            If (str.Trim <> "" And str.Trim <> "{" And str.Trim <> "}" And str.Trim <> "[" And str.Trim <> "]" _
            And str.Trim <> "," And str.Trim <> "}," And str.Trim <> "],") Then
                nodeText = ""
                ' Strips quotes, the quote-colon pair and brackets, so a key line such as
                ' "tumEvraklar": { becomes tumEvraklar.
                nodeText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """:", ""), """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                ' A line that becomes empty once quotes and brackets are removed adds no group,
                ' and row is then advanced by the step before Label4.
                If nodeText <> "" Then
                    ' The node key is the display text too, so any lookup by key must use
                    ' "Dosyadaki Tüm Evraklar".
                    If nodeText = "tumEvraklar" Then nodeText = "Dosyadaki Tüm Evraklar"
                    ' ND1 becomes the current group. Every subgroup created below is added to it
                    ' until a later one-tab line sends control back to Label0 and ND1 is replaced
                    ' by the next group.
                    ND1 = tv.Nodes.Add(nodeText, nodeText)
                    ND1.ImageKey = "folder"
                    ND1.SelectedImageKey = "folder"
                    ' Goes through Label3, which checks the row bound before Label1 reads the next
                    ' line.
                    row = row + 1
                    GoTo Label3
' Label1 is the top of the loop inside a group. It is reached from Label3 after the bound check.
' It is also reached from the subgroup loop when a line at two tabs or fewer ends the current
' subgroup, and in that case the same row is read again here.
Label1:
                    str = ""
                    str = rows(row).Replace(vbLf, "")
                    If InStr(1, str, "son20Evrak", vbTextCompare) > 0 Then GoTo Label5
                    cnt = 0
                    For j = 1 To str.Length
                        If Mid(str, j, 1) <> vbTab Then
                            cnt = j - 1
                            Exit For
                        End If
                    Next
                    ' Two-tab key lines open subgroups of ND1. Other two-tab lines, such as a
                    ' bracket on its own, fall through to the advance before Label3.
                    If cnt = 2 Then
                        If (str.Trim <> "" And str.Trim <> "{" And str.Trim <> "}" And str.Trim <> "[" And str.Trim <> "]" _
                        And str.Trim <> "," And str.Trim <> "}," And str.Trim <> "],") Then
                            nodeText = ""
                            nodeText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """:", ""), """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                            If nodeText <> "" Then
                                ' Subgroups are added by text alone, with no key, unlike groups.
                                ' ND2 becomes the parent for every document node created until the
                                ' next subgroup starts.
                                ND2 = ND1.Nodes.Add(nodeText)
                                ND2.ImageKey = "folder"
                                ND2.SelectedImageKey = "folder"
                                ' Clearing dosyaId here is what limits the repeat test to one
                                ' subgroup. The same document id may appear once under each
                                ' subgroup, but only once within it.
                                dosyaId = ""
                                ' row moves past the subgroup's key line, so the loop below begins
                                ' with the first line inside the subgroup.
                                row = row + 1
                                ' The last two lines, normally the closing brackets of the whole
                                ' text, are never read. With 100 lines the upper bound is 99, so
                                ' rows 0 to 97 are examined.
                                Do While row <= rows.GetUpperBound(0) - 2
                                    str = ""
                                    str = rows(row).Replace(vbLf, "")
                                    If InStr(1, str, "son20Evrak", vbTextCompare) > 0 Then GoTo Label5
                                    cnt = 0
                                    For j = 1 To str.Length
                                        If Mid(str, j, 1) <> vbTab Then
                                            cnt = j - 1
                                            Exit For
                                        End If
                                    Next
                                    ' A four-tab key line inside a subgroup is the first field of
                                    ' a document object. Three-tab lines are that object's braces
                                    ' and are passed over.
                                    If cnt = 4 Then
                                        If (str.Trim <> "" And str.Trim <> "{" And str.Trim <> "}" And str.Trim <> "[" And str.Trim <> "]" _
                                        And str.Trim <> "," And str.Trim <> "}," And str.Trim <> "],") Then
                                            nodeText = ""
                                            ' nodeText is used here only to check that the line
                                            ' holds something besides quotes and brackets. It is
                                            ' cleared right after, before any field of the
                                            ' document is read.
                                            nodeText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """:", ""), """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                            If nodeText <> "" Then
                                                ' Per-document state is reset before the fields are
                                                ' read. nodeText stays empty until a tur line adds a
                                                ' node, so Label2 acts only on documents that got
                                                ' one. evrakId2 must come from this document's own
                                                ' evrakId line, and icname falls back to generic.
                                                ' ND3 = Nothing keeps six-tab lines met before the
                                                ' tur line from being attached to the previous
                                                ' document.
                                                nodeText = ""
                                                ggEvrakId = ""
                                                icname = "generic"
                                                evrakId2 = ""
                                                ND3 = Nothing
                                                ' The inner loop starts on the same row, so the
                                                ' document's first field is collected too. It runs
                                                ' until a line shallower than four tabs closes the
                                                ' document object.
                                                Do While row <= rows.GetUpperBound(0) - 2
                                                    str = ""
                                                    str = rows(row).Replace(vbLf, "")
                                                    ' From this loop on, a son20Evrak line jumps
                                                    ' straight to Label5 and so passes over Label2. A
                                                    ' document still being read at that point keeps its
                                                    ' node but gets no tooltip and none of the name
                                                    ' lookups.
                                                    If InStr(1, str, "son20Evrak", vbTextCompare) > 0 Then GoTo Label5
                                                    cnt = 0
                                                    For j = 1 To str.Length
                                                        If Mid(str, j, 1) <> vbTab Then
                                                            cnt = j - 1
                                                            Exit For
                                                        End If
                                                    Next
                                                    If cnt = 4 Then
                                                        If (str.Trim <> "" And str.Trim <> "{" And str.Trim <> "}" And str.Trim <> "[" And str.Trim <> "]" _
                                                        And str.Trim <> "," And str.Trim <> "}," And str.Trim <> "],") Then
                                                            ' rowText serves only the tests below. The tooltip
                                                            ' line appended to ggEvrakId is built again from str
                                                            ' through the same chain of replacements, so both
                                                            ' hold the same text.
                                                            rowText = ""
                                                            ' Unlike nodeText, the colon is kept here so key and
                                                            ' value stay apart. "evrakId": 123, becomes evrakId:
                                                            ' 123, and the trailing comma is handled by the step
                                                            ' below.
                                                            rowText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                            If rowText <> "" Then
                                                                ' ekEvrakListesi and isYetkili lines are left out of
                                                                ' the tooltip. The attachment list is handled below.
                                                                If InStr(1, rowText, "ekEvrakListesi", vbTextCompare) <= 0 And InStr(1, rowText, "isYetkili", vbTextCompare) <= 0 Then
                                                                    ' Fields are joined with CRLF, one per tooltip line.
                                                                    ' For the lines "evrakId": 102, and "tur":
                                                                    ' "Dilekçe", the first appends evrakId: 102, and its
                                                                    ' trailing comma is then cut. The second adds a CRLF
                                                                    ' and tur: Dilekçe, whose quote-comma pair the
                                                                    ' replacements have already removed.
                                                                    ggEvrakId = ggEvrakId & IIf(ggEvrakId <> "", vbCrLf, "") & Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                                End If
                                                                ' Unquoted values such as numbers keep their
                                                                ' trailing comma after the quote-comma pair is
                                                                ' stripped, so it is cut from the end. Only the line
                                                                ' just appended can end in one.
                                                                If Strings.Right(ggEvrakId, 1) = "," Then
                                                                    ggEvrakId = Strings.Left(ggEvrakId, ggEvrakId.ToString.Length - 1).Trim
                                                                End If
                                                                ' Under a case-insensitive search, ggEvrakId lines
                                                                ' also contain "evrakId:", so the second test keeps
                                                                ' them out.
                                                                If InStr(1, rowText, "evrakId:", vbTextCompare) > 0 And InStr(1, rowText, "ggevrakId:", vbTextCompare) <= 0 Then
                                                                    ' Replace ignores case and removes every occurrence
                                                                    ' of the key, so only the value is left in evrakId2.
                                                                    ' That value then feeds both the repeat test and the
                                                                    ' type lookup.
                                                                    evrakId2 = Replace(rowText, "evrakId:", "", 1, -1, vbTextCompare).Trim
                                                                    ' dosyaId holds a comma-separated list of the
                                                                    ' document ids already shown under the current
                                                                    ' subgroup, and it is reset for each subgroup.
                                                                    ' Wrapping both sides in commas stops 12 matching
                                                                    ' inside 112. With "5,12" and id "12", ",5,12,"
                                                                    ' contains ",12,", so the document counts as a
                                                                    ' repeat.
                                                                    If InStr(1, "," & dosyaId & ",", "," & evrakId2 & ",") <= 0 Then
                                                                        ' The id is appended with a comma only between
                                                                        ' entries, which matches the commas the test above
                                                                        ' wraps around both sides.
                                                                        dosyaId = dosyaId & IIf(dosyaId <> "", ",", "") & evrakId2
                                                                    Else
                                                                        ' For a repeated id, rows advance until a line with
                                                                        ' fewer than four tabs, and the rest of the document
                                                                        ' is dropped. Every exit from this skip then
                                                                        ' continues at Label2. There, the tooltip step runs
                                                                        ' only if tur came before evrakId, because nodeText
                                                                        ' is still empty otherwise.
                                                                        Do
                                                                            str = ""
                                                                            str = rows(row).Replace(vbLf, "")
                                                                            cnt = 0
                                                                            For j = 1 To str.Length
                                                                                If Mid(str, j, 1) <> vbTab Then
                                                                                    cnt = j - 1
                                                                                    If cnt < 4 Then
                                                                                        ' GoTo Label2 leaves both the skip loop and the
                                                                                        ' document loop at once. row still points at the
                                                                                        ' shallower line, and the advance that follows the
                                                                                        ' tooltip step then passes over it.
                                                                                        GoTo Label2
                                                                                    Else
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            Next
                                                                            ' Each line at four tabs or deeper belongs to the
                                                                            ' repeated document, its attachment list included,
                                                                            ' and is passed over without adding a node.
                                                                            row = row + 1
                                                                        Loop While cnt >= 4
                                                                        ' This is reached only when the Loop While test
                                                                        ' fails, which happens on a blank or all-tab line.
                                                                        ' There the tab count stays 0 and row moves past the
                                                                        ' line. Exit Do then leaves the document loop, so
                                                                        ' control still reaches Label2.
                                                                        Exit Do
                                                                    End If
                                                                End If
                                                                ' Only the tur field names the document node. A
                                                                ' document with no tur line gets no node and no
                                                                ' tooltip.
                                                                If InStr(1, rowText, "tur:", vbTextCompare) > 0 Then
                                                                    nodeText = ""
                                                                    ' The value after tur: becomes the node text. "tur":
                                                                    ' "Dilekçe", is reduced to tur: Dilekçe and then to
                                                                    ' Dilekçe. The same nodeText is tested later for the
                                                                    ' notification words, for the document and for each
                                                                    ' of its attachments.
                                                                    nodeText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", ""), "tur:", "", 1, -1, vbTextCompare).Trim
                                                                    If nodeText <> "" Then
                                                                        ' The type lookup needs the document's evrakId to
                                                                        ' appear before its tur line. Otherwise icname stays
                                                                        ' generic.
                                                                        If evrakId2 <> "" Then
                                                                            ' Evraks holds entries of the form prefix=id=type,
                                                                            ' where the type runs to the next semicolon or to
                                                                            ' the end. With Evraks "55=101=pdf;55=102=udf;",
                                                                            ' evrakId "55" and evrakId2 "102", the key "55=102="
                                                                            ' starts at 12, so tvis = 12 + 7 = 19. The next ";"
                                                                            ' is at 22, and Mid(Evraks, 19, 3) gives udf.
                                                                            tvis = InStr(1, Evraks, evrakId & "=" & evrakId2 & "=", vbTextCompare)
                                                                            If tvis > 0 Then
                                                                                tvis = tvis + Len(evrakId & "=" & evrakId2 & "=")
                                                                                ht = InStr(tvis, Evraks, ";", vbTextCompare)
                                                                                If ht > 0 Then
                                                                                    ' LCase makes both the stored image key and the
                                                                                    ' temporary file's extension lower-case. PDF and pdf
                                                                                    ' written in Evraks therefore lead to the same file
                                                                                    ' name and the same icon.
                                                                                    icname = LCase(ReplaceStr(ReplaceStr(Mid(Evraks, tvis, ht - tvis).Trim, "=", "", 1, -1, vbTextCompare), ";", "", 1, -1, vbTextCompare))
                                                                                Else
                                                                                    icname = LCase(ReplaceStr(ReplaceStr(Mid(Evraks, tvis).Trim, "=", "", 1, -1, vbTextCompare), ";", "", 1, -1, vbTextCompare))
                                                                                End If
                                                                                ' An empty type falls back to the generic icon.
                                                                                If icname = "" Then icname = "generic"
                                                                            End If
                                                                        End If
                                                                        ' The shell reports the icon registered for a file's
                                                                        ' extension. So a one-byte file named after the type
                                                                        ' (for pdf, AppPath\pdf.pdf) is written, queried and
                                                                        ' deleted at once. The icon is kept in ImageList1
                                                                        ' under the type name, so each type touches the disk
                                                                        ' only the first time it is seen.
                                                                        If Not ImageList1.Images.ContainsKey(IIf(icname = "", "generic", icname)) Then
                                                                            shinfo = New SHFILEINFO
                                                                            System.IO.File.WriteAllText(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname), "1")
                                                                            SHGetFileInfo(CStr(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname)), _
                                                                            FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON)
                                                                            My.Computer.FileSystem.DeleteFile(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname))
                                                                            ImageList1.Images.Add(IIf(icname = "", "generic", icname), System.Drawing.Icon.FromHandle(shinfo.hIcon))
                                                                            DestroyIcon(CLng(shinfo.hIcon))
                                                                            shinfo = New SHFILEINFO
                                                                        End If
                                                                        ' ND3 becomes the document node under the current
                                                                        ' subgroup. Later attachments are added to it, and
                                                                        ' Label2 writes its tooltip. A second tur line in
                                                                        ' the same document would add another node and move
                                                                        ' both of these to it.
                                                                        ND3 = ND2.Nodes.Add(nodeText)
                                                                        ND3.ImageKey = icname
                                                                        ND3.SelectedImageKey = icname
                                                                    End If
                                                                End If
                                                                ' Each element of the ekEvrakListesi array becomes
                                                                ' an "Ek n" child of the current document node,
                                                                ' numbered from 1 within that document.
                                                                If InStr(1, rowText, "ekEvrakListesi:", vbTextCompare) > 0 Then
                                                                    ' xyz numbers the attachments of this list only. It
                                                                    ' supplies both the node text Ek n and the sira
                                                                    ' value in the attachment's tooltip.
                                                                    xyz = 1
                                                                    ggEvrakId2 = ""
                                                                    ' row steps past the ekEvrakListesi line itself, so
                                                                    ' the attachment loop starts at the line after it.
                                                                    row = row + 1
                                                                    Do While row <= rows.GetUpperBound(0) - 2
                                                                        str = ""
                                                                        str = rows(row).Replace(vbLf, "")
                                                                        If InStr(1, str, "son20Evrak", vbTextCompare) > 0 Then GoTo Label5
                                                                        cnt = 0
                                                                        For j = 1 To str.Length
                                                                            If Mid(str, j, 1) <> vbTab Then
                                                                                cnt = j - 1
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                        ' Each attachment object is expected to hold exactly
                                                                        ' three six-tab lines, with its evrakId on the
                                                                        ' second. The first two lines go into the tooltip
                                                                        ' and the third is read but not shown. Any further
                                                                        ' six-tab line inside the same object would start
                                                                        ' another "Ek" node.
                                                                        If cnt = 6 And ND3 IsNot Nothing Then
                                                                            ' Per-attachment state is cleared, so no field of
                                                                            ' the previous attachment carries over into this
                                                                            ' tooltip or id.
                                                                            ND4 = Nothing
                                                                            evrakId3 = ""
                                                                            ggEvrakId2 = ""
                                                                            ' ggEvrakId2 was cleared just above, so the IIf adds
                                                                            ' no leading CRLF and the first six-tab line starts
                                                                            ' the tooltip.
                                                                            ggEvrakId2 = ggEvrakId2 & IIf(ggEvrakId2 <> "", vbCrLf, "") & Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                                            If Strings.Right(ggEvrakId2, 1) = "," Then
                                                                                ggEvrakId2 = Strings.Left(ggEvrakId2, ggEvrakId2.ToString.Length - 1).Trim
                                                                            End If
                                                                            ' The second and third lines are read without
                                                                            ' checking their tab count or the row bound. This
                                                                            ' code therefore requires each attachment object to
                                                                            ' follow the three-line layout exactly.
                                                                            row = row + 1
                                                                            str = ""
                                                                            str = rows(row).Replace(vbLf, "")
                                                                            ggEvrakId2 = ggEvrakId2 & IIf(ggEvrakId2 <> "", vbCrLf, "") & Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                                            If Strings.Right(ggEvrakId2, 1) = "," Then
                                                                                ggEvrakId2 = Strings.Left(ggEvrakId2, ggEvrakId2.ToString.Length - 1).Trim
                                                                            End If
                                                                            rowsek = ""
                                                                            rowsek = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                                            ' The attachment's id is taken from the second line
                                                                            ' only, with the evrakId: key removed regardless of
                                                                            ' case. It is then used for the type lookup below.
                                                                            evrakId3 = Replace(rowsek, "evrakId:", "", 1, -1, vbTextCompare).Trim
                                                                            row = row + 1
                                                                            str = ""
                                                                            str = rows(row).Replace(vbLf, "")
                                                                            ' sira is the attachment's position in this
                                                                            ' document's list, starting at 1.
                                                                            ggEvrakId2 = ggEvrakId2 & IIf(ggEvrakId2 <> "", vbCrLf, "") & "sira: " & xyz
                                                                            If Strings.Right(ggEvrakId2, 1) = "," Then
                                                                                ggEvrakId2 = Strings.Left(ggEvrakId2, ggEvrakId2.ToString.Length - 1).Trim
                                                                            End If
                                                                            ' When the attachment's id has no entry in Evraks,
                                                                            ' icname keeps the type last set for the parent
                                                                            ' document or for a previous attachment.
                                                                            If evrakId3 <> "" Then
                                                                                tvis = InStr(1, Evraks, evrakId & "=" & evrakId3 & "=", vbTextCompare)
                                                                                If tvis > 0 Then
                                                                                    tvis = tvis + Len(evrakId & "=" & evrakId3 & "=")
                                                                                    ht = InStr(tvis, Evraks, ";", vbTextCompare)
                                                                                    If ht > 0 Then
                                                                                        icname = LCase(ReplaceStr(ReplaceStr(Mid(Evraks, tvis, ht - tvis).Trim, "=", "", 1, -1, vbTextCompare), ";", "", 1, -1, vbTextCompare))
                                                                                    Else
                                                                                        icname = LCase(ReplaceStr(ReplaceStr(Mid(Evraks, tvis).Trim, "=", "", 1, -1, vbTextCompare), ";", "", 1, -1, vbTextCompare))
                                                                                    End If
                                                                                    If icname = "" Then icname = "generic"
                                                                                End If
                                                                            End If
                                                                            ' This is the same one-time icon load as for
                                                                            ' documents. If icname still names a type loaded
                                                                            ' earlier, nothing is written or queried.
                                                                            If Not ImageList1.Images.ContainsKey(IIf(icname = "", "generic", icname)) Then
                                                                                shinfo = New SHFILEINFO
                                                                                System.IO.File.WriteAllText(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname), "1")
                                                                                SHGetFileInfo(CStr(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname)), _
                                                                                FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON)
                                                                                My.Computer.FileSystem.DeleteFile(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname))
                                                                                ImageList1.Images.Add(IIf(icname = "", "generic", icname), System.Drawing.Icon.FromHandle(shinfo.hIcon))
                                                                                DestroyIcon(CLng(shinfo.hIcon))
                                                                                shinfo = New SHFILEINFO
                                                                            End If
                                                                            ' Attachment nodes are named Ek 1, Ek 2 and so on,
                                                                            ' numbered by xyz within the current document. They
                                                                            ' have no key.
                                                                            ND4 = ND3.Nodes.Add("Ek " & xyz)
                                                                            ' The attachment tooltip is relabelled with the same
                                                                            ' replacements, in the same order, as the document
                                                                            ' tooltip at Label2. An attachment's evrakId line
                                                                            ' reads as Evrak ID, and the added sira: 1 becomes
                                                                            ' Sıra: 1.
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "anaEvrakId", "Ana Evrak ID", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "ggEvrakId", "Evrak GID", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "evrakId", "Evrak ID", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "dosyaId", "Dosya ID", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "birimEvrakNo", "Evrak No", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "onaylandigiTarih", "Onay Tarihi", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "gonderenDosyaNo", "G.Dosya No", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "gonderenYerKisi", "G.Yer/Kişi", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "sistemeGonderildigiTarih", "G.Tarih", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "tur", "Tür", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "tip", "Tip", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "aciklama", "Açıklama", 1, -1, vbTextCompare)
                                                                            ggEvrakId2 = Replace(ggEvrakId2, "sira", "Sıra", 1, -1, vbTextCompare).Trim
                                                                            ND4.ToolTipText = ggEvrakId2
                                                                            ND4.ImageKey = icname
                                                                            ND4.SelectedImageKey = icname
                                                                            ' For notification documents, whose type text
                                                                            ' contains "Tebli" together with "Kapalı" or "Açık",
                                                                            ' the postal tracking number is put at the top of
                                                                            ' the tooltip. The InStr test keeps it from being
                                                                            ' added twice.
                                                                            If (InStr(1, nodeText, "Kapalı", vbTextCompare) > 0 And InStr(1, nodeText, "Tebli", vbTextCompare) > 0) Or (InStr(1, nodeText, "Açık", vbTextCompare) > 0 And InStr(1, nodeText, "Tebli", vbTextCompare) > 0) Then
                                                                                ' nodeText still holds the parent document's type
                                                                                ' here, so the parent decides whether an attachment
                                                                                ' counts as a notification. GetOnlyTakipNo receives
                                                                                ' the attachment node, and a blank result leaves the
                                                                                ' tooltip unchanged.
                                                                                Dim tkno As String = GetOnlyTakipNo(ND4)
                                                                                If tkno.Trim <> "" Then
                                                                                    If InStr(1, ND4.ToolTipText, "PTT Gönderi No:" & tkno, vbTextCompare) <= 0 Then ND4.ToolTipText = "PTT Gönderi No:" & tkno & vbCrLf & ND4.ToolTipText
                                                                                End If
                                                                            End If
                                                                            ' GetSavcıName and then GetGönderenSavcıName receive
                                                                            ' gTC, gDosyaID and the node only after its tooltip,
                                                                            ' icon and any tracking-number line have been set.
                                                                            GetSavcıName(gTC, gDosyaID, ND4)
                                                                            GetGönderenSavcıName(gTC, gDosyaID, ND4)
                                                                            ' The mahkeme cell of the selected listing row
                                                                            ' decides whether GetAnaBaba is called for this
                                                                            ' node.
                                                                            If evrakSecilMi >= 0 AndAlso Me.DosyaList.ListObject.Rows(CInt(evrakSecilMi)).Cells("mahkeme").Value.ToString <> "" Then
                                                                                GetAnaBaba(gTC, gDosyaID, ND4)
                                                                            End If
                                                                            ' xyz grows only when a node is created, so the Ek
                                                                            ' numbers stay consecutive even when lines in
                                                                            ' between are passed over.
                                                                            xyz = xyz + 1
                                                                        ElseIf cnt < 5 Then
                                                                            ' Fewer than five tabs marks the array's closing
                                                                            ' bracket. The row + 1 after this loop steps over
                                                                            ' it.
                                                                            Exit Do
                                                                        End If
                                                                        ' Trace for one attachment starting at row r. The
                                                                        ' two inner steps move row to r + 2, and this step
                                                                        ' moves it to r + 3, the object's five-tab closing
                                                                        ' line. That line matches neither test and is passed
                                                                        ' over, as is a five-tab opening brace that follows,
                                                                        ' so the next six-tab line starts the next Ek node.
                                                                        row = row + 1
                                                                    Loop
                                                                End If
                                                            End If
                                                        End If
                                                    ElseIf cnt < 4 Then
                                                        ' A line shallower than four tabs closes the
                                                        ' document object.
                                                        Exit Do
                                                    End If
                                                    ' Moves on to the next field of the document. A line
                                                    ' at four tabs or deeper that is neither a key line
                                                    ' nor handled above, such as a five-tab line outside
                                                    ' an attachment list, is passed over.
                                                    row = row + 1
                                                Loop
Label2:
                                                ' Reached after a document ends or after a repeated
                                                ' id is skipped. nodeText is non-empty only when a
                                                ' node was added for this document.
                                                If nodeText <> "" Then
                                                    ' Order matters: anaEvrakId and ggEvrakId are
                                                    ' renamed before evrakId. Otherwise the shorter key
                                                    ' would be replaced inside them, and ggEvrakId would
                                                    ' become ggEvrak ID. The replacements are
                                                    ' case-insensitive and run over the whole text,
                                                    ' values included.
                                                    ggEvrakId = Replace(ggEvrakId, "anaEvrakId", "Ana Evrak ID", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "ggEvrakId", "Evrak GID", 1, -1, vbTextCompare)
                                                    ' Worked example: the tooltip evrakId: 102, CRLF,
                                                    ' tur: Dilekçe becomes Evrak ID: 102, CRLF, Tür:
                                                    ' Dilekçe.
                                                    ggEvrakId = Replace(ggEvrakId, "evrakId", "Evrak ID", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "dosyaId", "Dosya ID", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "birimEvrakNo", "Evrak No", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "onaylandigiTarih", "Onay Tarihi", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "gonderenDosyaNo", "G.Dosya No", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "gonderenYerKisi", "G.Yer/Kişi", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "sistemeGonderildigiTarih", "G.Tarih", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "tur", "Tür", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "tip", "Tip", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "aciklama", "Açıklama", 1, -1, vbTextCompare)
                                                    ggEvrakId = Replace(ggEvrakId, "sira", "Sıra", 1, -1, vbTextCompare).Trim
                                                    ' nodeText is non-empty only after a tur line added
                                                    ' ND3 for this document, so ND3 here is that
                                                    ' document's node.
                                                    ND3.ToolTipText = ggEvrakId
                                                    ' The tracking-number step and the three lookups
                                                    ' that follow run for the document node in the same
                                                    ' order as for each attachment node. The attachments
                                                    ' were handled inside the loop above, so they
                                                    ' receive these calls before their parent does.
                                                    If (InStr(1, nodeText, "Kapalı", vbTextCompare) > 0 And InStr(1, nodeText, "Tebli", vbTextCompare) > 0) Or (InStr(1, nodeText, "Açık", vbTextCompare) > 0 And InStr(1, nodeText, "Tebli", vbTextCompare) > 0) Then
                                                        Dim tkno As String = GetOnlyTakipNo(ND3)
                                                        If tkno.Trim <> "" Then
                                                            If InStr(1, ND3.ToolTipText, "PTT Gönderi No:" & tkno, vbTextCompare) <= 0 Then ND3.ToolTipText = "PTT Gönderi No:" & tkno & vbCrLf & ND3.ToolTipText
                                                        End If
                                                    End If
                                                    GetSavcıName(gTC, gDosyaID, ND3)
                                                    GetGönderenSavcıName(gTC, gDosyaID, ND3)
                                                    If evrakSecilMi >= 0 AndAlso Me.DosyaList.ListObject.Rows(CInt(evrakSecilMi)).Cells("mahkeme").Value.ToString <> "" Then
                                                        GetAnaBaba(gTC, gDosyaID, ND3)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    ElseIf cnt < 3 Then
                                        ' Two or fewer tabs means the line starts the next
                                        ' subgroup or group. It is re-read at Label1 without
                                        ' advancing the row.
                                        GoTo Label1
                                    End If
                                    ' Three-tab lines, the braces around each document, reach this
                                    ' step and are passed over. So does the shallower line at
                                    ' which a document ended, and the line after a repeated
                                    ' document that was skipped.
                                    row = row + 1
                                Loop
                            End If
                        End If
                    ElseIf cnt < 2 Then
                        ' With fewer than two tabs, the line is re-read at Label0 as a possible
                        ' new group.
                        GoTo Label0
                    End If
                    ' Advances within the group after a line that opened no subgroup, or after the
                    ' subgroup loop ran out of rows. In the second case the check at Label3 then
                    ' fails too.
                    row = row + 1
Label3:
                    If row <= rows.GetUpperBound(0) - 2 Then GoTo Label1
                    ' Reached only when the rows run out inside a group. A group left through GoTo
                    ' Label0 is not expanded here, and the group still current at Label5 is
                    ' expanded there.
                    ND1.Expand()
                End If
            End If
        End If
        ' Passes over a line that opened no group. It also runs after a group ends at the row
        ' bound, and the check at Label4 then fails as well.
        row = row + 1
Label4:
        ' Label0 to Label4 form the loop over groups. Entry through Label4 starts it at row 0.
        If row <= rows.GetUpperBound(0) - 2 Then GoTo Label0
' Reached either when a son20Evrak line is found or when the rows run out.
Label5:
        ' ND1 is the last group opened, and Expand shows its subgroups. The four node fields are
        ' then cleared, so the recent-documents branch and any later call start with no current
        ' node.
        ND1.Expand()
        ND1 = Nothing
        ND2 = Nothing
        ND3 = Nothing
        ND4 = Nothing
        ' str still holds the son20Evrak line only when the jump came from finding it. If the rows
        ' ran out, str holds the last line read, so no recent branch is added.
        If InStr(1, str, "son20Evrak", vbTextCompare) > 0 Then
            ' In this branch the layout is one level shallower. Two tabs open each recent
            ' document, three-tab lines are its fields, and five-tab lines its attachments.
            ND2 = tv.Nodes.Add("Son Eklenen 20 Evrak", "Son Eklenen 20 Evrak")
            ND2.ImageKey = "folder"
            ND2.SelectedImageKey = "folder"
            ' dosyaId is cleared only once here, so a document id already shown in the recent list
            ' is skipped if it appears again later in that list.
            dosyaId = ""
            ' row moves past the son20Evrak line. Entering at Label8 checks the bound before the
            ' first read, as Label4 does for the first pass.
            row = row + 1
            GoTo Label8
' Label6 is the top of the loop over recent documents. Each pass reads one line and looks for
' two-tab depth. A line that opens nothing falls through to the advance before Label8.
Label6:
            str = ""
            str = rows(row).Replace(vbLf, "")
            cnt = 0
            For j = 1 To str.Length
                If Mid(str, j, 1) <> vbTab Then
                    cnt = j - 1
                    Exit For
                End If
            Next
            ' Each two-tab line opens one recent document, and the loop below reads its fields.
            If cnt = 2 Then
                ' row moves past the two-tab opening line to the document's first field.
                row = row + 1
                Do While row <= rows.GetUpperBound(0) - 2
                    str = ""
                    str = rows(row).Replace(vbLf, "")
                    cnt = 0
                    For j = 1 To str.Length
                        If Mid(str, j, 1) <> vbTab Then
                            cnt = j - 1
                            Exit For
                        End If
                    Next
                    ' A three-tab key line is the first field of a recent document. The tests that
                    ' follow match the first pass, one tab shallower.
                    If cnt = 3 Then
                        If (str.Trim <> "" And str.Trim <> "{" And str.Trim <> "}" And str.Trim <> "[" And str.Trim <> "]" _
                        And str.Trim <> "," And str.Trim <> "}," And str.Trim <> "],") Then
                            nodeText = ""
                            nodeText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """:", ""), """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                            If nodeText <> "" Then
                                ' Per-document state is reset as in the first pass. dosyaId is not
                                ' reset, so ids collect across the whole recent branch.
                                nodeText = ""
                                ggEvrakId = ""
                                evrakId2 = ""
                                icname = "generic"
                                ND3 = Nothing
                                ' As in the first pass, this loop starts on the same row so the
                                ' first field is kept.
                                Do While row <= rows.GetUpperBound(0) - 2
                                    str = ""
                                    str = rows(row).Replace(vbLf, "")
                                    cnt = 0
                                    For j = 1 To str.Length
                                        If Mid(str, j, 1) <> vbTab Then
                                            cnt = j - 1
                                            Exit For
                                        End If
                                    Next
                                    If cnt = 3 Then
                                        If (str.Trim <> "" And str.Trim <> "{" And str.Trim <> "}" And str.Trim <> "[" And str.Trim <> "]" _
                                        And str.Trim <> "," And str.Trim <> "}," And str.Trim <> "],") Then
                                            rowText = ""
                                            rowText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                            If rowText <> "" Then
                                                If InStr(1, rowText, "ekEvrakListesi", vbTextCompare) <= 0 And InStr(1, rowText, "isYetkili", vbTextCompare) <= 0 Then
                                                    ggEvrakId = ggEvrakId & IIf(ggEvrakId <> "", vbCrLf, "") & Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                End If
                                                If Strings.Right(ggEvrakId, 1) = "," Then
                                                    ggEvrakId = Strings.Left(ggEvrakId, ggEvrakId.ToString.Length - 1).Trim
                                                End If
                                                ' This is the same repeat test as in the first pass,
                                                ' but against the id list of the whole recent
                                                ' branch.
                                                If InStr(1, rowText, "evrakId:", vbTextCompare) > 0 And InStr(1, rowText, "ggevrakId:", vbTextCompare) <= 0 Then
                                                    evrakId2 = Replace(rowText, "evrakId:", "", 1, -1, vbTextCompare).Trim
                                                    If InStr(1, "," & dosyaId & ",", "," & evrakId2 & ",") <= 0 Then
                                                        dosyaId = dosyaId & IIf(dosyaId <> "", ",", "") & evrakId2
                                                    Else
                                                        ' The skip works one level up. It passes over lines
                                                        ' at three tabs or deeper and stops at the first
                                                        ' shallower one. A blank or all-tab line ends it as
                                                        ' in the first pass, through the Exit Do after the
                                                        ' loop, so control still reaches Label7.
                                                        Do
                                                            str = ""
                                                            str = rows(row).Replace(vbLf, "")
                                                            cnt = 0
                                                            For j = 1 To str.Length
                                                                If Mid(str, j, 1) <> vbTab Then
                                                                    cnt = j - 1
                                                                    If cnt < 3 Then
                                                                        ' GoTo Label7 leaves both loops with row on the
                                                                        ' shallower line. The advance that follows the
                                                                        ' tooltip step then passes over that line.
                                                                        GoTo Label7
                                                                    Else
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            Next
                                                            row = row + 1
                                                        Loop While cnt >= 3
                                                        Exit Do
                                                    End If
                                                End If
                                                If InStr(1, rowText, "tur:", vbTextCompare) > 0 Then
                                                    nodeText = ""
                                                    ' The node text is the value after tur:, reduced the
                                                    ' same way as in the first pass. It is also what the
                                                    ' notification test reads later.
                                                    nodeText = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", ""), "tur:", "", 1, -1, vbTextCompare).Trim
                                                    If nodeText <> "" Then
                                                        If evrakId2 <> "" Then
                                                            tvis = InStr(1, Evraks, evrakId & "=" & evrakId2 & "=", vbTextCompare)
                                                            If tvis > 0 Then
                                                                tvis = tvis + Len(evrakId & "=" & evrakId2 & "=")
                                                                ht = InStr(tvis, Evraks, ";", vbTextCompare)
                                                                If ht > 0 Then
                                                                    icname = LCase(ReplaceStr(ReplaceStr(Mid(Evraks, tvis, ht - tvis).Trim, "=", "", 1, -1, vbTextCompare), ";", "", 1, -1, vbTextCompare))
                                                                Else
                                                                    icname = LCase(ReplaceStr(ReplaceStr(Mid(Evraks, tvis).Trim, "=", "", 1, -1, vbTextCompare), ";", "", 1, -1, vbTextCompare))
                                                                End If
                                                                If icname = "" Then icname = "generic"
                                                            End If
                                                        End If
                                                        If Not ImageList1.Images.ContainsKey(IIf(icname = "", "generic", icname)) Then
                                                            shinfo = New SHFILEINFO
                                                            System.IO.File.WriteAllText(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname), "1")
                                                            SHGetFileInfo(CStr(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname)), _
                                                            FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON)
                                                            My.Computer.FileSystem.DeleteFile(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname))
                                                            ImageList1.Images.Add(IIf(icname = "", "generic", icname), System.Drawing.Icon.FromHandle(shinfo.hIcon))
                                                            DestroyIcon(CLng(shinfo.hIcon))
                                                            shinfo = New SHFILEINFO
                                                        End If
                                                        ' Recent documents are added directly under the node
                                                        ' held in ND2. This branch has no subgroup level.
                                                        ND3 = ND2.Nodes.Add(nodeText)
                                                        ND3.ImageKey = icname
                                                        ND3.SelectedImageKey = icname
                                                    End If
                                                End If
                                                ' The attachment list is read as in the first pass,
                                                ' one level shallower. Its numbering starts again at
                                                ' 1 for each recent document.
                                                If InStr(1, rowText, "ekEvrakListesi:", vbTextCompare) > 0 Then
                                                    xyz = 1
                                                    ggEvrakId2 = ""
                                                    row = row + 1
                                                    Do While row <= rows.GetUpperBound(0) - 2
                                                        str = ""
                                                        str = rows(row).Replace(vbLf, "")
                                                        cnt = 0
                                                        For j = 1 To str.Length
                                                            If Mid(str, j, 1) <> vbTab Then
                                                                cnt = j - 1
                                                                Exit For
                                                            End If
                                                        Next
                                                        ' Attachment objects sit at five tabs here, with the
                                                        ' same three-line layout as in the first pass.
                                                        If cnt = 5 And ND3 IsNot Nothing Then
                                                            ' evrakId3 is not cleared here. It is overwritten
                                                            ' from the second attachment line before it is used.
                                                            ND4 = Nothing
                                                            ggEvrakId2 = ""
                                                            ggEvrakId2 = ggEvrakId2 & IIf(ggEvrakId2 <> "", vbCrLf, "") & Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                            If Strings.Right(ggEvrakId2, 1) = "," Then
                                                                ggEvrakId2 = Strings.Left(ggEvrakId2, ggEvrakId2.ToString.Length - 1).Trim
                                                            End If
                                                            row = row + 1
                                                            str = ""
                                                            str = rows(row).Replace(vbLf, "")
                                                            ggEvrakId2 = ggEvrakId2 & IIf(ggEvrakId2 <> "", vbCrLf, "") & Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                            If Strings.Right(ggEvrakId2, 1) = "," Then
                                                                ggEvrakId2 = Strings.Left(ggEvrakId2, ggEvrakId2.ToString.Length - 1).Trim
                                                            End If
                                                            rowsek = ""
                                                            rowsek = Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(str, """,", ""), """", ""), "{", ""), "},", ""), "}", ""), "[", ""), "],", ""), "]", "").Trim
                                                            evrakId3 = Replace(rowsek, "evrakId:", "", 1, -1, vbTextCompare).Trim
                                                            ' As in the first pass, the second and third lines
                                                            ' are read without a depth or bound check.
                                                            row = row + 1
                                                            str = ""
                                                            str = rows(row).Replace(vbLf, "")
                                                            ggEvrakId2 = ggEvrakId2 & IIf(ggEvrakId2 <> "", vbCrLf, "") & "sira: " & xyz
                                                            If Strings.Right(ggEvrakId2, 1) = "," Then
                                                                ggEvrakId2 = Strings.Left(ggEvrakId2, ggEvrakId2.ToString.Length - 1).Trim
                                                            End If
                                                            If evrakId3 <> "" Then
                                                                tvis = InStr(1, Evraks, evrakId & "=" & evrakId3 & "=", vbTextCompare)
                                                                If tvis > 0 Then
                                                                    tvis = tvis + Len(evrakId & "=" & evrakId3 & "=")
                                                                    ht = InStr(tvis, Evraks, ";", vbTextCompare)
                                                                    If ht > 0 Then
                                                                        icname = LCase(ReplaceStr(ReplaceStr(Mid(Evraks, tvis, ht - tvis).Trim, "=", "", 1, -1, vbTextCompare), ";", "", 1, -1, vbTextCompare))
                                                                    Else
                                                                        icname = LCase(ReplaceStr(ReplaceStr(Mid(Evraks, tvis).Trim, "=", "", 1, -1, vbTextCompare), ";", "", 1, -1, vbTextCompare))
                                                                    End If
                                                                    If icname = "" Then icname = "generic"
                                                                End If
                                                            End If
                                                            If Not ImageList1.Images.ContainsKey(IIf(icname = "", "generic", icname)) Then
                                                                shinfo = New SHFILEINFO
                                                                System.IO.File.WriteAllText(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname), "1")
                                                                SHGetFileInfo(CStr(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname)), _
                                                                FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), SHGFI_ICON)
                                                                My.Computer.FileSystem.DeleteFile(AppPath & "\" & IIf(icname = "", "generic", icname) & IIf(icname = "", "", "." & icname))
                                                                ImageList1.Images.Add(IIf(icname = "", "generic", icname), System.Drawing.Icon.FromHandle(shinfo.hIcon))
                                                                DestroyIcon(CLng(shinfo.hIcon))
                                                                shinfo = New SHFILEINFO
                                                            End If
                                                            ' The attachment nodes of a recent document are
                                                            ' named Ek 1 upwards within that document. Their
                                                            ' tooltips are relabelled in the same order as
                                                            ' everywhere else.
                                                            ND4 = ND3.Nodes.Add("Ek " & xyz)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "anaEvrakId", "Ana Evrak ID", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "ggEvrakId", "Evrak GID", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "evrakId", "Evrak ID", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "dosyaId", "Dosya ID", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "birimEvrakNo", "Evrak No", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "onaylandigiTarih", "Onay Tarihi", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "gonderenDosyaNo", "G.Dosya No", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "gonderenYerKisi", "G.Yer/Kişi", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "sistemeGonderildigiTarih", "G.Tarih", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "tur", "Tür", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "tip", "Tip", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "aciklama", "Açıklama", 1, -1, vbTextCompare)
                                                            ggEvrakId2 = Replace(ggEvrakId2, "sira", "Sıra", 1, -1, vbTextCompare).Trim
                                                            ND4.ToolTipText = ggEvrakId2
                                                            ND4.ImageKey = icname
                                                            ND4.SelectedImageKey = icname
                                                            If (InStr(1, nodeText, "Kapalı", vbTextCompare) > 0 And InStr(1, nodeText, "Tebli", vbTextCompare) > 0) Or (InStr(1, nodeText, "Açık", vbTextCompare) > 0 And InStr(1, nodeText, "Tebli", vbTextCompare) > 0) Then
                                                                Dim tkno As String = GetOnlyTakipNo(ND4)
                                                                If tkno.Trim <> "" Then
                                                                    If InStr(1, ND4.ToolTipText, "PTT Gönderi No:" & tkno, vbTextCompare) <= 0 Then ND4.ToolTipText = "PTT Gönderi No:" & tkno & vbCrLf & ND4.ToolTipText
                                                                End If
                                                            End If
                                                            GetSavcıName(gTC, gDosyaID, ND4)
                                                            GetGönderenSavcıName(gTC, gDosyaID, ND4)
                                                            If evrakSecilMi >= 0 AndAlso Me.DosyaList.ListObject.Rows(CInt(evrakSecilMi)).Cells("mahkeme").Value.ToString <> "" Then
                                                                GetAnaBaba(gTC, gDosyaID, ND4)
                                                            End If
                                                            xyz = xyz + 1
                                                        ElseIf cnt < 4 Then
                                                            Exit Do
                                                        End If
                                                        row = row + 1
                                                    Loop
                                                End If
                                            End If
                                        End If
                                    ElseIf cnt < 4 Then
                                        ' Three-tab lines were handled above, so this branch sees
                                        ' only depths 0 to 2, including blank lines. Any of them
                                        ' ends the recent document.
                                        Exit Do
                                    End If
                                    row = row + 1
                                Loop
' Reached after a recent document ends or after a repeated id is skipped.
Label7:
                                ' As at Label2, nodeText is non-empty only when a node was added
                                ' for this recent document, so ND3 refers to that node.
                                If nodeText <> "" Then
                                    ggEvrakId = Replace(ggEvrakId, "anaEvrakId", "Ana Evrak ID", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "ggEvrakId", "Evrak GID", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "evrakId", "Evrak ID", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "dosyaId", "Dosya ID", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "birimEvrakNo", "Evrak No", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "onaylandigiTarih", "Onay Tarihi", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "gonderenDosyaNo", "G.Dosya No", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "gonderenYerKisi", "G.Yer/Kişi", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "sistemeGonderildigiTarih", "G.Tarih", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "tur", "Tür", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "tip", "Tip", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "aciklama", "Açıklama", 1, -1, vbTextCompare)
                                    ggEvrakId = Replace(ggEvrakId, "sira", "Sıra", 1, -1, vbTextCompare).Trim
                                    ' The recent document node gets the same relabelled tooltip,
                                    ' tracking-number line and name lookups as a document in the
                                    ' first pass, after its attachments have had theirs.
                                    ND3.ToolTipText = ggEvrakId
                                    If (InStr(1, nodeText, "Kapalı", vbTextCompare) > 0 And InStr(1, nodeText, "Tebli", vbTextCompare) > 0) Or (InStr(1, nodeText, "Açık", vbTextCompare) > 0 And InStr(1, nodeText, "Tebli", vbTextCompare) > 0) Then
                                        Dim tkno As String = GetOnlyTakipNo(ND3)
                                        If tkno.Trim <> "" Then
                                            If InStr(1, ND3.ToolTipText, "PTT Gönderi No:" & tkno, vbTextCompare) <= 0 Then ND3.ToolTipText = "PTT Gönderi No:" & tkno & vbCrLf & ND3.ToolTipText
                                        End If
                                    End If
                                    GetSavcıName(gTC, gDosyaID, ND3)
                                    GetGönderenSavcıName(gTC, gDosyaID, ND3)
                                    If evrakSecilMi >= 0 AndAlso Me.DosyaList.ListObject.Rows(CInt(evrakSecilMi)).Cells("mahkeme").Value.ToString <> "" Then
                                        GetAnaBaba(gTC, gDosyaID, ND3)
                                    End If
                                End If
                            End If
                        End If
                    ElseIf cnt < 3 Then
                        ' A line with fewer than three tabs is re-read at Label6 as the next
                        ' recent document.
                        GoTo Label6
                    End If
                    ' Advances within the recent document's loop. It passes over deeper lines, the
                    ' line at which a document ended, and the line reached after a repeated
                    ' document was skipped.
                    row = row + 1
                Loop
            End If
            ' Passes over a line that opened no recent document, or the last line read when the
            ' inner loop ran out of rows.
            row = row + 1
Label8:
            ' This is the bound check for the recent branch. As in the first pass, the last two
            ' lines of the text are never read here.
            If row <= rows.GetUpperBound(0) - 2 Then GoTo Label6
        End If
        ND.Expand()
        ' Refresh repaints the tree once every node, icon and tooltip has been set.
        tv.Refresh()

    End Sub
End Class
