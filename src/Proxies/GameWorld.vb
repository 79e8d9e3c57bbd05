''' <summary>Calls of the form () As GTA.Player.</summary>
Friend NotInheritable Class GameWorld
    ''' <summary>
    ''' The lambda reads GTA.Game.Player on every call, so each caller gets the player current at
    ''' that moment; it returns the Player object itself, not its Ped.
    ''' </summary>
    Friend Shared GetPlayerPedHandler As Func(Of GTA.Player) = Function() GTA.Game.Player
    ''' <summary>
    ''' This and the eighteen fields after it copy GetPlayerPedHandler at initialization;
    ''' reassigning GetPlayerPedHandler later does not change them.
    ''' </summary>
    Friend Shared igu As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared PlayerGetter As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared Player As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared GetPlayerCall As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared Target01 As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared PlayerOp As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared GetPlayerHandler As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared PlayerRef As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared DefaultTarget As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared PlayerAccessor As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared GetPlayerHandle As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared PlayerSource As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared CurrentHandler As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared Token As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared GetPlayerTarget As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared Handler As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared Slot As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared DefaultKey As Func(Of GTA.Player) = GetPlayerPedHandler
    Friend Shared PlayerToken As Func(Of GTA.Player) = GetPlayerPedHandler

    ''' <summary>
    ''' Current, Fetch, Get, GetPlayer, GetPlayerPed, Invoke, Read, Run and igv all return slot(),
    ''' so the caller decides the source.
    ''' </summary>
    Friend Shared Function Current(slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    Friend Shared Function Fetch(slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    ''' <summary>
    ''' The brackets let Get, a Visual Basic keyword, serve as a method name.
    ''' </summary>
    Friend Shared Function [Get](slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    Friend Shared Function GetPlayer(slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    Friend Shared Function GetPlayerPed(slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    Friend Shared Function Invoke(slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    Friend Shared Function Read(slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    Friend Shared Function Run(slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    Friend Shared Function igv(slot As Func(Of GTA.Player)) As GTA.Player
        Return slot()
    End Function

    ''' <summary>
    ''' The one member here that takes no slot: it calls igu, so replacing igu redirects LocalPlayer
    ''' while the other fields keep their original delegate.
    ''' </summary>
    Friend Shared Function LocalPlayer() As GTA.Player
        Return igu()
    End Function
End Class
