' Switches the Target ped between two drawable sets taken from PedSettings and manages timed
' prompts and spawned effects for it. IsApplied pairs ApplyPedComponents with ApplyPedProps for
' the texture fields, and IsActive3 pairs UpdateState with ApplyPedVariation for the drawable
' fields. IsActive3 also decides whether UpdateHandles repeats the prompt or releases the handles
' in Handles2, which SpawnEffects2 fills. Timing is always the clock value from ClockHelper.iat
' measured against a stored start: LastTick2, StartTime5 or LastCheck4.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports NIBSHDotNet

Namespace App

    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Friend Sub ApplyPedComponents()

                ' A value of -1 disables the set. The IsApplied guard stops a repeat call from
                ' reapplying until ApplyPedProps clears the flag. CShort raises OverflowException
                ' for values outside -32768 to 32767.
                If CType(Config, PedSettings).ArmsTexture <> -1 AndAlso Not IsApplied Then
                    IsApplied = True
                    PedComponentApi.ApplyPedDrawable(CType(Target, Ped), CType(Config, PedSettings).ArmsTexture, CShort(CInt(CType(Config, PedSettings).HandsTexture)), CShort(CInt(CType(Config, PedSettings).FeetTexture)), 0, PedComponentApi.DefaultDrawableFlags)
                End If

            End Sub

            Friend Sub ApplyPedProps()

                ' Runs only after ApplyPedComponents has set IsApplied. If HeadTexture is -1,
                ' IsApplied stays True, so ApplyPedComponents will not apply again.
                If CType(Config, PedSettings).HeadTexture <> -1 AndAlso IsApplied Then
                    IsApplied = False
                    PedComponentApi.ApplyPedDrawable(CType(Target, Ped), CType(Config, PedSettings).HeadTexture, CShort(CInt(CType(Config, PedSettings).TorsoTexture)), CShort(CInt(CType(Config, PedSettings).LegsTexture)), 0, PedComponentApi.DefaultDrawableFlags)
                End If

            End Sub

            Friend Sub UpdateHandles()

                If IsActive3 Then
                    Dim currentTime As DateTime = ClockHelper.iat(ClockHelper.ias)
                    Dim elapsed As TimeSpan = TimeMath.iav(currentTime, LastTick2, TimeMath.iau)
                    ' While active, the prompt is repeated each time the measured value passes
                    ' 1000. LastTick2 is reset before the call, so the next interval counts from
                    ' now.
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1000 Then
                        LastTick2 = ClockHelper.iat(ClockHelper.ias)
                        PromptApi.ksk(Me, PromptApi.krq)
                    End If
                Else
                    ' When inactive, each stored handle goes to HandleApi.ksm with False. The list
                    ' is then cleared so no handle is processed twice.
                    If GetIntCount(Handles2) > 0 Then
                        For Each handle As Integer In Handles2
                            HandleApi.ksm(handle, False, HandleApi.ksl)
                        Next
                        ClearInts(Handles2)
                    End If
                End If

            End Sub

            Friend Sub SpawnEffects2()

                ' The count comes from RangeApi.iiz scaled by 5, combined with 1.0 and truncated
                ' by Fix. A result below 1 makes the loop below run zero times.
                Dim effectCount As Integer = CInt(Fix(MathUtil2.igt(MathUtil.igm(1.0, 5.0 * RangeApi.iiz(RangeApi.iiy), MathUtil.igi), MathUtil2.ign)))

                For index As Integer = 1 To effectCount
                    ' Each pass spawns a mirrored pair that differs only in the sign of the last
                    ' vector component. The vector's components are reordered from ThrustDirection
                    ' as Z times 1.1, Y, X. A count of 3 therefore adds 6 handles.
                    EffectSpawner.iyj(CType(Target, Entity), 31086, TextTable.iaj(21144, TextTable.iag), TextTable.iaj(12836, TextTable.iag),
                        New Vector3(CSng(CType(Config, PedSettings).ThrustDirection.Z * 1.1), CType(Config, PedSettings).ThrustDirection.Y, CType(Config, PedSettings).ThrustDirection.X),
                        New Vector3(0.0F, 0.0F, 0.0F), 0.0, 0.15 * Scale3, 1100, CType(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    Handles2.Add(HandleFactory.jfi(HandleFactory.jfe))
                    EffectSpawner.iyj(CType(Target, Entity), 31086, TextTable.iaj(21144, TextTable.iag), TextTable.iaj(12836, TextTable.iag),
                        New Vector3(CSng(CType(Config, PedSettings).ThrustDirection.Z * 1.1), CType(Config, PedSettings).ThrustDirection.Y, CType(Config, PedSettings).ThrustDirection.X * -1.0F),
                        New Vector3(0.0F, 0.0F, 0.0F), 0.0, 0.15 * Scale3, 1100, CType(Target, Entity), -1.0, -1.0, True, EffectSpawner.iyi)
                    Handles2.Add(HandleFactory.jfi(HandleFactory.jfe))
                Next

                ' Scale3 sizes every effect above as 0.15 times its value. Resetting it here
                ' limits any changed scale to this one call.
                Scale3 = 1.0

                ' Covers every handle still in Handles2, including any from earlier calls that
                ' UpdateHandles has not yet cleared.
                For Each handle As Integer In Handles2
                    ParticleRenderer.jfk(handle, 255.0, 7.0, 2.0, ParticleRenderer.jfj)
                Next

            End Sub

            Friend Sub UpdateState()

                ' Activation happens once. Setting LastTick2 here starts the 1000 interval that
                ' UpdateHandles checks.
                If Not IsActive3 Then
                    IsActive3 = True
                    LastTick2 = ClockHelper.iat(ClockHelper.ias)
                    PromptApi.ksk(Me, PromptApi.krq)
                    If CType(Config, PedSettings).ArmsDrawable <> -1 Then
                        PedComponentApi.ApplyPedDrawable(CType(Target, Ped), CType(Config, PedSettings).ArmsDrawable, CShort(CInt(CType(Config, PedSettings).HandsDrawable)), CShort(CInt(CType(Config, PedSettings).FeetDrawable)), 0, PedComponentApi.DefaultDrawableFlags)
                    End If
                End If

            End Sub

            Friend Sub ApplyPedVariation()

                ' Reverses UpdateState. Clearing IsActive3 makes the next UpdateHandles call
                ' release the effect handles.
                If IsActive3 Then
                    IsActive3 = False
                    If CType(Config, PedSettings).HeadDrawable <> -1 Then
                        PedComponentApi.ApplyPedDrawable(CType(Target, Ped), CType(Config, PedSettings).HeadDrawable, CShort(CInt(CType(Config, PedSettings).TorsoDrawable)), CShort(CInt(CType(Config, PedSettings).LegsDrawable)), 0, PedComponentApi.DefaultDrawableFlags)
                    End If
                End If

            End Sub

            Public Sub DisplayPrompts()

                ' The text key passed to TextTable.iaj (53356 or 53412) and the CameraUtil.kou
                ' argument are chosen by IsActive3.
                If IsActive3 Then
                    BlipApi.ihc(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(53356, TextTable.iag), BlipFactory.ieh), CType(Target, Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.ihb)
                    CameraUtil.kou(Me, CameraUtil.kob)
                Else
                    BlipApi.ihc(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(53412, TextTable.iag), BlipFactory.ieh), CType(Target, Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.ihb)
                    CameraUtil.kou(Me, CameraUtil.koa)
                End If

            End Sub

            Public Function IsReadyToRefresh() As Boolean

                Dim currentTime As DateTime = ClockHelper.iat(ClockHelper.ias)
                Dim elapsed As TimeSpan = TimeMath.iav(currentTime, StartTime5, TimeMath.iau)

                ' Before 2000 is reached, the result comes from PedQuery.jpn. From 2000 on, the
                ' function returns False whatever the ped's state.
                If Not (TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) >= 2000) Then
                    Return PedQuery.jpn(Target, PedQuery.jou)
                End If

                Return False

            End Function

            Public Function IsRecentlyChanged() As Boolean

                Dim currentTime As DateTime = ClockHelper.iat(ClockHelper.ias)
                Dim elapsed As TimeSpan = TimeMath.iav(currentTime, LastCheck4, TimeMath.iau)

                ' LastCheck4 is not updated here, so this stays False after 150 until another
                ' caller resets it.
                Return TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 150

            End Function

        End Class

    End Class

End Namespace
