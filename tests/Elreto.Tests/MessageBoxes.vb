''' <summary>
''' Answers the modal boxes that an in-process action shows, and returns their captions: Answer
''' answers message boxes with the given result, Accept presses the AcceptButton of dialogs (print
''' dialog and the like), Dismiss their CancelButton.
''' </summary>
Public Module MessageBoxes

    Public Function Answer(action As Action, Optional result As DialogResult = DialogResult.Cancel) As List(Of String)
        Return Watch(action, Function(f) f.GetType.Name.Contains("MessageBox"), Sub(f)
                                                                                   f.DialogResult = result
                                                                                   f.Close()
                                                                               End Sub)
    End Function

    Public Function Accept(action As Action) As List(Of String)
        Return Watch(action, Function(f) f.Modal AndAlso f.AcceptButton IsNot Nothing, Sub(f) f.AcceptButton.PerformClick())
    End Function

    Public Function Dismiss(action As Action) As List(Of String)
        Return Watch(action, Function(f) f.Modal AndAlso f.CancelButton IsNot Nothing, Sub(f) f.CancelButton.PerformClick())
    End Function

    Private Function Watch(action As Action, isBox As Func(Of Form, Boolean), reply As Action(Of Form)) As List(Of String)
        Dim shown As New List(Of String)
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                           If isBox(f) Then shown.Add(f.Text) : reply(f)
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        Return shown
    End Function

End Module
