Imports GTA
Imports GTA.Math
Imports Xunit

''' <summary>
''' Faults that showed only when the mod ran for a while behind the registration check (a soak of
''' the character, AI fighters and bystanders): one short fact each.
''' </summary>
<Collection("World")>
Public Class RuntimeTests

    ''' <summary>
    ''' The crowd scan (PedScan, as CrowdController.UpdatePeds calls it) holds peds only: the crowd reads
    ''' every entry as a Ped outside any Try, so a vehicle near the player threw out of the AI's tick.
    ''' </summary>
    <Fact>
    Public Sub TheCrowdScanHoldsPedsOnly()
        Using w As New ModWorld()
            Dim player As Ped = GTA.Game.Player.Character
            ModWorld.Spawn(New Vector3(5, 0, 0))
            World.CreateVehicle(New Model("adder"), player.Position + New Vector3(-6, 2, 0))
            PedScan.Run(player, 100, True, True, 100, -1, True, PedScan.Handler)
            Assert.NotEmpty(PedTracking.PedSystem.Crowds.CrowdController.ScannedEntities)
            Assert.All(PedTracking.PedSystem.Crowds.CrowdController.ScannedEntities, Sub(e) Assert.IsType(Of Ped)(e))
        End Using
    End Sub

    ''' <summary>
    ''' The crowd's candidate check (CrowdController.UpdateCandidates, ActionCheck.Default) runs after a
    ''' candidate in a vehicle was swapped for its vehicle, so it takes any entity: it drops the dead.
    ''' </summary>
    <Fact>
    Public Sub TheCrowdsCandidateCheckTakesAVehicle()
        Using w As New ModWorld()
            Dim car As Vehicle = World.CreateVehicle(New Model("adder"), New Vector3(5, 0, 0))
            Assert.True(ActionCheck.Test(car, ActionCheck.Default))
            Dim ped As Ped = ModWorld.Spawn(New Vector3(3, 0, 0))
            ped.Kill()
            Assert.False(ActionCheck.Test(ped, ActionCheck.Default))
        End Using
    End Sub

    ''' <summary>
    ''' A character's steering to a point (ApplySteering, as TryGoToPosition runs it for an AI on foot)
    ''' first checks its ped (whether ragdolled), not the grab controller's idle state.
    ''' </summary>
    <Fact>
    Public Sub ACharacterSteersToAPoint()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            ctx.ApplySteering(GTA.Game.Player.Character.Position + New Vector3(5, 0, 0))
        End Using
    End Sub

    ''' <summary>
    ''' A strike's reaction (RunReaction, as ApplyFlightControls runs it) keeps its sound slot up on every
    ''' pass past its first 200 ms, also before that slot's sound is made (3 s in): it holds no sound then.
    ''' </summary>
    <Fact>
    Public Sub AStrikesReactionRunsBeforeItsSecondSoundIsMade()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            StandIn.RunFrames(40)
            ctx.RunStateMachine(False) ' the strike starts (Level 1)
            For frame As Integer = 1 To 30
                StandIn.RunFrame()
                ctx.RunReaction()
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A hostile railgunner's beam (PedRecord, as ManagePedGuards records a shooting ped) leaves along the
    ''' ped's forward plus (-2.8, 0, 3), whatever way the ped faces.
    ''' </summary>
    <Fact>
    Public Sub ARailgunnersBeamLeavesAlongItsFacing()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim foe As Ped = ModWorld.Spawn(New Vector3(3, 10, 0))
            foe.Heading = 90
            Dim beam As New App.PedBehaviorScript.PedRecord(foe, False)
            Dim field = Function(name As String) GetType(App.PedBehaviorScript.PedRecord).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(beam)
            Assert.True(ModWorld.RunUntil(60, Function()
                                                  beam.Update() ' as ManagePedGuards each tick
                                                  Return Not CBool(field("IsPending"))
                                              End Function), "the beam's prop is set up")
            Dim expected As Vector3 = Vector3.Normalize(foe.ForwardVector + New Vector3(-2.8F, 0, 3))
            Assert.True(DirectCast(field("Offset"), Vector3).DistanceTo(expected) < 0.01F, "along " & expected.ToString() & ", not " & field("Offset").ToString())
        End Using
    End Sub

    ''' <summary>
    ''' A state's "If Parent.IsActive2 Then ite(Parent, False, False)" (the super jump, PBS.58) switches the
    ''' character's flight off: ite is the flight toggle called on another object (ith on Me).
    ''' </summary>
    <Fact>
    Public Sub AStateSwitchesItsCharactersFlightOff()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            StandIn.RunFrames(70)
            ctx.IsActive2 = True
            ActionInvoker.itl(ctx, False, False, ActionInvoker.ite)
            Assert.False(ctx.IsActive2)
        End Using
    End Sub
End Class
