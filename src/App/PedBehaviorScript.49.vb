' Draws fading, colour-coded markers on seven bones of each qualifying ped and keeps a per-ped
' list of handled entities. ApplyBoneEffects runs two prompt actions at fixed multiples of
' ScanCounter, then walks TrackedEntities, adding matching peds to IgnoredEntities and removing
' those that stop matching. FindEntry, HasEntry and GetEntryFlag are linear lookups over
' ConvoyMembers and Candidates. ScanCounter is only read here, so the periodic steps depend on it
' being advanced elsewhere.
Imports System.Drawing
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Friend Sub ApplyBoneEffects()
                If Not IsActive Then
                    Return
                End If

                ' Every multiple of 200 is also a multiple of 100, so on those values SecondAction
                ' (when toggled) runs before FirstAction.
                If ScanCounter Mod 100 = 0 Then
                    If IsToggled Then
                        PromptApi.Invoke(Me, PromptApi.SecondAction)
                    End If
                End If

                ' FirstAction also runs whenever TrackedEntities is empty, whatever the counter
                ' value.
                Dim refresh As Boolean = ScanCounter Mod 200 = 0 OrElse GetEntityCount(TrackedEntities) = 0
                If refresh Then
                    PromptApi.Invoke(Me, PromptApi.FirstAction)
                End If

                ' The prompt actions above run even when toggled off; only the per-entity work is
                ' skipped.
                If Not IsToggled Then
                    Return
                End If

                For Each tracked As Entity In TrackedEntities
                    ' Each entity has its own Try, so an exception is logged, Diagnostics2.Run is
                    ' called, and the loop goes on to the next entity.
                    Try
                        If EntityChecker.Check(tracked, EntityChecker.ValidCheck) Then
                            If PedQuery.Matches(tracked, PedQuery.MatchFunc) Then
                                ' added is True only on the pass that first puts this entity into
                                ' IgnoredEntities. It lets HotkeyBinder run at once instead of
                                ' waiting for the next multiple of 100.
                                Dim added As Boolean = False
                                If Not EntityListLookup.Contains(IgnoredEntities, EntityKeys.GetKey(tracked, EntityKeys.KeyFunc), EntityListLookup.ContainsFunc) Then
                                    IgnoredEntities.Add(tracked)
                                    added = True
                                End If

                                If EntityChecker.Check(tracked, EntityChecker.ThirdCheck) Then
                                    If added OrElse ScanCounter Mod 100 = 0 Then
                                        ' The three branches pass different values to
                                        ' HotkeyBinder: 200 here, 150 for SecondCheck and 175 for
                                        ' all other matching entities.
                                        HotkeyBinder.Apply(tracked, 200, HotkeyBinder.ApplyFunc)
                                    End If

                                    Dim targetPed As Ped = DirectCast(tracked, Ped)
                                    Dim position As Vector3 = PositionReader.GetPosition(tracked, PositionReader.PositionFunc)
                                    ' The distance to the reference vector is divided by 150.
                                    ' MaxOp then combines that with 0.01, and MinOp combines the
                                    ' result with 1.0. The same fade drives both the alpha and the
                                    ' marker size.
                                    Dim fade As Double = MathUtil.Apply(1.0, MathUtil.Apply(0.01, DistanceCalc.Distance(position, VectorFactory.GetVector(VectorFactory.ReferenceVector), DistanceCalc.DistanceFunc) / 150.0F, MathUtil.MaxOp), MathUtil.MinOp)
                                    ' alpha is 255 scaled by fade, run through MathUtil2's
                                    ' conversion, truncated by Fix and narrowed to Short before it
                                    ' is used as the colour's alpha.
                                    Dim alpha As Short = CShort(Fix(MathUtil2.Convert(255.0 * fade, MathUtil2.ConvertFunc)))
                                    ' toCamera is the unit vector from the reference point to the
                                    ' entity. Each marker is pulled back half a unit along it,
                                    ' toward the reference point.
                                    Dim toCamera As Vector3 = VectorMath.Apply(VectorOps.Apply(PositionReader.GetPosition(tracked, PositionReader.PositionFunc), VectorFactory.GetVector(VectorFactory.ReferenceVector), VectorOps.SubtractOp), VectorMath.NormalizeOp)

                                    Dim thickness As Double = 0.5
                                    Dim scale As Short = 25
                                    Dim markerColor As Color = ColorFactory.GetColor(ColorFactory.DefaultColor)

                                    ' Only the scale depends on ActionCheck: 25*20 = 500 when it
                                    ' passes, 25*30 = 750 otherwise. The drawn size is 1 +
                                    ' scale*fade, so at fade 0.5 the sizes are 251 and 376.
                                    If ActionCheck.Check(targetPed, ActionCheck.CheckFunc) Then
                                        scale = CShort(scale * 20)
                                    Else
                                        scale = CShort(scale * 30)
                                    End If

                                    ' Red takes priority over blue. If neither check passes, the
                                    ' colour stays at ColorFactory's default.
                                    If PedStateCheck.Check(targetPed, PedStateCheck.CheckFunc) Then
                                        markerColor = RgbColor.FromRgb(255, 0, 0, RgbColor.FromRgbFunc)
                                    ElseIf EntityChecker.Check(targetPed, EntityChecker.FirstCheck) Then
                                        markerColor = RgbColor.FromRgb(0, 0, 255, RgbColor.FromRgbFunc)
                                    End If

                                    ' The head marker is raised by OffsetVector scaled by 0.025.
                                    ' It uses thickness 0.5 and 20.0 in the eighth argument, while
                                    ' the six body markers below use 0.7 and 40.0.
                                    Dim bonePosition As Vector3 = VectorOps.Apply(BoneReader.GetBonePosition(targetPed, Bone.SKEL_Head, BoneReader.BonePositionFunc), FloatMath.Scale(VectorFactory.GetVector(VectorFactory.OffsetVector), 0.025F, FloatMath.ScaleFunc), VectorOps.AddOp)
                                    ' Each marker points along the normalized vector from the
                                    ' reference point to its own bone. Its colour is the chosen
                                    ' RGB with the distance-based alpha.
                                    MarkerDrawer.Draw(VectorOps.Apply(bonePosition, FloatMath.Scale(toCamera, 0.5F, FloatMath.ScaleFunc), VectorOps.SubtractOp), VectorMath.Apply(VectorOps.Apply(bonePosition, VectorFactory.GetVector(VectorFactory.ReferenceVector), VectorOps.SubtractOp), VectorMath.NormalizeOp), ColorBuilder.FromArgb(alpha, ColorParts.GetComponent(markerColor, ColorParts.Red), ColorParts.GetComponent(markerColor, ColorParts.Green), ColorParts.GetComponent(markerColor, ColorParts.Blue), ColorBuilder.FromArgbFunc), CSng(thickness), CSng(1.0 + scale * fade), 1.0F, 20.0F, 0.0F, MarkerDrawer.DrawFunc)

                                    ' The spine, pelvis, calf and forearm markers repeat the head
                                    ' call with the bone's position unchanged. thickness is
                                    ' reassigned to 0.7 before each call.
                                    bonePosition = BoneReader.GetBonePosition(targetPed, Bone.SKEL_Spine3, BoneReader.BonePositionFunc)
                                    thickness = 0.7
                                    MarkerDrawer.Draw(VectorOps.Apply(bonePosition, FloatMath.Scale(toCamera, 0.5F, FloatMath.ScaleFunc), VectorOps.SubtractOp), VectorMath.Apply(VectorOps.Apply(bonePosition, VectorFactory.GetVector(VectorFactory.ReferenceVector), VectorOps.SubtractOp), VectorMath.NormalizeOp), ColorBuilder.FromArgb(alpha, ColorParts.GetComponent(markerColor, ColorParts.Red), ColorParts.GetComponent(markerColor, ColorParts.Green), ColorParts.GetComponent(markerColor, ColorParts.Blue), ColorBuilder.FromArgbFunc), CSng(thickness), CSng(1.0 + scale * fade), 1.0F, 40.0F, 0.0F, MarkerDrawer.DrawFunc)

                                    bonePosition = BoneReader.GetBonePosition(targetPed, Bone.SKEL_Pelvis, BoneReader.BonePositionFunc)
                                    thickness = 0.7
                                    MarkerDrawer.Draw(VectorOps.Apply(bonePosition, FloatMath.Scale(toCamera, 0.5F, FloatMath.ScaleFunc), VectorOps.SubtractOp), VectorMath.Apply(VectorOps.Apply(bonePosition, VectorFactory.GetVector(VectorFactory.ReferenceVector), VectorOps.SubtractOp), VectorMath.NormalizeOp), ColorBuilder.FromArgb(alpha, ColorParts.GetComponent(markerColor, ColorParts.Red), ColorParts.GetComponent(markerColor, ColorParts.Green), ColorParts.GetComponent(markerColor, ColorParts.Blue), ColorBuilder.FromArgbFunc), CSng(thickness), CSng(1.0 + scale * fade), 1.0F, 40.0F, 0.0F, MarkerDrawer.DrawFunc)

                                    bonePosition = BoneReader.GetBonePosition(targetPed, Bone.SKEL_L_Calf, BoneReader.BonePositionFunc)
                                    thickness = 0.7
                                    MarkerDrawer.Draw(VectorOps.Apply(bonePosition, FloatMath.Scale(toCamera, 0.5F, FloatMath.ScaleFunc), VectorOps.SubtractOp), VectorMath.Apply(VectorOps.Apply(bonePosition, VectorFactory.GetVector(VectorFactory.ReferenceVector), VectorOps.SubtractOp), VectorMath.NormalizeOp), ColorBuilder.FromArgb(alpha, ColorParts.GetComponent(markerColor, ColorParts.Red), ColorParts.GetComponent(markerColor, ColorParts.Green), ColorParts.GetComponent(markerColor, ColorParts.Blue), ColorBuilder.FromArgbFunc), CSng(thickness), CSng(1.0 + scale * fade), 1.0F, 40.0F, 0.0F, MarkerDrawer.DrawFunc)

                                    bonePosition = BoneReader.GetBonePosition(targetPed, Bone.SKEL_R_Calf, BoneReader.BonePositionFunc)
                                    thickness = 0.7
                                    MarkerDrawer.Draw(VectorOps.Apply(bonePosition, FloatMath.Scale(toCamera, 0.5F, FloatMath.ScaleFunc), VectorOps.SubtractOp), VectorMath.Apply(VectorOps.Apply(bonePosition, VectorFactory.GetVector(VectorFactory.ReferenceVector), VectorOps.SubtractOp), VectorMath.NormalizeOp), ColorBuilder.FromArgb(alpha, ColorParts.GetComponent(markerColor, ColorParts.Red), ColorParts.GetComponent(markerColor, ColorParts.Green), ColorParts.GetComponent(markerColor, ColorParts.Blue), ColorBuilder.FromArgbFunc), CSng(thickness), CSng(1.0 + scale * fade), 1.0F, 40.0F, 0.0F, MarkerDrawer.DrawFunc)

                                    bonePosition = BoneReader.GetBonePosition(targetPed, Bone.SKEL_L_Forearm, BoneReader.BonePositionFunc)
                                    thickness = 0.7
                                    MarkerDrawer.Draw(VectorOps.Apply(bonePosition, FloatMath.Scale(toCamera, 0.5F, FloatMath.ScaleFunc), VectorOps.SubtractOp), VectorMath.Apply(VectorOps.Apply(bonePosition, VectorFactory.GetVector(VectorFactory.ReferenceVector), VectorOps.SubtractOp), VectorMath.NormalizeOp), ColorBuilder.FromArgb(alpha, ColorParts.GetComponent(markerColor, ColorParts.Red), ColorParts.GetComponent(markerColor, ColorParts.Green), ColorParts.GetComponent(markerColor, ColorParts.Blue), ColorBuilder.FromArgbFunc), CSng(thickness), CSng(1.0 + scale * fade), 1.0F, 40.0F, 0.0F, MarkerDrawer.DrawFunc)

                                    bonePosition = BoneReader.GetBonePosition(targetPed, Bone.SKEL_R_Forearm, BoneReader.BonePositionFunc)
                                    thickness = 0.7
                                    MarkerDrawer.Draw(VectorOps.Apply(bonePosition, FloatMath.Scale(toCamera, 0.5F, FloatMath.ScaleFunc), VectorOps.SubtractOp), VectorMath.Apply(VectorOps.Apply(bonePosition, VectorFactory.GetVector(VectorFactory.ReferenceVector), VectorOps.SubtractOp), VectorMath.NormalizeOp), ColorBuilder.FromArgb(alpha, ColorParts.GetComponent(markerColor, ColorParts.Red), ColorParts.GetComponent(markerColor, ColorParts.Green), ColorParts.GetComponent(markerColor, ColorParts.Blue), ColorBuilder.FromArgbFunc), CSng(thickness), CSng(1.0 + scale * fade), 1.0F, 40.0F, 0.0F, MarkerDrawer.DrawFunc)

                                ElseIf EntityChecker.Check(tracked, EntityChecker.SecondCheck) Then
                                    If added OrElse ScanCounter Mod 100 = 0 Then
                                        HotkeyBinder.Apply(tracked, 150, HotkeyBinder.ApplyFunc)
                                    End If
                                Else
                                    If added OrElse ScanCounter Mod 100 = 0 Then
                                        HotkeyBinder.Apply(tracked, 175, HotkeyBinder.ApplyFunc)
                                    End If
                                End If
                            ElseIf EntityListLookup.Contains(IgnoredEntities, EntityKeys.GetKey(tracked, EntityKeys.KeyFunc), EntityListLookup.ContainsFunc) Then
                                ' An entity that was handled earlier but no longer matches
                                ' PedQuery has its marker cleared and leaves IgnoredEntities, so
                                ' the list holds only currently matching peds.
                                EntityMarker.Clear(tracked, EntityMarker.ClearFunc)
                                IgnoredEntities.Remove(tracked)
                            End If
                        End If
                    Catch ex As Exception
                        ' Logging and diagnostics run inside the loop, so one bad entity does not
                        ' stop markers for the others.
                        ErrorLogger.Log(ex, ErrorLogger.LogFunc)
                        Diagnostics2.Run(Diagnostics2.RunFunc)
                    End Try
                Next
            End Sub

            ''' <summary>
            ''' Returns the first ConvoyMembers entry whose Ped equals target according to
            ''' EntityComparer, scanning in list order. It returns Nothing when none matches or the
            ''' list is empty.
            ''' </summary>
            Friend Function FindEntry(target As Entity) As ConvoyMember
                For Each member As ConvoyMember In ConvoyMembers
                    If EntityComparer.AreEqual(member.Ped, target, EntityComparer.EqualFunc) Then
                        Return member
                    End If
                Next
                Return Nothing
            End Function

            Friend Function HasEntry(target As Entity) As Boolean
                ' A shortcut over FindEntry, with the same linear cost.
                Return FindEntry(target) IsNot Nothing
            End Function

            ''' <summary>
            ''' Scans Candidates in order and returns the CaptionText of the first candidate whose
            ''' Index equals index. Later duplicates are ignored.
            ''' </summary>
            Public Function GetEntryFlag(index As Integer) As Boolean
                For Each candidate As StateBase In Candidates
                    If candidate.Index = index Then
                        Return candidate.CaptionText
                    End If
                Next
                ' An index that no candidate has gives False.
                Return False
            End Function

        End Class

    End Class
End Namespace
