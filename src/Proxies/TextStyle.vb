''' <summary>Calls of the form (Object) As Object: RuntimeHelpers.GetObjectValue (the copy VB makes of a boxed value), here of a prompt's boxed answer.</summary>
Friend NotInheritable Class TextStyle
    Friend Shared iuf As Func(Of Object, Object) = Function(o As Object) System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(o)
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
