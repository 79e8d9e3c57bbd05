Imports System.Reflection
Imports System.Runtime.InteropServices
Imports GTA
Imports GTA.Math
Imports Xunit

''' <summary>
''' The character's finishers on a ped beside it: the head rip-off (MapKey, AimTask 10) and the heart
''' rip-off (ZoneKey, ChaseBehavior 9), beginning behind the registration check (ModWorld.TakeOn). Each
''' is started as the character's approach starts a move (AcquireTarget through zf.krk); each frame runs
''' the sweep's step on the character (ScriptCalls.Target07), whose tick steps the state to its end.
''' </summary>
<Collection("World")>
Public Class FinisherTests

    <DllImport("DismembermentASI.asi")>
    Private Shared Function IsBoneHidden(ped As Integer, bone As Integer) As Integer
    End Function

    Private Shared Function Character(w As ModWorld) As App.PedBehaviorScript.PedContext
        w.WritePreset("s_m_y_ranger_01")
        IO.File.WriteAllText(IO.Path.Combine(w.Folder, "#98110"), "")
        w.StartMod()
        StandIn.RunFrames(5)
        Return w.TakeOn(w.Entry("Ranger"))
    End Function

    ''' <summary>Starts the state on the victim and ticks the character until the state has passed the given level and ended.</summary>
    Private Shared Function RunToEnd(ctx As App.PedBehaviorScript.PedContext, state As App.PedBehaviorScript.PedContext.StateBase, victim As Entity, level As Integer) As Boolean
        zf.krn(state, victim, New Vector3(), True, zf.krk)
        Dim reached As Boolean = False
        Return ModWorld.RunCharacter(ctx, 200, Function()
                                                  If state.Level >= level Then reached = True
                                                  Return reached AndAlso state.Level = 0
                                              End Function)
    End Function

    <Fact>
    Public Sub TheHeadRipOffTakesTheVictimsHeadOff()
        Using w As New ModWorld()
            Dim ctx As App.PedBehaviorScript.PedContext = Character(w)
            Dim victim As Ped = ModWorld.Spawn(New Vector3(0, 1.5F, 0))
            Dim rip As App.PedBehaviorScript.PedContext.AimTask = DirectCast(ctx.MapKey, App.PedBehaviorScript.PedContext.AimTask)

            Assert.True(RunToEnd(ctx, rip, victim, 7), "the lift (level 7) is reached and the move ends (level 0)")
            Assert.True(StandIn.GetState(victim.Handle).Dead)
            ' The severed head's carrier is kept and hangs in the character's right hand.
            Dim hit = DirectCast(rip.HeldPed, Menu.ScriptHost.Incidents.PedEffects.BodyHit)
            Assert.NotNull(hit)
            Assert.Equal(GTA.Game.Player.Character.Handle, StandIn.GetState(DirectCast(hit.Attachee, Entity).Handle).AttachedTo)
            ' The script's frames make the cut once the registration check's box is closed (Enter).
            StandIn.PressKey(System.Windows.Forms.Keys.Return)
            Assert.True(ModWorld.RunUntil(30, Function() IsBoneHidden(victim.Handle, 31086) = 1))
            Assert.Equal(1, IsBoneHidden(DirectCast(hit.Host, Ped).Handle, 39317))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub

    <Fact>
    Public Sub TheHeartRipOffKillsTheVictimAndEnds()
        Using w As New ModWorld()
            Dim ctx As App.PedBehaviorScript.PedContext = Character(w)
            Dim victim As Ped = ModWorld.Spawn(New Vector3(0, 1.5F, 0))
            Dim rip = DirectCast(GetType(App.PedBehaviorScript.PedContext).GetField("ZoneKey", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(ctx), App.PedBehaviorScript.PedContext.StateBase)

            Assert.True(RunToEnd(ctx, rip, victim, 9), "the rewind (level 9) is reached and the move ends (level 0)")
            Assert.True(ModWorld.Count("anim ped #" & GTA.Game.Player.Character.Handle & " #14876 #96638") > 0, "the rip clip")
            Assert.True(ModWorld.Count("particle #20754 #54614 on ped #" & victim.Handle & " bone 57005") >= 4, "blood at the chest")
            Assert.True(StandIn.GetState(victim.Handle).Dead)
            Assert.Null(StandIn.LastException)
        End Using
    End Sub
End Class
