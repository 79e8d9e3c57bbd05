''' <summary>Calls of the form (Object) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class NativeArgs
    ''' <summary>
    ''' Converts in two steps: the Object is cast to GTA.Entity, then the Entity's InputArgument
    ''' conversion is applied, so a Ped or any other Entity works but a value that is not an Entity
    ''' throws InvalidCastException.
    ''' </summary>
    Friend Shared FromPedHandler As Func(Of Object, GTA.Native.InputArgument) = Function(a) CType(CType(a, GTA.Entity), GTA.Native.InputArgument)
    ''' <summary>
    ''' Every field from here to FromPedToken starts as the same FromPedHandler delegate, so they
    ''' behave identically; each holds its own reference, so assigning a new delegate to one of them
    ''' does not change the others.
    ''' </summary>
    Friend Shared ivy As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared FromPedCall As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared Converter As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared PedOp As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared ToArgumentHandler As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared FromPedRef As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared DefaultTarget As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared Op As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared ConvertSlot As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared Handler As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared FromEntityHandler As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared ToArgumentTarget As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler
    Friend Shared FromPedToken As Func(Of Object, GTA.Native.InputArgument) = FromPedHandler

    ''' <summary>
    ''' Convert, FromEntity, FromObject, FromPed, Invoke, ToArgument and ivz all just return
    ''' slot(a); the method chosen has no effect on the conversion, only the delegate passed as slot
    ''' does.
    ''' </summary>
    Friend Shared Function Convert(a As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function FromEntity(a As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function FromObject(a As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function FromPed(a As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function ToArgument(a As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function

    Friend Shared Function ivz(a As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function
End Class
