''' <summary>Calls of the form (GTA.Entity) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class EntityArgs
    ''' <summary>
    ''' The lambda converts with CType, relying on the conversion operator InputArgument defines for
    ''' Entity. Because the field is Private, only code in this class could replace it, and the
    ''' shown code never does.
    ''' </summary>
    Private Shared _FromEntity As Func(Of GTA.Entity, GTA.Native.InputArgument) = Function(e) CType(e, GTA.Native.InputArgument)
    ''' <summary>
    ''' This returns the _FromEntity delegate itself, not a converted value; the two-argument
    ''' FromEntity overload is the one that converts.
    ''' </summary>
    Friend Shared Function FromEntity() As Func(Of GTA.Entity, GTA.Native.InputArgument)
        Return _FromEntity
    End Function
    ''' <summary>
    ''' These copy _FromEntity when the type initializes, so they must stay declared after it.
    ''' </summary>
    Friend Shared FromEntityTarget As Func(Of GTA.Entity, GTA.Native.InputArgument) = _FromEntity
    Friend Shared FromFn As Func(Of GTA.Entity, GTA.Native.InputArgument) = _FromEntity
    Friend Shared Op As Func(Of GTA.Entity, GTA.Native.InputArgument) = _FromEntity

    Friend Shared Function Convert(e As GTA.Entity, slot As Func(Of GTA.Entity, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(e)
    End Function

    Friend Shared Function From(e As GTA.Entity, slot As Func(Of GTA.Entity, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(e)
    End Function

    Friend Shared Function FromEntity(e As GTA.Entity, slot As Func(Of GTA.Entity, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(e)
    End Function

    Friend Shared Function Run(e As GTA.Entity, slot As Func(Of GTA.Entity, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(e)
    End Function
End Class
