Imports System.Reflection
Imports System.Windows.Forms
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports Xunit

''' <summary>
''' The transformation intro by its setting (TTransformationType; PBS.5 ProcessTransformations). Taking on a
''' preset (AttachTarget, PBS.6) runs the registration check in its middle, so the test begins behind it:
''' it does what AttachTarget does next (the entry, stage 1, the flame flag, the setting, the stage clock).
''' OnTick runs the intro before its own overlay check (PBS.9), so plain frames play it. At the top the
''' intro switches the character through TryGrabEntity, which runs the check again: the refusal shows
''' (closed with Enter) and the outfit stays; the intro then lands and cleans up (PBS.7 ProcessStageLogic).
''' </summary>
<Collection("World")>
Public Class TransformTests

    <Fact>
    Public Sub TheFlyUpIntroTakesOffLandsAndCleansUp()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim player As Ped = GTA.Game.Player.Character
            Dim model As Integer = player.Model.Hash
            Dim start As Vector3 = player.Position
            ' No file gives the setting (CurrentMode) an ini key: given here as a loader would have.
            SetField(w, "CurrentMode", App.PedBehaviorScript.TTransformationType.Fast_suit_change_fly_up)
            SetField(w, "ModeHandle", w.Entry("Ranger"))
            SetField(w, "ModeIndex", CByte(1))
            SetField(w, "IsActive2", True)
            SetField(w, "_currentTransformation", w.Field("CurrentMode"))
            SetField(w, "LastTimestamp", Clock.GetNow(Clock.NowAccessor))

            Dim top As Single = start.Z
            Dim closed As Boolean = False
            Dim ended As Boolean = ModWorld.RunUntil(600, Function()
                                                              top = System.Math.Max(top, player.Position.Z)
                                                              If Not closed AndAlso ModWorld.Count("""#85934") > 0 Then StandIn.PressKey(Keys.Return) : closed = True
                                                              Return CByte(w.Field("ModeIndex")) = 0
                                                          End Function)

            Assert.True(ended, "the intro ends")
            Assert.True(ModWorld.Count("anim ped #" & player.Handle & " #13158 #20710") > 0, "the crouch")
            Assert.True(ModWorld.Count("anim ped #" & player.Handle & " #13256 #20670") > 0, "the jump")
            Assert.Equal(14, ModWorld.Count("particle looped #12796 #20560 on ped #" & player.Handle))
            Assert.Equal(9, ModWorld.Count("#20754 #20726"))
            Assert.True(top > start.Z + 95, "the take-off, 100 up")
            Assert.True(closed, "the switch at the top runs the check: the refusal")
            Assert.Equal(model, player.Model.Hash)
            ' The clean-up: the scripted camera gone, the clips stopped, the player loose and back down.
            Assert.Equal(1, ModWorld.Count("camera destroy"))
            Assert.Equal(1, ModWorld.Count("camera gameplay"))
            Assert.False([Function].Call(Of Boolean)(Hash.IS_ENTITY_PLAYING_ANIM, player, "#13256", "#20670", 3))
            Assert.False(StandIn.GetState(player.Handle).Frozen)
            Assert.True(player.Position.DistanceTo(start) < 3, "landed where it took off")
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    Private Shared Sub SetField(w As ModWorld, name As String, value As Object)
        GetType(App.PedBehaviorScript).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(w.Script, value)
    End Sub
End Class
