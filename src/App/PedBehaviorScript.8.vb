' Fills the shared TrackedBones list once, then passes the bones picked by BoneIndex and BoneCount
' to nh.jcy for each ped within 25 units of the player. Front-end up/down and right/left inputs
' step those two indexes, clamped to the list bounds, and a help message names both picked bones.
' CleanupEntity calls EntityForcer.ize on GroupHandle only when that entity exists, otherwise it
' reports through Diagnostics2 and returns.
Imports GTA

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    Friend Sub UpdateSelection()
        ' The list is built only when empty, so later calls keep the same order and the two
        ' indexes keep pointing at the same bones.
        If TrackedBones.Count = 0 Then
            For Each bone As Bone In Game.Animation.drs(Of Bone)()
                TrackedBones.Add(bone)
            Next
        End If

        Dim peds = World.GetNearbyPeds(GTA.Game.Player.Character.Position, 25.0F)
        Dim i As Integer = 0
        While (i < peds.Length)
            Dim ped As Ped = peds(i)
            nh.jcy(CachedModelRef, ped.Handle, CInt(TrackedBones(BoneIndex)), CInt(TrackedBones(BoneCount)), nh.jcs)
            i = i + 1
        End While

        If ni.jdc(Game.Animation.controls.INPUT_FRONTEND_UP, False, ni.jcz) Then
            BoneIndex += 1
            ' With 5 tracked bones, index 4 plus one gives 5, which is set back to 4, so the index
            ' stops at the last bone instead of wrapping.
            If BoneIndex > TrackedBones.Count - 1 Then
                BoneIndex = TrackedBones.Count() - 1
            End If
        ElseIf ni.jdc(Game.Animation.controls.INPUT_FRONTEND_DOWN, False, ni.jcz) Then
            BoneIndex -= 1
            ' A step below the first bone leaves the index at 0.
            If BoneIndex < 0 Then
                BoneIndex = 0
            End If
        End If

        If ni.jdc(Game.Animation.controls.INPUT_FRONTEND_RIGHT, False, ni.jcz) Then
            BoneCount += 1
            If BoneCount > TrackedBones.Count() - 1 Then
                BoneCount = TrackedBones.Count() - 1
            End If
        ElseIf ni.jdc(Game.Animation.controls.INPUT_FRONTEND_LEFT, False, ni.jcz) Then
            BoneCount -= 1
            If BoneCount < 0 Then
                BoneCount = 0
            End If
        End If

        UI.ShowHelpMessage(Game.Animation.drt(Of Bone)(TrackedBones(BoneIndex), False) & TextTable.iaj(20766, TextTable.iag) & Game.Animation.drt(Of Bone)(TrackedBones(BoneCount), False), 3000, False)
    End Sub

    Friend Sub CleanupEntity()
        Dim exists = Entity.Exists(CType(GroupHandle, Entity))
        If Not exists Then
            Diagnostics2.iad(Diagnostics2.hzr)
            Return
        End If
        EntityForcer.ize(CType(GroupHandle, Entity), 1.0, EntityForcer.izd)
    End Sub
End Class
End Namespace
