' Builds an outcome report for one case row of the case grid and saves it under a folder named
' after the case number in the documents path. InitRapor reads the case's parties from SQLite and
' asks before making a second report with the same outcome label. For the docx format it chooses
' Word or LibreOffice, keeping the choice per user in table tc, then hands the open party reader
' and the row cells to WriteRapor and opens the result. The reader is closed and the cursor
' restored at the ExitSub label, which every path reaches. NumberToText turns 0 to 99 into Turkish
' words.
Imports System.io
Imports System.Web
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports System.IO.Compression
Imports Spire.Pdf
Imports Spire.Pdf.Graphics
Imports System.Management


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' lRowDosya is 1-based, since the row read is lRowDosya - 1. lMethod is compared with
    ''' Areofiletypes members to pick the output format, lTip picks the outcome label, and lMasraf
    ''' is passed through to WriteRapor. Under On Error Resume Next a failing statement is skipped
    ''' silently and execution carries on.
    ''' </summary>
    Private Sub InitRapor(ByVal lRowDosya As Long, Optional ByVal lMethod As Integer = 1, Optional ByVal lTip As Integer = 1, Optional ByVal lMasraf As String = "")
        On Error Resume Next

        ' The previous cursor is kept here and put back at ExitSub.
        Dim lCursor As Cursor = Cursor
        Cursor = Cursors.WaitCursor
        Dim readerT1 As SQLiteDataReader = Nothing

        With DosyaList.ListObject.Rows(lRowDosya - 1).Cells
            ' Slashes become dashes so the case number can be used as a folder name, for example
            ' "12/345" becomes "12-345".
            Dim lEsasNo = ReplaceStr(.Item("esasNo").Value, "/", "-", 1, -1, CompareMethod.Text)
            Dim lMahkemeAdliye As Object = 0

            Dim cmdT1 As New SQLiteCommand
            cmdT1.Connection = Connection
            cmdT1.CommandType = CommandType.Text
            cmdT1.CommandText = "select Count(*) AS recordcount FROM Taraf where dosyaId=@dosyaId and (tarafSifati not in ('VASİ','VELİ','KANUNİ TEMSİLCİ'))"
            cmdT1.Parameters.AddWithValue("@dosyaId", .Item("dosyaId").Value.ToString.Trim)
            Using cmdT1
                Dim tCount = cmdT1.ExecuteScalar
            End Using

            Dim cmdT As New SQLiteCommand
            cmdT.Connection = Connection
            cmdT.CommandType = CommandType.Text
            ' Surname, role and name are ordered with Turkish letters folded to ASCII ones, so
            ' under SQLite's default byte ordering "Çelik" sorts with the C names instead of after
            ' Z. Guardians and legal representatives are excluded, as in the count above.
            cmdT.CommandText = "select * FROM Taraf where dosyaId=@dosyaId and (tarafSifati not in ('VASİ','VELİ','KANUNİ TEMSİLCİ')) order by replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(soyadi,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u'), replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(tarafSifati,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u'), replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(replace(kisiKurumAdi,'Ç','C'),'ç','c'),'Ğ','G'),'ğ','g'),'ı','i'),'İ','I'),'Ö','O'),'ö','o'),'Ş','S'),'ş','s'),'Ü','U'),'ü','u')"
            cmdT.Parameters.AddWithValue("@dosyaId", .Item("dosyaId").Value.ToString.Trim)

            Using cmdT
                readerT1 = cmdT.ExecuteReader()
                ' With no parties nothing is created and the method leaves at once.
                If Not readerT1.HasRows Then
                    GoTo ExitSub
                End If
            End Using

            ' Both the root folder and the case folder are made to exist before the
            ' Directory.GetFiles scans below.
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath)
            My.Computer.FileSystem.CreateDirectory(MyDocumentsPath & "\" & lEsasNo)

            ' Maps the outcome code to the label used in file names: 11 and 12 are positive, 2
            ' negative, 31 and 32 partial, 4 negative at offer stage, and 5 an information record.
            ' Any other code, including the default 1, gives "Olumlu". For example, lTip = 31
            ' gives "Kısmi_Uzlaşma (Edimli)".
            Dim lSonuc = IIf(lTip = 11, "Olumlu (Edimli)", IIf(lTip = 12, "Olumlu (Edimsiz)", IIf(lTip = 2, "Olumsuz", IIf(lTip = 31, "Kısmi_Uzlaşma (Edimli)", IIf(lTip = 32, "Kısmi_Uzlaşma (Edimsiz)", IIf(lTip = 4, "Teklif_Aşamasında_Olumsuz", IIf(lTip = 5, "Bilgilendirme_Tutanağı", "Olumlu")))))))

            ' The three candidate paths share one base name, "rapor_" + label + a space + the
            ' timestamp text from Tarihle, and differ only in extension.
            Dim lPath As String = MyDocumentsPath & "\" & lEsasNo & "\rapor_" & lSonuc & " " & Tarihle(Now.ToString, False) & ".udf"
            Dim lPathD As String = MyDocumentsPath & "\" & lEsasNo & "\rapor_" & lSonuc & " " & Tarihle(Now.ToString, False) & ".docx"
            Dim lPathT As String = MyDocumentsPath & "\" & lEsasNo & "\rapor_" & lSonuc & " " & Tarihle(Now.ToString, False) & ".tif"

            ' When both court fields are empty the investigation number is used, otherwise the
            ' court name and court number joined by a space.
            Dim lArs = If(.Item("mahkemeNo").Value = "" And .Item("mahkeme").Value = "", .Item("sorusturmaNo").Value.ToString, .Item("mahkeme").Value.ToString & " " & .Item("mahkemeNo").Value.ToString)

            ' Matches any earlier report with the same label, whatever timestamp follows it; each
            ' branch adds its own extension.
            Dim mPattern = "rapor_" & lSonuc & "*"

            If lMethod = Areofiletypes.udf Then
                Dim lExt As String = ".udf"
                ' Only the first match is looked at (Exit For). Stripping the prefix and extension
                ' leaves the earlier timestamp, so "rapor_Olumsuz X.udf" leaves "X" for the
                ' question. An empty remainder gives the generic question. Any answer other than
                ' Yes abandons the report.
                For Each lPath1 As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, mPattern & lExt, SearchOption.TopDirectoryOnly)
                    lPath1 = Path.GetFileName(lPath1)
                    Dim lPath2 = ReplaceStr(ReplaceStr(lPath1, "rapor_" & lSonuc, "", 1, -1, CompareMethod.Text), lExt, "", 1, -1, CompareMethod.Text).Trim
                    If lPath2 <> "" Then
                        If MsgBox("Bu belge " & lPath2 & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo ExitSub
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo ExitSub
                    End If
                    Exit For
                Next
            ElseIf lMethod = Areofiletypes.docx Then
                Dim lWord = ""
                ' With both editors present, the stored preference of the user in txtTC is tried
                ' first. The outer select returns one row whenever tc has any row, with '' if this
                ' user has none. If tc is empty the scalar is Nothing, which VB treats as equal to
                ' "" below.
                If IsWordInstalled() And IsLibreInstalled() Then
                    lWord = ""
                    Dim cmd3 As New SQLiteCommand
                    cmd3.Connection = Connection
                    cmd3.CommandType = CommandType.Text
                    cmd3.CommandText = "SELECT ifnull((select defaultdoc from tc where tcme=@tcme),'') AS defaultdoc FROM tc LIMIT 1"
                    cmd3.Parameters.AddWithValue("@tcme", txtTC.Text)
                    Using cmd3
                        lWord = cmd3.ExecuteScalar
                    End Using
                    If lWord = "" Then
                        Dim lDefaultApp As Object = MsgBoxResult.Cancel
                        ' MessageBoxEx shows custom captions on Yes/No/Cancel buttons: Yes means
                        ' Word, No means LibreOffice, and anything else cancels.
                        lDefaultApp = MessageBoxEx("WORD|LIBRE|Vazgeç", "Sisteminizde hem Microsoft Office Word hem de LibreOffice Writer uygulamaları mevcut. Bu belgeyi her ikisi ile de açabilirsiniz." & vbNewLine & vbNewLine & "Hangi uygulamayı kullanmak istersiniz?", "Elreto Uzlaştırmacı Uygulaması", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                        If lDefaultApp = MsgBoxResult.Yes Then
                            lWord = "WORD"
                        ElseIf lDefaultApp = MsgBoxResult.No Then
                            lWord = "LIBRE"
                        Else
                            GoTo ExitSub
                        End If
                        lDefaultApp = MsgBoxResult.Cancel
                        ' Saying Yes stores the choice in defaultdoc for this user, so later calls
                        ' skip the first prompt. If the user has no tc row, the update changes
                        ' nothing.
                        lDefaultApp = MsgBox("Bundan sonra, bu tip belgeleri açmak için " & lWord & " uygulamasını varsayılan olarak kullanmak ister misiniz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması")
                        If lDefaultApp = MsgBoxResult.Yes Then
                            Dim cmd4 As New SQLiteCommand
                            cmd4.Connection = Connection
                            cmd4.CommandType = CommandType.Text
                            cmd4.CommandText = "update tc set defaultdoc=@defaultdoc where tcme=@tcme"
                            cmd4.Parameters.AddWithValue("@defaultdoc", lWord)
                            cmd4.Parameters.AddWithValue("@tcme", txtTC.Text)
                            Using cmd4
                                cmd4.ExecuteNonQuery()
                            End Using

                        End If
                    End If
                ElseIf IsWordInstalled() Then
                    lWord = "WORD"
                ElseIf IsLibreInstalled() Then
                    lWord = "LIBRE"
                Else
                    MsgBox("Sisteminizde bu belge tipini açmak için kullanılabilecek (Microsoft Office Word, LibreOffice Writer, OpenOffice vb.) uygulamalar bulunamadı.", MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                    GoTo ExitSub
                End If
                Dim lExt As String = ".docx"
                For Each lPath1 As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, mPattern & lExt, SearchOption.TopDirectoryOnly)
                    lPath1 = Path.GetFileName(lPath1)
                    Dim lPath2 = ReplaceStr(ReplaceStr(lPath1, "rapor_" & lSonuc, "", 1, -1, CompareMethod.Text), lExt, "", 1, -1, CompareMethod.Text).Trim
                    If lPath2 <> "" Then
                        If MsgBox("Bu belge " & lPath2 & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo ExitSub
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo ExitSub
                    End If
                    Exit For
                Next

                ' Taken before writing, so that on failure only a file this call created is
                ' deleted and a file that already existed is kept.
                Dim isNewFile = Not File.Exists(lPathD)
                ' WriteRapor gets the same row cells and the open party reader. An empty return
                ' string means success, and anything else is error text shown to the user.
                Dim lRes = WriteRapor(lPathD, DosyaList.ListObject.Rows(lRowDosya - 1).Cells, readerT1, lTip, lMasraf)
                If lRes = "" Then
                    ' Word is started with /n and the quoted path, LibreOffice with -o. In both
                    ' cases the executable path goes through To83, and AppPath is the working
                    ' directory.
                    If IsWordInstalled() And (lWord = "" Or lWord = "WORD") Then
                        Dim lStartInfo As New ProcessStartInfo() With {.WorkingDirectory = AppPath, .UseShellExecute = True, .FileName = To83(WordExe), .Arguments = " /n " & Chr(34) & lPathD & Chr(34)}
                        System.Diagnostics.Process.Start(lStartInfo)
                    ElseIf IsLibreInstalled() And (lWord = "" Or lWord = "LIBRE") Then
                        Dim lStartInfo As New ProcessStartInfo() With {.WorkingDirectory = AppPath, .UseShellExecute = True, .FileName = To83(LibreExe), .Arguments = " -o " & Chr(34) & lPathD & Chr(34)}
                        System.Diagnostics.Process.Start(lStartInfo)
                    End If
                Else
                    If isNewFile = True Then My.Computer.FileSystem.DeleteFile(lPathD)
                    MsgBox("Belge hazırlanırken bir hata oluştu." & vbNewLine & vbNewLine & lRes.ToString, MsgBoxStyle.Information, "Elreto Uzlaştırmacı Uygulaması")
                End If
            ElseIf lMethod = Areofiletypes.tif Then
                Dim lExt As String = ".tif"
                For Each lPath1 As String In System.IO.Directory.GetFiles(MyDocumentsPath & "\" & lEsasNo, mPattern & lExt, SearchOption.TopDirectoryOnly)
                    lPath1 = Path.GetFileName(lPath1)
                    Dim lPath2 = ReplaceStr(ReplaceStr(lPath1, "rapor_" & lSonuc, "", 1, -1, CompareMethod.Text), lExt, "", 1, -1, CompareMethod.Text).Trim
                    If lPath2 <> "" Then
                        If MsgBox("Bu belge " & lPath2 & " tarihinde düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo ExitSub
                    Else
                        If MsgBox("Bu belge daha önce düzenlenmiş. Yine de belgeyi oluşturmak istiyor musunuz?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Elreto Uzlaştırmacı Uygulaması") <> MsgBoxResult.Yes Then GoTo ExitSub
                    End If
                    Exit For
                Next
            Else
                ' An lMethod that matches no Areofiletypes branch ends the call without doing
                ' anything.
                GoTo ExitSub
            End If
        End With
' Normal completion and every GoTo end here. The reader is closed only if it was opened.
ExitSub:
        If readerT1 IsNot Nothing Then readerT1.Close()
        Cursor = lCursor
    End Sub

    ''' <summary>
    ''' Values 0 to 9 map to one word, with 0 giving an empty string. Two-digit values join a tens
    ''' word and a units word with no space, for example 47 gives "kırk" + "yedi" = "kırkyedi" and
    ''' 30 gives "otuz" + "" = "otuz". A negative value goes into the first branch, matches no case
    ''' and returns Nothing.
    ''' </summary>
    Private Function NumberToText(tNumber As Integer) As String
        On Error Resume Next

        If tNumber < 10 Then
            Select Case tNumber
                Case 0'0
                    NumberToText = ""
                Case 1'1
                    NumberToText = "bir"
                Case 2'2
                    NumberToText = "iki"
                Case 3'3
                    NumberToText = "üç"
                Case 4'4
                    NumberToText = "dört"
                Case 5'5
                    NumberToText = "beş"
                Case 6'6
                    NumberToText = "altı"
                Case 7'7
                    NumberToText = "yedi"
                Case 8'8
                    NumberToText = "sekiz"
                Case 9'9
                    NumberToText = "dokuz"
            End Select
            Exit Function
        End If

        ' The tens digit is the first character of the number text and the units digit the last.
        ' lRem_1 is an Object because it first holds the digit and then the word for it.
        Dim lRem_10 = Val(Strings.Left(tNumber.ToString.Trim, 1))
        Dim lRem_1 As Object = Val(Strings.Right(tNumber.ToString.Trim, 1))

        Select Case lRem_1
            Case 0'0
                lRem_1 = ""
            Case 1'1
                lRem_1 = "bir"
            Case 2'2
                lRem_1 = "iki"
            Case 3'3
                lRem_1 = "üç"
            Case 4'4
                lRem_1 = "dört"
            Case 5'5
                lRem_1 = "beş"
            Case 6'6
                lRem_1 = "altı"
            Case 7'7
                lRem_1 = "yedi"
            Case 8'8
                lRem_1 = "sekiz"
            Case 9'9
                lRem_1 = "dokuz"
        End Select
        ' The tens word comes first and the units word, or "" for 0, is appended to it.
        Select Case lRem_10
            Case 0'0
                NumberToText = ""
            Case 1'1
                NumberToText = "on" & lRem_1
            Case 2'2
                NumberToText = "yirmi" & lRem_1
            Case 3'3
                NumberToText = "otuz" & lRem_1
            Case 4'4
                NumberToText = "kırk" & lRem_1
            Case 5'5
                NumberToText = "elli" & lRem_1
            Case 6'6
                NumberToText = "altmış" & lRem_1
            Case 7'7
                NumberToText = "yetmiş" & lRem_1
            Case 8'8
                NumberToText = "seksen" & lRem_1
            Case 9'9
                NumberToText = "doksan" & lRem_1
        End Select
    End Function

End Class
