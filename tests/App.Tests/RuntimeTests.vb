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
End Class
