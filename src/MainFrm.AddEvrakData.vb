' Rebuilds EvrakTree for one tcme/dosyaId pair from the evrakResponse text stored in the matching
' DosyaList row, which goes to LoadJSon. Timers are stopped and the tree is frozen while this
' runs, and every exit restores both. When that row has no stored text and its dosyaDurumu is
' "AÇIK", it may start a refresh through BtnEvrakGüncelle_Click.
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Web
Imports System.Windows.Forms.VisualStyles
Imports BarkodForm
Imports Spire.Pdf
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Sub AddEvrakData(ByVal gTC As String, ByVal gDosyaID As String)
        ' Errors in any step are skipped, so the cleanup at FinishLoad is still reached.
        On Error Resume Next
        Label30.Text = "Evrak listesi yükleniyor..."
        Label30.Visible = True
        ' The returned state is passed back to StartTimers on each exit, so timers resume as they
        ' were.
        Dim timerState As Object = StopTimers()
        OnSelectedLoadEvrak = True
        Dim xRowsLoad, dosyaDurumu As Object
        Dim myHTTPStr As String = ""
        txtGönderenSavcı.Visible = True
        ' -1 marks that no row matched yet.
        xRowsLoad = -1
        For I = 0 To DosyaList.ListObject.Rows.Count - 1
            ' DoEvents lets bCancel or CancelSelectedIndex change while the loop runs.
            Application.DoEvents()
            If bCancel = True Or CancelSelectedIndex = True Then
                GoTo FinishLoad
            End If
            If Convert.ToString(DosyaList.ListObject.Rows(I).Cells("tcme").Value) = gTC And Convert.ToString(DosyaList.ListObject.Rows(I).Cells("dosyaId").Value) = gDosyaID Then
                ' "<apos>" markers are turned back into apostrophes before the text is parsed.
                myHTTPStr = ReplaceStr(Convert.ToString(DosyaList.ListObject.Rows(I).Cells("evrakResponse").Value), "<apos>", "'", 1, -1, CompareMethod.Text)
                xRowsLoad = I
                Exit For
            End If
        Next
        FreezeWindow(EvrakTree.Handle, True)
        EvrakTree.Nodes.Clear()
        EvrakTree.Refresh()
        If myHTTPStr.ToString.Trim = "" Then
        Else
            LoadJSon(myHTTPStr, EvrakTree, gTC, gDosyaID)
        End If

        If myHTTPStr.Trim = "" Then
            For I = 0 To DosyaList.ListObject.Rows.Count - 1
                Application.DoEvents()
                ' The loop stops if the selection left the matched row, for example when row index
                ' 2 matched but SelectedRow is no longer 3.
                If bCancel = True Or xRowsLoad + 1 <> DosyaList.SelectedRow Or CancelSelectedIndex = True Then
                    Exit For
                End If
                If bCancelLoad = False And DosyaList.ListObject.Rows(I).Cells("tcme").Value.ToString = gTC And DosyaList.ListObject.Rows(I).Cells("dosyaId").Value.ToString = gDosyaID Then
                    dosyaDurumu = UCase(DosyaList.ListObject.Rows(I).Cells("dosyaDurumu").Value.ToString())
                    If dosyaDurumu.ToString.Trim = "AÇIK" Then
                        ' This early exit repeats the FinishLoad cleanup before the refresh
                        ' starts.
                        FreezeWindow(EvrakTree.Handle, False)
                        EvrakTree.Refresh()
                        StartTimers(timerState)
                        OnSelectedLoadEvrak = False
                        Label30.Text = ""
                        If IsI = True And isConnected = True Then BtnEvrakGüncelle_Click(Nothing, Nothing)
                        Exit Sub
                    End If
                End If
            Next
        End If
FinishLoad:
        FreezeWindow(EvrakTree.Handle, False)
        EvrakTree.Refresh()
        StartTimers(timerState)
        OnSelectedLoadEvrak = False
        Label30.Text = ""
    End Sub
End Class
