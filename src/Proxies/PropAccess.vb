''' <summary>Calls of the form (Entity) As InputArgument: the implicit InputArgument conversion of an entity.</summary>
Friend NotInheritable Class PropAccess
    Friend Shared kmz As Func(Of Object, GTA.Native.InputArgument) = Function(e As Object) CType(DirectCast(e, GTA.Entity), GTA.Native.InputArgument)
    Friend Shared ArgumentCall As Func(Of Object, GTA.Native.InputArgument) = kmz

    Friend Shared Function ToArgument(e As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(e)
    End Function

    Friend Shared Function kna(e As Object, slot As Func(Of Object, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(e)
    End Function
End Class
