' Runs a ped carry interaction and supplies the shared base for ped states. BlipTarget's carry
' loop keeps the carried ped animated and, after a delay, links it to the left hand of the entity
' that ModelLookup.Resolve returns for this state; UpdateHandPosition places that entity against
' Target, and ReleaseCarry undoes the carry while _completed is positive. StateBase holds
' per-state flags, vectors and lists, reads and writes settings through the Config of the
' context's _followTarget cast to ModEntry, and works with the context's GrabController in
' AcquireTarget, UpdateTarget and TransferTo. Timing depends on Clock.GetNow snapshots kept in
' _fadeStart, Timestamp and Deadline2.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Public Class BlipTarget
                Inherits StateBase

                ''' <summary>
                ''' Does nothing unless the carried ped passes the primary entity test. While
                ''' PedQuery holds, _fadeStart is reset on every call, so the delay only counts from
                ''' the last call on which the query was true. The animation step at the end runs
                ''' whether or not the link was made.
                ''' </summary>
                Friend Sub RunCarryLoop()
                    If Not EntityChecks.Test(CType(_carriedPed, GTA.Entity), EntityChecks.PrimarySlot) Then
                        Return
                    End If
                    If PedQuery.Query(_carriedPed, PedQuery.QuerySlot) Then
                        ' Restarting the timer here means the link below cannot happen until the
                        ' query has stayed false for more than the threshold.
                        _fadeStart = Clock.GetNow(Clock.NowSlot)
                        AnimationControl.Apply(_carriedPed, False, AnimationControl.ApplySlot)
                    Else
                        Dim current As DateTime = Clock.GetNow(Clock.NowSlot)
                        Dim elapsed As TimeSpan = TimeMath.Subtract(current, _fadeStart, TimeMath.SubtractSlot)
                        ' The comparison is strict: a measured value of 150 links the ped, but
                        ' exactly 100 does not.
                        If TimeSpanMath.Measure(elapsed, TimeSpanMath.MeasureSlot) > 100.0 Then
                            ' Resolve is called twice, once for the parent and once for the bone
                            ' lookup, so both refer to the same resolved entity. The hand bone
                            ' index comes from that entity, and the fixed offset and rotation
                            ' vectors set where the ped sits against it.
                            EntityLinker.Link(CType(_carriedPed, GTA.Entity), ModelLookup.Resolve(Me, ModelLookup.ResolveSlot), 0, BoneIndexLookup.Find(ModelLookup.Resolve(Me, ModelLookup.ResolveSlot), GTA.Bone.SKEL_L_Hand, BoneIndexLookup.FindSlot), New GTA.Math.Vector3(0.405F, -0.275F, 0.305F), New GTA.Math.Vector3(188.0F, 17.0F, -21.0F), False, False, False, True, True, False, EntityLinker.LinkSlot)
                        End If
                    End If
                    ' When the check on the looked-up animation pair fails, the pair is started
                    ' with blend-in 8.0, blend-out -8.0 and start value 0.180183874964714.
                    ' Otherwise the same value goes to EntityAnimator.Update, so both branches
                    ' leave the ped at one point of that animation.
                    If Not EntityCheck.Check(CType(_carriedPed, GTA.Entity), HashLookup.Lookup(16284, HashLookup.TextSlot), HashLookup.Lookup(96220, HashLookup.TextSlot), 1.0, EntityCheck.CheckSlot) Then
                        PedAnimator.Play(CType(_carriedPed, GTA.Ped), HashLookup.Lookup(16284, HashLookup.TextSlot), HashLookup.Lookup(96220, HashLookup.TextSlot), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.180183874964714, True, "", -8.0, -1, False, PedAnimator.PlaySlot)
                    Else
                        EntityAnimator.Update(CType(_carriedPed, GTA.Entity), HashLookup.Lookup(16284, HashLookup.TextSlot), HashLookup.Lookup(96220, HashLookup.TextSlot), 0.180183874964714, EntityAnimator.UpdateSlot)
                    End If
                End Sub

                ''' <summary>
                ''' Only the X part of the added offset is scaled. Inactive gives -0.806, while
                ''' active gives -0.806 × 0.65 = -0.5239, which moves the placement closer along X.
                ''' The result is combined with _carryOffset before placing.
                ''' </summary>
                Friend Sub UpdateHandPosition()
                    Dim factor As Double = 1.0
                    If _isActive Then
                        factor = 0.65
                    End If
                    EntityPlacer.Place(ModelLookup.Resolve(Me, ModelLookup.ResolveSlot), CType(Target, GTA.Entity), 0, VectorOps.Combine(_carryOffset, New GTA.Math.Vector3(CSng(-0.806 * factor), -0.39F, 0.154F), VectorOps.CombineSlot1), New GTA.Math.Vector3(), EntityPlacer.PlaceSlot)
                End Sub

                ''' <summary>
                ''' Uses a strict test, so zero or negative values of _completed both count as not
                ''' carrying.
                ''' </summary>
                Public Function IsCarrying() As Boolean
                    Return _completed > 0
                End Function

                ''' <summary>
                ''' _completed is zeroed first, so a second call finds it at 0 and does nothing.
                ''' Animations are stopped with a 1.5 blend. The carried ped is released only when
                ''' detachTarget is set and EntityFilter.Matches pairs it with the resolved entity,
                ''' but the resolved entity is always released inside this branch.
                ''' </summary>
                Public Sub ReleaseCarry(Optional detachTarget As Boolean = False)
                    If _completed > 0 Then
                        _completed = 0
                        AnimationPlayer.Stop(ModelLookup.Resolve(Me, ModelLookup.ResolveSlot), HashLookup.Lookup(14876, HashLookup.TextSlot), HashLookup.Lookup(96190, HashLookup.TextSlot), 1.5, AnimationPlayer.StopSlot)
                        AnimationPlayer.Stop(ModelLookup.Resolve(Me, ModelLookup.ResolveSlot), HashLookup.Lookup(13334, HashLookup.TextSlot), HashLookup.Lookup(48034, HashLookup.TextSlot), 1.5, AnimationPlayer.StopSlot)
                        If EntityChecks.Test(CType(_carriedPed, GTA.Entity), EntityChecks.PrimarySlot) Then
                            AnimationPlayer.Stop(CType(_carriedPed, GTA.Ped), HashLookup.Lookup(16284, HashLookup.TextSlot), HashLookup.Lookup(96220, HashLookup.TextSlot), 1.5, AnimationPlayer.StopSlot)
                            If detachTarget Then
                                If EntityFilter.Matches(_carriedPed, ModelLookup.Resolve(Me, ModelLookup.ResolveSlot), EntityFilter.MatchesSlot) Then
                                    EntityCleanup.Release(_carriedPed, EntityCleanup.ReleaseSlot)
                                End If
                            End If
                        End If
                        EntityCleanup.Release(ModelLookup.Resolve(Me, ModelLookup.ResolveSlot), EntityCleanup.ReleaseSlot)
                        ' ClimbRate is copied from Target's heading only while the context's
                        ' IsActive2 is set and Target still passes the primary test.
                        If CType(_context, PedContext).IsActive2 AndAlso EntityChecks.Test(CType(Target, GTA.Entity), EntityChecks.PrimarySlot) Then
                            CType(_context, PedContext).ClimbRate = HeadingGetter.GetValue(Target, HeadingGetter.GetValueSlot)
                        End If
                    End If
                End Sub

                ''' <summary>
                ''' Takes an Object, so anything other than a List(Of Integer) makes CType throw
                ''' InvalidCastException, and Nothing makes Clear throw NullReferenceException.
                ''' </summary>
                Friend Shared Sub ResetList(o As Object)
                    CType(o, List(Of Integer)).Clear()
                End Sub

                ''' <summary>
                ''' Backed by Integer with consecutive values 0 to 5, so an uninitialised TMode
                ''' reads as none.
                ''' </summary>
                Public Enum TMode As Integer
                    none = 0
                    carry = 1
                    grab = 2
                    ripOff = 3
                    enterVeh = 4
                    normalEnterVeh = 5
                End Enum
            End Class

            Partial Public Class StateBase
                ''' <summary>
                ''' Set from the constructor's PedContext owner. Every member below casts it back to
                ''' PedContext, so storing any other type here makes those members throw.
                ''' </summary>
                Public Context As Object
                ''' <summary>
                ''' Rewritten at the end of every AcquireTarget call, whatever the Level.
                ''' </summary>
                Public Timestamp As DateTime
                Public IsLocked As Boolean
                Public ActionIds As List(Of Integer)
                Public IsFleeing As Boolean
                Public IsInterrupted As Boolean
                ''' <summary>
                ''' Acts as a gate: AcquireTarget works only at 0, and UpdateTarget only above 0.
                ''' </summary>
                Public Level As Byte
                ''' <summary>
                ''' Assigned from the GrabController's target in AcquireTarget's armed path. If no
                ''' new value is assigned, it keeps its earlier value.
                ''' </summary>
                Public HeldEntity As Object
                Public Destination As GTA.Math.Vector3
                Public Position As GTA.Math.Vector3
                Public Offset As GTA.Math.Vector3
                Public Index As Integer
                ''' <summary>
                ''' Keys.None turns off both key queries without calling KeyStates.
                ''' </summary>
                Public InputKey As System.Windows.Forms.Keys
                Public IsSuspended As Boolean
                Public IsAttached As Boolean
                Public CaptionText As Boolean
                ''' <summary>
                ''' This private flag is separate from the public IsReady. ApplyPain reads it, and
                ''' AcquireTarget sets it from HeldEntity.
                ''' </summary>
                Private _isReady As Boolean
                Public TitleText As Boolean
                Public DescriptionText As Boolean
                Public Payload As Object
                Public IsArmed As Boolean
                Public IsBlocked As Boolean
                Public IsHidden As Boolean
                Public IsReady As Boolean
                Public Priority As Short
                Public Duration As Double
                Public Steps As List(Of HitRecord)

                ''' <summary>
                ''' Both lists are created here, so ActionIds and Steps are never Nothing after
                ''' construction unless reassigned.
                ''' </summary>
                Public Sub New(owner As PedContext, index As Integer)
                    Context = owner
                    Me.Index = index
                    ActionIds = New List(Of Integer)
                    Steps = New List(Of HitRecord)
                End Sub

                ''' <summary>
                ''' Keeps the raw labels in Payload, then refreshes each of the three flags through
                ''' Holder22.Resolve, passing its current value along with the looked-up key.
                ''' </summary>
                Public Sub SetLabels(labels As String)
                    Payload = labels
                    TitleText = Holder22.Resolve(Me, HashLookup.Lookup(73598, HashLookup.TextSlot), labels, TitleText, Holder22.Holder22Slot01)
                    DescriptionText = Holder22.Resolve(Me, HashLookup.Lookup(73644, HashLookup.TextSlot), labels, DescriptionText, Holder22.Holder22Slot01)
                    CaptionText = Holder22.Resolve(Me, HashLookup.Lookup(96248, HashLookup.TextSlot), labels, CaptionText, Holder22.Holder22Slot01)
                End Sub

                ''' <summary>
                ''' All the getters below follow one pattern: the Config of the context's
                ''' _followTarget, cast to ModEntry, is read by section and key, with the default
                ''' returned by the reader and a True flag passed.
                ''' </summary>
                Public Function GetText(section As String, key As String, defaultValue As String) As String
                    Return FileQuery.ReadText(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, defaultValue, True, FileQuery.ReadTextSlot)
                End Function

                Public Function GetInt(section As String, key As String, defaultValue As Integer) As Integer
                    Return IntReader.Read(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, defaultValue, True, IntReader.ReadSlot)
                End Function

                Public Function GetDouble(section As String, key As String, defaultValue As Double) As Double
                    Return DoubleReader.Read(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, defaultValue, True, DoubleReader.ReadSlot)
                End Function

                Public Function GetColor(section As String, key As String, defaultValue As System.Drawing.Color) As System.Drawing.Color
                    Return Holder23.Read(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, defaultValue, True, Holder23.Holder23Slot01)
                End Function

                Public Function GetBool(section As String, key As String, defaultValue As Boolean) As Boolean
                    Return IniValues.ReadBool(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, defaultValue, True, IniValues.ReadBoolSlot)
                End Function

                Public Sub SetText(section As String, key As String, value As String)
                    IniWriter.Write(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, value, IniWriter.WriteSlot)
                End Sub

                Public Sub SetInt(section As String, key As String, value As Integer)
                    ' The integer is turned into text through HashLookup's number slot before
                    ' writing, because IniWriter.Write is given text here.
                    IniWriter.Write(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, HashLookup.Lookup(value, HashLookup.NumberSlot), IniWriter.WriteSlot)
                End Sub

                Public Sub SetDouble(section As String, key As String, value As Double)
                    ' The double is formatted through MathNatives.Format, so the written text
                    ' follows that formatter.
                    IniWriter.Write(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, MathNatives.Format(value, MathNatives.FormatSlot), IniWriter.WriteSlot)
                End Sub

                Public Sub SetColor(section As String, key As String, value As System.Drawing.Color)
                    ColorWriter.Write(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, value, ColorWriter.WriteSlot)
                End Sub

                Public Sub SetBool(section As String, key As String, value As Boolean)
                    ConfigWriter.Write(CType(CType(Context, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, section, key, value, ConfigWriter.WriteSlot)
                End Sub

                ''' <summary>
                ''' The ByRef target is written only when the state is armed and the controller's
                ''' target passes the secondary test; otherwise the caller's variable keeps its
                ''' value. IsReady is cleared on each Level 0 call.
                ''' </summary>
                Public Overridable Sub AcquireTarget(ByRef target As GTA.Entity, Optional offset As GTA.Math.Vector3 = Nothing, Optional enabled As Boolean = True)
                    If Level = 0 Then
                        IsReady = False
                        If EntityChecks.Test(CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, GTA.Entity), EntityChecks.PrimarySlot) Then
                            ' Armed states keep a target that passes the secondary test and
                            ' otherwise release the grab. Unarmed states release it when blocked
                            ' or when the target fails that test.
                            If IsArmed Then
                                If EntityChecks.Test(CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, GTA.Entity), EntityChecks.SecondarySlot) Then
                                    target = CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, GTA.Entity)
                                    HeldEntity = CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target
                                Else
                                    ' Uses the release flag set True, True, False, True, True,
                                    ' which differs from the set used by UpdateTarget and
                                    ' TransferTo.
                                    GrabRelease.Release(CType(Context, PedContext).Data, True, True, False, True, True, GrabRelease.ReleaseSlot)
                                End If
                            Else
                                If IsBlocked OrElse Not EntityChecks.Test(CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, GTA.Entity), EntityChecks.SecondarySlot) Then
                                    GrabRelease.Release(CType(Context, PedContext).Data, True, True, False, True, True, GrabRelease.ReleaseSlot)
                                End If
                            End If
                        End If
                        ' Checks HeldEntity, which may still hold a target from an earlier call.
                        ' If it passes, readiness is the opposite of ActionCheck on it; otherwise
                        ' it is false.
                        If EntityChecks.Test(CType(HeldEntity, GTA.Entity), EntityChecks.PrimarySlot) Then
                            _isReady = Not ActionCheck.Check(HeldEntity, ActionCheck.CheckSlot1)
                        Else
                            _isReady = False
                        End If
                    End If
                    Timestamp = Clock.GetNow(Clock.NowSlot)
                End Sub

                ''' <summary>
                ''' Pain is applied only while _isReady is false. The entity is cast to Ped, so a
                ''' non-ped entity would fail the cast.
                ''' </summary>
                Public Sub ApplyPain(entity As GTA.Entity, painType As Game.Animation.TPainType)
                    If Not _isReady Then
                        PainEffects.Apply(CType(entity, GTA.Ped), painType, PainEffects.ApplySlot)
                    End If
                End Sub

                ''' <summary>
                ''' Position is recomputed only when Level is above 0, the state is suspended and
                ''' HeldEntity passes the primary test. Holder04.Check chooses whether the held
                ''' entity's position is combined with a BoneOps offset on _primaryEntity or with
                ''' the head bone position of the context's Target.
                ''' </summary>
                Public Overridable Sub UpdateTarget()
                    If Level > 0 Then
                        If IsSuspended Then
                            If EntityChecks.Test(CType(HeldEntity, GTA.Entity), EntityChecks.PrimarySlot) Then
                                If Holder04.Check(Context, Holder04.Holder04Slot11) Then
                                    Position = VectorMath.Convert(VectorOps.Combine(EntityPositions.GetPosition(CType(HeldEntity, GTA.Entity), False, EntityPositions.GetPositionSlot), BoneOps.GetOffset(CType(Context, PedContext)._primaryEntity, New GTA.Math.Vector3(), BoneOps.GetOffsetSlot), VectorOps.CombineSlot2), VectorMath.ConvertSlot)
                                Else
                                    Position = VectorMath.Convert(VectorOps.Combine(EntityPositions.GetPosition(CType(HeldEntity, GTA.Entity), False, EntityPositions.GetPositionSlot), BoneReader.GetPosition(CType(Context, PedContext).Target, GTA.Bone.SKEL_Head, BoneReader.GetPositionSlot), VectorOps.CombineSlot2), VectorMath.ConvertSlot)
                                End If
                            End If
                        End If
                        ' While hidden and ActionCheck on the controller is false, a controller
                        ' target failing the secondary test ends the grab. A passing one instead
                        ' has Deadline2 moved to now.
                        If IsHidden AndAlso Not ActionCheck.Check(CType(Context, PedContext).Data, ActionCheck.CheckSlot2) Then
                            If Not EntityChecks.Test(CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, GTA.Entity), EntityChecks.SecondarySlot) Then
                                GrabRelease.Release(CType(Context, PedContext).Data, True, True, True, False, False, GrabRelease.ReleaseSlot)
                            Else
                                CType(CType(Context, PedContext).Data, Grabbing.GrabController).Deadline2 = Clock.GetNow(Clock.NowSlot)
                            End If
                        End If
                    End If
                End Sub

                ''' <summary>
                ''' Works only when ActionCheck on the controller is false. Damage of the given
                ''' amount goes to the controller's target, credited to the context's Target, only
                ''' if that target passes the secondary test, but the grab is released either way
                ''' within that branch.
                ''' </summary>
                Public Sub TransferTo(amount As Integer)
                    If Not ActionCheck.Check(CType(Context, PedContext).Data, ActionCheck.CheckSlot2) Then
                        If EntityChecks.Test(CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, GTA.Entity), EntityChecks.SecondarySlot) Then
                            PedDamage.Apply(Context, CType(CType(CType(Context, PedContext).Data, Grabbing.GrabController).Target, GTA.Ped), amount, CType(CType(Context, PedContext).Target, GTA.Ped), False, -1.0, PedDamage.ApplySlot)
                        End If
                        GrabRelease.Release(CType(Context, PedContext).Data, True, True, True, False, False, GrabRelease.ReleaseSlot)
                    End If
                End Sub

                Public Function IsKeyHeld() As Boolean
                    Dim result As Boolean
                    ' AndAlso short-circuits, so a None key returns False without asking
                    ' KeyStates; the held slot is queried otherwise.
                    If InputKey <> System.Windows.Forms.Keys.None AndAlso KeyStates.Check(InputKey, KeyStates.HeldSlot) Then
                        result = True
                    Else
                        result = False
                    End If
                    Return result
                End Function

                Public Function IsKeyPressed() As Boolean
                    Dim result As Boolean
                    ' Same as IsKeyHeld, but it queries the pressed slot of KeyStates instead of
                    ' the held slot.
                    If InputKey <> System.Windows.Forms.Keys.None AndAlso KeyStates.Check(InputKey, KeyStates.PressedSlot) Then
                        result = True
                    Else
                        result = False
                    End If
                    Return result
                End Function
            End Class

        End Class
    End Class
End Namespace
