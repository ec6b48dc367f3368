' Turns a click on one of the menu items into a call to an Init routine: InitCezaevi, InitDavet,
' InitVasi, InitSegbis, InitTalimat, InitTebligat, InitIstinabe or InitTelefon. Each call gets the
' selected row of DosyaList, the numeric value of the clicked item's AccessibleDescription and an
' output format. Every handler keeps the same order: CheckLisansAlarm must return True, the three
' buttons of BelgeMethodFrm are re-enabled, BelgeTip is reset to -1, a format is chosen, and only
' then does the Init routine run. BelgeTip is the state shared with BelgeMethodFrm, which writes
' the chosen format back into it. The Cezaevi, Davet and Vasi routines are each reached from two
' handlers.
Imports System.IO.Compression
Imports System.Web.HttpUtility
Imports Spire.Pdf


Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form


#Region " Context"


    ''' <summary>
    ''' Has no Handles clause, so it runs only when attached with AddHandler or called directly.
    ''' Apart from that it does the same work as Mn_TarafCezaevi_Click.
    ''' </summary>
    Private Sub Mn_Taraf_Cezaevi(sender As Object, e As EventArgs)
        ' Any runtime error is swallowed and execution goes on with the next statement, so no
        ' failure reaches the user. If the error comes while building the arguments of the Init
        ' call, that whole call is skipped.
        On Error Resume Next

        ' When the check fails, the handler leaves before the dialog's buttons or BelgeTip are
        ' touched.
        If Not CheckLisansAlarm() Then Exit Sub

        ' Re-enabling all three buttons clears whatever state the shared BelgeMethodFrm was left
        ' in, so every format is offered again.
        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        ' -1 means that no format is chosen, and later tests read that as BelgeTip < 0. Any
        ' Areofiletypes value used here must therefore be non-negative, or choosing it would end
        ' the handler.
        BelgeTip = -1 'default
        ' A method is taken without asking only when exactly one button is enabled: Button1 maps
        ' to udf, Button2 to docx and Button3 to tif. Every handler in this region
        ' relies on the same mapping.
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        ' All three buttons were just enabled, so none of the single-button tests above match and
        ' the dialog is shown. Only disabling buttons before those tests would let a lone
        ' remaining format be taken silently.
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            ' The dialog reports its choice only through BelgeTip. Closing it without a choice
            ' leaves -1, and nothing is created.
            If BelgeTip < 0 Then Exit Sub
        End If

        ' sender is typed Object, so AccessibleDescription is read late-bound. Val keeps only the
        ' leading number: "7" gives 7, "12x" gives 12 and "abc" gives 0.
        InitCezaevi(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Also lacks a Handles clause. It makes the same call to InitDavet as Mn_TarafDavet_Click,
    ''' with the arguments in the order row, number, format.
    ''' </summary>
    Private Sub Mn_Taraf_Davet(sender As Object, e As EventArgs)
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        ' Reached after every click here, because the buttons enabled above leave BelgeTip at -1.
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        InitDavet(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' The third handler without a Handles clause. It mirrors Mn_TarafVasi_Click and ends in
    ''' InitVasi.
    ''' </summary>
    Private Sub Mn_Taraf_Vasi(sender As Object, e As EventArgs)
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        ' DosyaList.SelectedRow is read only after the modal dialog has closed, so it gives the
        ' selection at that moment, not at the time of the click.
        InitVasi(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub


    ''' <summary>
    ''' Bound to Mn_TarafSegbis.Click. Only the Init routine it calls sets it apart from the other
    ''' handlers.
    ''' </summary>
    Private Sub Mn_TarafSegbis_Click(sender As Object, e As EventArgs) Handles Mn_TarafSegbis.Click
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        ' The format passed here is the value the dialog left in BelgeTip, never -1, because of
        ' the exit just above.
        InitSegbis(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Bound to Mn_TarafTalimat.Click and ends in InitTalimat.
    ''' </summary>
    Private Sub Mn_TarafTalimat_Click(sender As Object, e As EventArgs) Handles Mn_TarafTalimat.Click
        On Error Resume Next

        ' Because the license check comes first, a failing check never opens the format dialog.
        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            ' Leaves without calling InitTalimat when the dialog wrote no format into BelgeTip.
            If BelgeTip < 0 Then Exit Sub
        End If

        InitTalimat(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub


    ''' <summary>
    ''' Bound to Mn_TarafTebligat.Click and ends in InitTebligat, with the same format selection as
    ''' the other handlers.
    ''' </summary>
    Private Sub Mn_TarafTebligat_Click(sender As Object, e As EventArgs) Handles Mn_TarafTebligat.Click
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        ' If the item's AccessibleDescription is not numeric, InitTebligat receives 0 as its
        ' second argument.
        InitTebligat(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub


    ''' <summary>
    ''' Bound to Mn_TarafIstinabe.Click and ends in InitIstinabe.
    ''' </summary>
    Private Sub Mn_TarafIstinabe_Click(sender As Object, e As EventArgs) Handles Mn_TarafIstinabe.Click
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        ' BelgeTip must be reset on every click. Without the reset, a format chosen for an earlier
        ' item would pass the < 0 tests and be reused without asking.
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        InitIstinabe(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Bound to Mn_TarafCezaevi.Click and makes the same call to InitCezaevi as Mn_Taraf_Cezaevi.
    ''' </summary>
    Private Sub Mn_TarafCezaevi_Click(sender As Object, e As EventArgs) Handles Mn_TarafCezaevi.Click
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        InitCezaevi(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Bound to Mn_TarafDavet.Click. Its call matches Mn_Taraf_Davet, so changes to one usually
    ''' belong in both.
    ''' </summary>
    Private Sub Mn_TarafDavet_Click(sender As Object, e As EventArgs) Handles Mn_TarafDavet.Click
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        InitDavet(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Bound to Mn_TarafVasi.Click and paired with Mn_Taraf_Vasi. Both call InitVasi with the same
    ''' three values.
    ''' </summary>
    Private Sub Mn_TarafVasi_Click(sender As Object, e As EventArgs) Handles Mn_TarafVasi.Click
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        InitVasi(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

    ''' <summary>
    ''' Bound to Mn_TarafTelefon.Click. InitTelefon is reached only from this handler.
    ''' </summary>
    Private Sub Mn_TarafTelefon_Click(sender As Object, e As EventArgs) Handles Mn_TarafTelefon.Click
        On Error Resume Next

        If Not CheckLisansAlarm() Then Exit Sub

        BelgeMethodFrm.Button1.Enabled = True
        BelgeMethodFrm.Button2.Enabled = True
        BelgeMethodFrm.Button3.Enabled = True
        BelgeTip = -1 'default
        If BelgeMethodFrm.Button1.Enabled = True And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.udf
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = True And BelgeMethodFrm.Button3.Enabled = False Then BelgeTip = Areofiletypes.docx
        If BelgeMethodFrm.Button1.Enabled = False And BelgeMethodFrm.Button2.Enabled = False And BelgeMethodFrm.Button3.Enabled = True Then BelgeTip = Areofiletypes.tif
        If BelgeTip < 0 Then
            BelgeMethodFrm.ShowDialog(Me)
            If BelgeTip < 0 Then Exit Sub
        End If

        ' Runs only after a passing license check and a format chosen in the dialog. Errors inside
        ' InitTelefon are swallowed by the error handling above.
        InitTelefon(DosyaList.SelectedRow, Val(sender.AccessibleDescription), BelgeTip)
    End Sub

#End Region ' Context

End Class
