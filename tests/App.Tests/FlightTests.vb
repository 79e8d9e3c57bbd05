Imports GTA
Imports Xunit

''' <summary>
''' Flight on and off of the player's powered character, beginning behind the registration check.
''' While unregistered OnTick stops at that check before its sweep over ArchivedItems, so each frame
''' the test runs the sweep's step on the character (ScriptCalls.Target07) as OnTick does once the
''' check has let it on. No key, control or menu row in the files reaches the flight toggle: the
''' test uses the character's own Public entries, Initialize (the flight request that its tick turns
''' into ApplyFlightControls) and ApplyFlightControls (the toggle), as that missing input would.
''' </summary>
<Collection("World")>
Public Class FlightTests

    <Fact>
    Public Sub FlightGoesOnWithALaunchAndOffAgain()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            Dim st As EntityState = StandIn.GetState(GTA.Game.Player.Character.Handle)
            ModWorld.RunCharacter(ctx, 30)
            Assert.False(ctx.IsActive2)

            ctx.Initialize()
            ModWorld.RunCharacter(ctx, 1)
            ' On: the ground-slam take-off (game sound, dust, slow motion, shake) and flight is on.
            Assert.True(ctx.IsActive2)
            Assert.Equal(1, ModWorld.Count("sound #53116 #53144"))
            Assert.Equal(1, ModWorld.Count("timescale 0.5"))
            Assert.Equal(1, ModWorld.Count("shake gameplay MediumExplosion"))
            ModWorld.RunCharacter(ctx, 90)
            Assert.True(ctx.IsActive2)

            ctx.ApplyFlightControls()
            ModWorld.RunCharacter(ctx, 30)
            ' Off: it stays off, on the ground, with no second take-off.
            Assert.False(ctx.IsActive2)
            Assert.Equal(1, ModWorld.Count("sound #53116 #53144"))
            Assert.Equal(1.0F, st.Position.Z, 2)
            Assert.Null(StandIn.LastException)
        End Using
    End Sub
End Class
