''' <summary>
''' Answers the message boxes that an action shows (they are modal) with the given result, and
''' returns their captions.
''' </summary>
Public Module MessageBoxes

    Public Function Answer(action As Action, Optional result As DialogResult = DialogResult.Cancel) As List(Of String)
        Dim shown As New List(Of String)
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If f.GetType.Name.Contains("MessageBox") Then shown.Add(f.Text) : f.DialogResult = result : f.Close()
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return shown
    End Function

End Module
