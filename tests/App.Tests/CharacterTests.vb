Imports System.Collections.Generic
Imports System.Windows.Forms
Imports GTA
Imports GTA.Native
Imports Xunit

''' <summary>
''' Choosing a preset turns the player into it, beginning behind the registration check
''' (ModWorld.TakeOn). While unregistered the script's tick runs that check again on its overlay
''' before the character's work (PBS.9.vb: the refusal, then the overlay, and a return before the
''' ArchivedItems sweep), so the test then does each frame what OnTick does once the check lets the
''' character on: the HUD (DrawMarkers), its menu sync (UpdateState) and the sweep's step.
''' </summary>
<Collection("World")>
Public Class CharacterTests

    <Fact>
    Public Sub ThePlayerBecomesThePresetsCharacter()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01", "[#496521]", "#49338=prop_cs_hat", "#49668=31086", "#49684=0.1", "#49712=0", "#49740=0.2", "#49768=0", "#49796=90", "#49824=0")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            Dim player As Ped = GTA.Game.Player.Character

            ' The check in force: the refusal (closed with Enter), then the overlay.
            Assert.True(ModWorld.RunUntil(60, Function() ModWorld.Count("""#85934") > 0), "the refusal")
            StandIn.PressKey(Keys.Return)
            Assert.True(ModWorld.RunUntil(60, Function() ModWorld.Count("""#81482""") > 0), "the overlay")
            For frame As Integer = 1 To 120
                StandIn.RunFrame()
                BehindTheCheck(w)
            Next

            Assert.Equal(New Model("s_m_y_ranger_01").Hash, player.Model.Hash)
            Dim hat As Entity = DirectCast(w.Entry("Ranger").Properties(0).Entity, Entity)
            Assert.True(hat.IsAttachedTo(player))
            Assert.Equal(31086, StandIn.GetState(hat.Handle).AttachBone)
            Assert.True(ModWorld.Count("#22452") > 100, "the health bar of the HUD")
            Assert.False(player.IsDead)
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    <Fact>
    Public Sub APresetWithAStateSwitchedOnIsTakenOn()
        Using w As New ModWorld()
            ' The ground punch (label token #51194) offered: its TitleText flag (#73598) on.
            w.WritePreset("s_m_y_ranger_01", "[#51194]", "#73598=True")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            Dim punch = ctx.Candidates.Find(Function(s) CStr(s.Payload) = "#51194")
            Assert.True(punch.TitleText)
            ' The constructor's first pick ran before the profile load (no profile: the punch pruned); the
            ' menu closing after the choice clears the picks (PBS.9:56), and the character's next pick
            ' (RunStateMachine, PBS.52:84) draws from the states switched on.
            ScriptCalls.Run(ctx, ScriptCalls.Target06)
            ScriptBinder.Attach(ctx, ScriptBinder.Attachment)
            Assert.Contains(punch, DirectCast(GetType(App.PedBehaviorScript.PedContext).GetField("Entries", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(ctx), List(Of App.PedBehaviorScript.PedContext.StateBase)))
        End Using
    End Sub

    <Fact>
    Public Sub AnIdleCharacterHoldsItsPose()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            ModWorld.RunCharacter(ctx, 60)
            ' The upper-body pose (UpdateFlightPose) starts once, and the timed check that follows it in
            ' the same tick steps the pose rather than stopping every flight clip.
            Assert.Equal(1, ModWorld.Count("#13128 #52462 duration"))
            Assert.True([Function].Call(Of Boolean)(Hash.IS_ENTITY_PLAYING_ANIM, GTA.Game.Player.Character, "#13128", "#52462", 3))
        End Using
    End Sub

    ''' <summary>What OnTick does past the overlay's check (PBS.9.vb), without its Try blocks.</summary>
    Private Shared Sub BehindTheCheck(w As ModWorld)
        AnimationPlayer2.Run(w.Script, AnimationPlayer2.Target05)
        AnimationPlayer2.Run(w.Script, AnimationPlayer2.Target06)
        For Each context In DirectCast(w.Field("ArchivedItems"), List(Of App.PedBehaviorScript.PedContext)).ToArray()
            ScriptCalls.Run(context, ScriptCalls.Target07)
        Next
    End Sub
End Class
