Imports System.Reflection
Imports GTA
Imports GTA.Math
Imports Xunit

''' <summary>
''' The powered character's special attack (TSpecialAttack.melee_groundPunch, its ActivePedState 207),
''' beginning behind the registration check (ModWorld.TakeOn). Each frame runs the ArchivedItems
''' sweep's step on the character (ScriptCalls.Target07), as OnTick does once its check lets it on.
''' No file has the player's input for it (nothing sets IsEnabled or fills Entities), so the test starts
''' the state as the character's approach does on arrival (UpdateAgent, PBS.38: AcquireTarget through
''' zf.krk); the character's own tick (RunStateMachine) steps it, to its end.
''' </summary>
<Collection("World")>
Public Class SpecialAttackTests

    <Fact>
    Public Sub TheCharactersGroundPunchHitsAPedBesideIt()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            Dim victim As Entity = ModWorld.Spawn(New Vector3(0, 1.5F, 0))
            Dim punch As App.PedBehaviorScript.PedContext.StateBase = DirectCast(GetType(App.PedBehaviorScript.PedContext).GetField("_groundPunchEffect", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(ctx), App.PedBehaviorScript.PedContext.StateBase)

            zf.krn(punch, victim, New Vector3(), True, zf.krk)
            Dim hit As Boolean = False
            ModWorld.RunCharacter(ctx, 200, Function()
                                                If StandIn.GetState(victim.Handle).Health < 200 Then hit = True
                                                Return hit AndAlso punch.Level = 0
                                            End Function)

            Assert.Equal(App.PedBehaviorScript.TSpecialAttack.melee_groundPunch, CType(punch.Index, App.PedBehaviorScript.TSpecialAttack))
            Assert.True(hit, "the ped's health drops")
            Assert.Equal(0, CInt(punch.Level)) ' the move ended itself
            Assert.True(ModWorld.Count("ragdoll ped #" & victim.Handle) > 0, "knocked down")
            Assert.True(ModWorld.Count("anim ped #" & GTA.Game.Player.Character.Handle & " #13486 #52344") > 0, "the slam clip")
            Assert.Null(StandIn.LastException)
        End Using
    End Sub
End Class
