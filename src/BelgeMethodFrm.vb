''' <summary>
''' Asks which document format to produce and reports the choice through the shared BelgeTip: 0 for
''' the UYAP editor, 1 for Word or LibreOffice/OpenOffice, 2 for a multi-page TIF, and -1 when
''' Escape cancels. Tooltips set at load describe what is installed. The first two buttons ignore
''' clicks when their tool is missing, which leaves the form open.
''' </summary>
Public Class BelgeMethodFrm

    Dim MyToolTip As New ToolTip With {
        .IsBalloon = True
    }

    Private Sub BelgeMethodFrm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        On Error Resume Next

        If IsWordInstalled() = False And IsLibreInstalled() = False Then
            MyToolTip.SetToolTip(Me.Button2, "Sistemde Microsoft Word, LibreOffice ya da OpenOffice gibi bir kurulum bulunamadı.")
        Else
            ' When both Word and LibreOffice are installed, the Word tooltip is the one shown.
            If IsWordInstalled() Then
                MyToolTip.SetToolTip(Me.Button2, "Microsoft Word " & WordVer)
            ElseIf IsLibreInstalled() Then
                MyToolTip.SetToolTip(Me.Button2, "LibreOffice ya da OpenOffice")
            End If
        End If

        If IsUYAPInstalled() = False Then
            MyToolTip.SetToolTip(Me.Button1, "Sistemde UYAP Doküman Editörü kurulumu bulunamadı.")
        Else
            MyToolTip.SetToolTip(Me.Button1, UYAPVer)
        End If

        MyToolTip.SetToolTip(Me.Button3, "Çok sayfalı TIF görüntü belgesi.")

    End Sub

    Private Sub BelgeMethodFrm_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        If e.KeyCode = Keys.Escape Then

            ' The value -1 lets the caller tell a cancel apart from a format choice.
            BelgeTip = -1
            ' This stops the Escape keystroke from also raising KeyPress.
            e.SuppressKeyPress = True

            Me.Close()

        End If

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        If IsUYAPInstalled() = False Then
            Exit Sub
        End If

        BelgeTip = 0
        Me.Close()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        If IsWordInstalled() = False And IsLibreInstalled() = False Then
            Exit Sub
        End If

        BelgeTip = 1
        Me.Close()

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        BelgeTip = 2
        Me.Close()

    End Sub
End Class
