''' <summary>Calls of the form (Object) As TimeSpan.</summary>
Friend NotInheritable Class aai
    Friend Shared kwf As Func(Of Object, TimeSpan) = Function(a) CDate(a).TimeOfDay

    Friend Shared Function kwg(a As Object, slot As Func(Of Object, TimeSpan)) As TimeSpan
        Return slot(a)
    End Function
End Class
