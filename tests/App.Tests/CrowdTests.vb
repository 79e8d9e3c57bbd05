Imports System.IO
Imports GTA
Imports GTA.Math
Imports PedTracking
Imports Xunit

''' <summary>
''' The crowd's choice of a target (PedSystem.Crowds, CrowdController) as the mod drives it: the
''' player's character is registered (CrowdRegistry, 25.vb), the spawned characters join a side
''' (GroupAssigner, 4.vb), and each attack tick tells the player's controller to look for a target
''' (AlertSystem.Notify, 90.vb). The crowd reads the wall clock through its Clock slots; the test
''' sets them to the second it plays.
''' </summary>
<Collection("World")>
Public Class CrowdTests
    Private ReadOnly start As New Date(2026, 1, 1, 12, 0, 0)

    Public Sub New()
        StandIn.Reset()
    End Sub

    Private Sub At(second As Double)
        Clock.NowGetter = Function() start.AddSeconds(second)
        Clock.Source = Clock.NowGetter
    End Sub

    ''' <summary>The handle of the target picked at the given second (0 for none).</summary>
    Private Function Pick(member As Object, second As Double) As Integer
        At(second)
        AlertSystem.Notify(member, False, AlertSystem.NotifyOp)
        Dim picked = TryCast(DirectCast(member, PedSystem.Crowds.CrowdController).Candidate, Entity)
        Return If(picked Is Nothing, 0, picked.Handle)
    End Function

    Private Shared Function Spawn(x As Single) As Ped
        Return World.CreatePed(New Model("a_m_y_hipster_01"), New Vector3(x, 0, 1))
    End Function

    <Fact>
    Public Sub ThePlayersSidePicksAnEnemyNearbyButNotItsOwnSideNorTheSameEnemyWithinNineSeconds()
        Dim realClock = Clock.NowGetter
        Try
            At(0)
            Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Dim crowds As New PedSystem.Crowds(folder)
            Dim ally As Ped = Spawn(2)
            Dim enemy As Ped = Spawn(6)
            GroupAssigner.Assign(crowds, ally, GroupAssigner.AsFollower)
            GroupAssigner.Assign(crowds, enemy, GroupAssigner.AsAttacker)
            Dim member As Object = CrowdRegistry.Register(crowds, GTA.Game.Player.Character, CrowdRegistry.Registrar)

            Assert.Equal(enemy.Handle, Pick(member, 0))
            ' Held for 30 s the target is dropped; for 9 s it is left out, and the ally is never taken.
            Dim picked As Integer = Pick(member, 31)
            Assert.NotEqual(enemy.Handle, picked)
            Assert.NotEqual(ally.Handle, picked)
            Assert.NotEqual(enemy.Handle, Pick(member, 39))
            Assert.Equal(enemy.Handle, Pick(member, 41))
        Finally
            Clock.NowGetter = realClock
            Clock.Source = realClock
        End Try
    End Sub
End Class
