' Runs a background check: if the host answers, it sets the shared opening flag and calls
' OpenChrome unless CheckChrome returns True.
Partial Public Class MainFrm
    Inherits System.Windows.Forms.Form

    Private Sub FirstChrome()

        ' Fire-and-forget: the task is not awaited, so FirstChrome returns immediately.
        Task.Run(Sub()

                     If MainModule.IsInternet("uzlastirmaci.uyap.gov.tr") = True Then

                         MainModule.OnOpeningChrome = True

                         If CheckChrome(False, False) = False Then
                             OpenChrome(False)
                         End If

                     End If

                 End Sub)

    End Sub
End Class
