Imports GTA
Imports GTA.Math
Imports Xunit

''' <summary>
''' The powered character's melee jobs, beginning behind the registration check (ModWorld.TakeOn).
''' While unregistered, OnTick returns at the script's own check (OverlayHandleA) before its sweep
''' over ArchivedItems, so each frame here also runs that sweep's step on the character
''' (ScriptCalls.Target07, PedContext.RunStateMachine), as OnTick does once the check lets it on.
''' </summary>
<Collection("World")>
Public Class MeleeTests

    Private Shared Function Begin(w As ModWorld) As App.PedBehaviorScript.PedContext
        w.WritePreset("s_m_y_ranger_01")
        w.StartMod()
        StandIn.RunFrames(5)
        Return w.TakeOn(w.Entry("Ranger"))
    End Function

    ''' <summary>
    ''' Grab: the character's pick-up (its entry UpdateTarget, which nothing in the files calls: the test
    ''' stands for the missing input; the head rip-off asks the same pick-up itself) runs its
    ''' BehaviorTimer, which hands the downed ped to the grab controller; under the character's own tick the controller plays its grab clip, then carries the ped in the hand
    ''' (attached to the controller's hand prop on the character). Its throw (the controller's move to
    ''' a point, GrabTests) is asked for only by the rip-offs' throws, which nothing in the files starts.
    ''' </summary>
    <Fact>
    Public Sub TheCharacterPicksUpADownedPedAndCarriesIt()
        Using w As New ModWorld()
            Dim ctx As App.PedBehaviorScript.PedContext = Begin(w)
            Dim victim As Ped = ModWorld.Spawn(New Vector3(0, 1.5F, 0))
            StandIn.Ragdoll(StandIn.GetState(victim.Handle), 5000, 0)
            ModWorld.RunCharacter(ctx, 5)

            ctx.UpdateTarget(victim, False)
            Assert.True(ModWorld.RunCharacter(ctx, 30, Function() ctx.Data.Target IsNot Nothing))
            Assert.Equal(victim.Handle, CType(ctx.Data.Target, Entity).Handle)
            Assert.True(ModWorld.RunCharacter(ctx, 60, Function() victim.IsAttached()))
            Assert.True(victim.GetEntityAttachedTo().IsAttachedTo(GTA.Game.Player.Character))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub
End Class
