' Shows a standard MessageBox whose button captions are replaced with custom text. MessageBoxEx
' splits the pipe-separated captions into the shared AllButtonsText, records the caption in
' MsgCaption, and starts MsgTimer before the blocking Show call. While the box is open, the Tick
' handler finds the dialog by its window class and caption, stops the timer, and renames up to
' three buttons in child-window order. The timer is stopped again once Show returns.
Partial Module InitModule

    Public Function MessageBoxEx(butnsText As String, text As String, Optional caption As String = "P l e a s e   R e s p o n d", Optional buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional icon As MessageBoxIcon = MessageBoxIcon.None, Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
        ' "Yes|No" gives two captions; passing Nothing leaves every button caption unchanged.
        If butnsText IsNot Nothing Then AllButtonsText = butnsText.Split("|") Else AllButtonsText = Nothing
        MsgCaption = caption
        ' Show blocks until the box closes, so the timer must already be running; its ticks are
        ' processed by the dialog's own message loop.
        MsgTimer.Start()
        Dim dr As DialogResult = MessageBox.Show(text, caption, buttons, icon, defaultButton)
        MsgTimer.Stop()
        Return dr
    End Function
    Private Sub MsgTimer_Tick(sender As Object, e As EventArgs) Handles MsgTimer.Tick
        ' Where user32 is missing (Mono), FindWindow fails and the box keeps its own captions.
        On Error Resume Next
        ' The lookup relies on MsgCaption holding the caption just shown, which is why
        ' MessageBoxEx sets it before starting the timer.
        Dim hwndMsgBox As IntPtr = FindWindow("#32770", MsgCaption)
        If Not hwndMsgBox.Equals(IntPtr.Zero) Then
            ' Stopping on the first match renames the buttons once; while no window is found,
            ' later ticks retry.
            MsgTimer.Stop()
            If AllButtonsText IsNot Nothing Then
                'Find the "OK" button
                Dim hwndMsgBoxButton As IntPtr = FindWindowEx(hwndMsgBox, IntPtr.Zero, "Button", vbNullString)
                If hwndMsgBoxButton <> IntPtr.Zero Then
                    SetWindowText(hwndMsgBoxButton, AllButtonsText(0))
                    'Find the "Cancel" button
                    If AllButtonsText.Length > 1 Then
                        ' Passing the previous button as the start handle continues to the next
                        ' sibling button; captions beyond the buttons found are ignored.
                        Dim hwndbtn As IntPtr = FindWindowEx(hwndMsgBox, hwndMsgBoxButton, "Button", vbNullString)
                        If hwndbtn <> IntPtr.Zero Then
                            SetWindowText(hwndbtn, AllButtonsText(1))
                            If AllButtonsText.Length > 2 Then
                                Dim hwndbtn1 As IntPtr = FindWindowEx(hwndMsgBox, hwndbtn, "Button", vbNullString)
                                If hwndbtn1 <> IntPtr.Zero Then SetWindowText(hwndbtn1, AllButtonsText(2))
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Module
