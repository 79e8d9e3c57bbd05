Imports GTA
Imports GTA.Math
Imports Xunit

''' <summary>
''' The grab controller as a character drives it: App creates it on the grabbing ped
''' (PedBehaviorScript.25.vb), ticks its UpdateState every frame (CameraUtil.kof, 30.vb), starts a
''' grab with Holder20 (the pick-up, 56.vb) and a throw at a point with MoveTasks.GoToPoint (69.vb).
''' The controller's clock is the wall clock, so each frame also waits 20 ms.
''' </summary>
<Collection("World")>
Public Class GrabTests
    Public Sub New()
        StandIn.Reset()
    End Sub

    Private Shared Sub Tick(grab As Grabbing.GrabController, frames As Integer, Optional until As Func(Of Boolean) = Nothing)
        For i As Integer = 1 To frames
            StandIn.RunFrame()
            CameraUtil.kou(grab, CameraUtil.kof)
            If until IsNot Nothing AndAlso until() Then Return
            Threading.Thread.Sleep(20)
        Next
    End Sub

    <Fact>
    Public Sub ADownedPedIsPickedUpThenThrownAwayFromTheGrabber()
        Dim grabber As Ped = GTA.Game.Player.Character
        Dim victim As Ped = World.CreatePed(New Model("a_m_y_hipster_01"), grabber.Position + New Vector3(0, 1, 0))
        StandIn.Ragdoll(StandIn.Entities(victim.Handle), 5000, 0)
        Dim grab As New Grabbing.GrabController(grabber)
        grab.IsFrozen2 = False
        grab.BasePosition2.Z = 0.0F

        grab.IsSwitching = True
        grab.IsLocked = True
        Holder20.Invoke(grab, victim, False, False, False, False, Holder20.Holder20Slot01)
        Tick(grab, 60, Function() victim.IsAttached())
        ' Held in the grabber's hand (through the controller's hidden hand prop).
        Assert.True(victim.IsAttached())
        Assert.True(victim.GetEntityAttachedTo().IsAttachedTo(grabber))

        MoveTasks.GoToPoint(grab, grabber.Position + New Vector3(0, 20, 0), 3.0 * 1.5, False, True, MoveTasks.GoToPointSource)
        Tick(grab, 60, Function() Not victim.IsAttached())
        Assert.False(victim.IsAttached())
        Assert.True(Vector3.Dot(victim.Velocity, victim.Position - grabber.Position) > 0, "thrown with velocity " & victim.Velocity.ToString())
    End Sub
End Class
