''' <summary>Calls of the form (GTA.Entity) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class ArgConverter
    ''' <summary>
    ''' CType applies the scripting library's Entity-to-InputArgument conversion, so an entity can
    ''' be passed as a native-call argument.
    ''' </summary>
    Friend Shared FromEntityHandler As Func(Of GTA.Entity, GTA.Native.InputArgument) = Function(e) CType(e, GTA.Native.InputArgument)

    Friend Shared Function FromEntity(e As GTA.Entity, slot As Func(Of GTA.Entity, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(e)
    End Function
End Class
