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
        Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
        ModWorld.GiveMaxHealth(ctx)
        Return ctx
    End Function

    ''' <summary>
    ''' Grab: the character's pick-up (UpdateTarget, what its melee states ask for through FollowTasks)
    ''' runs its BehaviorTimer, which hands the downed ped to the grab controller; under the
    ''' character's own tick the controller plays its grab clip, then carries the ped in the hand
    ''' (attached to the controller's hand prop on the character); then throws it at a point: released
    ''' with a velocity, it lands far away.
    ''' </summary>
    <Fact>
    Public Sub TheCharacterPicksUpADownedPedCarriesItAndThrowsIt()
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

            ' The throw, as AimTask's stage 50 asks it (PBS.69): GoToPoint on the grab controller at 3 x
            ' Weight. No file gives PedSettings.Weight an ini key: given here as a loader would have.
            ctx.Config.Weight = 1.5
            Dim start As Vector3 = GTA.Game.Player.Character.Position
            MoveTasks.GoToPoint(ctx.Data, start + New Vector3(0, 20, 0), 3.0 * ctx.Config.Weight, False, True, MoveTasks.GoToPointSource)
            Assert.True(ModWorld.RunCharacter(ctx, 100, Function() Not victim.IsAttached()), "released")
            Assert.True(victim.Velocity.Length() > 1, "thrown with velocity " & victim.Velocity.ToString())
            ModWorld.RunCharacter(ctx, 60)
            Assert.True(victim.Position.DistanceTo(start) > 10 AndAlso victim.HeightAboveGround < 2, "lands away at " & victim.Position.ToString())
            Assert.Null(StandIn.LastException)
        End Using
    End Sub
End Class
