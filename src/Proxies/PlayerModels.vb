''' <summary>Calls of the form (Player) As InputArgument: the implicit InputArgument conversion of a player.</summary>
Friend NotInheritable Class PlayerModels
    Friend Shared jii As Func(Of GTA.Player, GTA.Native.InputArgument) = Function(p As GTA.Player) CType(p, GTA.Native.InputArgument)

    Friend Shared Function jij(p As GTA.Player, slot As Func(Of GTA.Player, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(p)
    End Function
End Class
