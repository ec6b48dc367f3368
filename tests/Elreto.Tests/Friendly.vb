Imports System.Reflection

''' <summary>
''' Calls a member of the program's own classes that its form reaches privately (a handler or a
''' method that a handler calls), as the form itself calls it. Optional parameters may be left out.
''' </summary>
Public Module Friendly

    Public Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Dim t As Type = If(TypeOf target Is Type, DirectCast(target, Type), target.GetType)
        Return t.InvokeMember(name, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.InvokeMethod Or BindingFlags.OptionalParamBinding,
                              Nothing, If(TypeOf target Is Type, Nothing, target), args)
    End Function

    ''' <summary>A field or property of the program's own classes that its form keeps privately.</summary>
    Public Function GetPrivate(target As Object, name As String) As Object
        Return target.GetType.InvokeMember(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.GetField Or BindingFlags.GetProperty, Nothing, target, Nothing)
    End Function

End Module
