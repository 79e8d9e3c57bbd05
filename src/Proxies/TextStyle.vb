''' <summary>Calls of the form (Object) As Object: the runtime's Not of an Object operand (a boxed prompt answer or flag).</summary>
Friend NotInheritable Class TextStyle
    Friend Shared iuf As Func(Of Object, Object) = AddressOf CompilerServices.Operators.NotObject
    Friend Shared ApplyAction As Func(Of Object, Object) = iuf
    Friend Shared ConfirmAccessor As Func(Of Object, Object) = iuf
    Friend Shared Normalize As Func(Of Object, Object) = iuf
    Friend Shared Style As Func(Of Object, Object) = iuf

    Friend Shared Function Apply(o As Object, slot As Func(Of Object, Object)) As Object
        Return slot(o)
    End Function

    Friend Shared Function IsConfirmed(o As Object, slot As Func(Of Object, Object)) As Object
        Return slot(o)
    End Function

    Friend Shared Function Read(o As Object, slot As Func(Of Object, Object)) As Object
        Return slot(o)
    End Function

    Friend Shared Function iuh(o As Object, slot As Func(Of Object, Object)) As Object
        Return slot(o)
    End Function
End Class
