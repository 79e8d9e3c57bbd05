Imports System.Runtime.InteropServices
Imports GTA
Imports GTA.Math
Imports Xunit

''' <summary>
''' Dismemberment (Menu.ScriptHost.Incidents.PedEffects, the script's CachedModelRef) over the game
''' plug-in DismembermentASI.asi (its stand-in keeps the hidden bone ranges of each ped).
''' </summary>
<Collection("World")>
Public Class DismemberTests

    <DllImport("DismembermentASI.asi")>
    Private Shared Function IsBoneHidden(ped As Integer, bone As Integer) As Integer
    End Function

    ''' <summary>
    ''' The head rip-off finisher (AimTask.UpdateKnockdown, level 7) hands its victim to the script's
    ''' PedEffects (RegisterHit); the script's frames do the rest. Begins behind the finisher, which
    ''' waits behind the registration check. The plug-in file (hidden name #98110) is in the game's folder.
    ''' </summary>
    <Fact>
    Public Sub TheHeadRipOffCutsTheVictimsHeadOff()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01")
            IO.File.WriteAllText(IO.Path.Combine(w.Folder, "#98110"), "")
            w.StartMod()
            ' The registration check refuses and shows its box: the player closes it with Enter.
            ModWorld.RunUntil(60, Function() ModWorld.Count("#87736") > 0)
            StandIn.PressKey(System.Windows.Forms.Keys.Return)
            StandIn.RunFrames(5)
            Dim victim As Ped = ModWorld.Spawn(New Vector3(0, 1.5F, 0))
            Dim hit = DirectCast(Holder28.lsh(w.Field("CachedModelRef"), victim, True, Holder28.Holder28Slot01), Menu.ScriptHost.Incidents.PedEffects.BodyHit)
            ' What the finisher keeps and carries: the carrier the severed head hangs on.
            Assert.True(Entity.Exists(DirectCast(hit.Attachee, Entity)))

            ' 50 ms later the script's tick (ProcessNearbyPeds) makes the cut through the plug-in: the
            ' victim loses its head, the copy made in its place keeps only the head.
            Dim head As Ped = DirectCast(hit.Host, Ped)
            Assert.True(ModWorld.RunUntil(30, Function() IsBoneHidden(victim.Handle, 31086) = 1))
            Assert.Equal(1, IsBoneHidden(head.Handle, 39317))
            Assert.Equal(victim.Model.Hash, head.Model.Hash)
            Assert.Equal(DirectCast(hit.Attachee, Entity).Handle, StandIn.GetState(head.Handle).AttachedTo)
            ' The body falls, blood at its neck.
            Assert.True(StandIn.GetState(victim.Handle).IsRagdoll)
            Assert.Equal(1, ModWorld.Count("particle looped #12640 #98158 on ped #" & victim.Handle & " bone 24818"))
            Assert.Null(StandIn.LastException)
        End Using
    End Sub
End Class
