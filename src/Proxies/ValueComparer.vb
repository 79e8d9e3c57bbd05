''' <summary>Calls of the form (Object, Object, Boolean) As Boolean: the runtime's Object = comparison.</summary>
Friend NotInheritable Class ValueComparer
    Friend Shared AreEqualCall As Func(Of Object, Object, Boolean, Boolean) = AddressOf CompilerServices.Operators.ConditionalCompareObjectEqual
    Friend Shared Handler As Func(Of Object, Object, Boolean, Boolean) = AreEqualCall

    Friend Shared Function AreEqual(a As Object, b As Object, textCompare As Boolean, slot As Func(Of Object, Object, Boolean, Boolean)) As Boolean
        Return slot(a, b, textCompare)
    End Function
End Class
