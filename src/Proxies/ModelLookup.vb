''' <summary>Calls of the form (Object) As GTA.Ped.</summary>
Friend NotInheritable Class ModelLookup
    ''' <summary>
    ''' Reads Player.Character through CType, so a value that is not a Player throws
    ''' InvalidCastException. Most fields below are aliases of this delegate.
    ''' </summary>
    Friend Shared ResolveHandler As Func(Of Object, GTA.Ped) = Function(a) CType(a, GTA.Player).Character
    ''' <summary>
    ''' Asks a GrabAnimator for its target ped through FindTargetPed; Field aliases this delegate.
    ''' </summary>
    Friend Shared Target As Func(Of Object, GTA.Ped) = Function(a) DirectCast(a, Global.Grabbing.GrabController.GrabAnimator).FindTargetPed()
    ''' <summary>
    ''' Returns the ped currently held by a GrabController2 instance.
    ''' </summary>
    Friend Shared PedCall As Func(Of Object, GTA.Ped) = Function(a) DirectCast(a, Grabbing.GrabController.GrabController2).GetGrabbedPed()
    Friend Shared igw As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared CharacterGetter As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared Character As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared GetCharacterCall As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared Target01 As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared CharacterOp As Func(Of Object, GTA.Ped) = ResolveHandler
    ''' <summary>
    ''' ResolveSlot, igz and PlayerPed are three separate lambdas with the same BlipTarget body, so
    ''' each can be replaced on its own. PlayerPed returns the BlipTarget's context ped, not
    ''' Player.Character.
    ''' </summary>
    Friend Shared ResolveSlot As Func(Of Object, GTA.Ped) = Function(a) DirectCast(a, App.PedBehaviorScript.PedContext.BlipTarget).GetContextPed()
    Friend Shared GetCharacterHandler As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared CharacterRef As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared DefaultTarget As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared igz As Func(Of Object, GTA.Ped) = Function(a) DirectCast(a, App.PedBehaviorScript.PedContext.BlipTarget).GetContextPed()
    Friend Shared CharacterAccessor As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared GetCharacterHandle As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared ResolveAction As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared FindHandler As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared PlayerPed As Func(Of Object, GTA.Ped) = Function(a) DirectCast(a, App.PedBehaviorScript.PedContext.BlipTarget).GetContextPed()
    Friend Shared Token As Func(Of Object, GTA.Ped) = ResolveHandler
    ''' <summary>
    ''' Field copies Target, so it must stay below Target; likewise, every ResolveHandler alias must
    ''' stay below ResolveHandler.
    ''' </summary>
    Friend Shared Field As Func(Of Object, GTA.Ped) = Target
    Friend Shared GetCharacterTarget As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared OwnerCall As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared Handler As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared Slot As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared GetPedHandler As Func(Of Object, GTA.Ped) = ResolveHandler
    Friend Shared CharacterToken As Func(Of Object, GTA.Ped) = ResolveHandler

    ''' <summary>
    ''' Find, Get, GetCharacter, GetPed, Invoke, Read, Resolve, Run and iha are interchangeable, and
    ''' the argument type each accepts depends only on the slot. For example, GetPed(player, Target)
    ''' throws InvalidCastException, because a Player is not a GrabAnimator.
    ''' </summary>
    Friend Shared Function Find(a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    Friend Shared Function [Get](a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    Friend Shared Function GetCharacter(a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    Friend Shared Function GetPed(a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    Friend Shared Function Read(a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    Friend Shared Function Resolve(a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    Friend Shared Function iha(a As Object, slot As Func(Of Object, GTA.Ped)) As GTA.Ped
        Return slot(a)
    End Function

    ''' <summary>
    ''' Uses igw, the Player.Character resolver, so CharacterOf expects a Player. It reads igw at
    ''' call time.
    ''' </summary>
    Friend Shared Function CharacterOf(a As Object) As GTA.Ped
        Return igw(a)
    End Function
End Class
