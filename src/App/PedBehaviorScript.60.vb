' Drives short-lived ped effects inside PedContext: Beacon, DecalEffect and BlipTarget, plus
' static accessors on PedDamageHandler. Beacon.Update is called repeatedly and runs a two-phase
' state machine. Phase 1 smooths an offset toward the ped and raycasts until the ped is judged to
' have landed. Phase 2 then emits bursts of bone-anchored effects, drains a ped value and ends
' after 500 ms. DecalEffect needs SpawnEffect to create its handle before UpdateEffect runs,
' because UpdateEffect throws while the handle is unset. Both Update methods signal timeout or
' completion by throwing an exception rather than returning a status.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class PedContext

            Partial Friend Class PedDamageHandler

                Friend Shared Function IsEmpty() As Boolean
                    Return _instance Is Nothing
                End Function

                Friend Shared Function GetInstance() As PedDamageHandler
                    ' DirectCast returns Nothing when _instance is Nothing, and throws
                    ' InvalidCastException when _instance holds an object of another type.
                    Return DirectCast(_instance, PedDamageHandler)
                End Function

                Friend Shared Function CountDecalTypes(o As Object) As Integer
                    ' The argument must be a List(Of TDecalTypes); passing Nothing makes the cast
                    ' yield Nothing and the Count access throw.
                    Return DirectCast(o, List(Of Game.Animation.TDecalTypes)).Count
                End Function
            End Class

            ''' <summary>
            ''' Per-ped state machine driven by repeated Update calls. _phase selects the step: 1
            ''' waits for landing, 2 emits effects, and any other value makes Update do nothing.
            ''' </summary>
            Friend Class Beacon

                Private _owner As Object = Nothing
                Private _ped As Object = Nothing
                Private _startTime As Date
                Private _lastTime As Date
                ''' <summary>
                ''' Scales the effect size in phase 2; it starts at 0.5 and climbs toward a cap of
                ''' 1.
                ''' </summary>
                Private _intensity As Double = 0.5
                Private _phase As Byte = 0
                Private _offset As GTA.Math.Vector3 = Nothing
                Friend Shared _instance As Object

                Public Sub New(owner As PedContext, ped As GTA.Ped)
                    _owner = owner
                    Me._ped = ped
                    ' This start time is the base for phase 1's 2000 ms timeout and is reset when
                    ' phase 2 begins.
                    _startTime = ClockHelper.iat(ClockHelper.ias)
                    _offset = FloatMath.isf(New GTA.Math.Vector3(1.0F, 1.0F, 1.0F), 100.0F, FloatMath.ise)
                    _phase = 1
                End Sub

                Public Sub Update()

                    If Me._phase = 1 Then

                        Dim now As Date = ClockHelper.iat(ClockHelper.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(now, _startTime, TimeMath.iau)
                        Dim elapsedMs As Double = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw)
                        ' Phase 1 gives up by throwing if landing is not confirmed within 2000 ms
                        ' of construction.
                        If elapsedMs > 2000 Then
                            Throw New Exception(TextTable.iaj(87398, TextTable.iag))
                        End If

                        ' Blends _offset toward the ped's current position by a factor of 0.21 per
                        ' call, so it trails the ped and only catches up once the ped stops
                        ' moving.
                        _offset = VectorOps.isl(_offset, FloatMath.isf(VectorOps.isl(PositionReader.iib(_ped, PositionReader.ihv), _offset, VectorOps.isk), 0.21F, FloatMath.ise), VectorOps.isj)

                        Dim upOffset As GTA.Math.Vector3 = VectorMath.iyt(PositionReader.iib(_ped, PositionReader.ihv), VectorMath.iyo)
                        ' Casts a ray from the ped's position toward that position shifted by
                        ' upOffset, excluding the ped itself so it cannot hit its own body.
                        Dim hit As GTA.RaycastResult = Raycaster.jab(PositionReader.iib(_ped, PositionReader.iht), VectorOps.isl(PositionReader.iib(_ped, PositionReader.iht), upOffset, VectorOps.isj), GTA.IntersectOptions.Everything, CType(_ped, GTA.Entity), Raycaster.jaa)
                        Dim landed As Boolean = False

                        If HitUtil.iyy(hit, HitUtil.iyw) Then
                            If HitUtil.iyy(hit, HitUtil.iyx) Then
                                ' A hit on the owner's Target never counts as landing. Any other
                                ' entity counts only when the magnitude of its model dimensions
                                ' exceeds 2, so small props are ignored.
                                If Not EntityComparer.imp(HitEntityFinder.jnc(hit, HitEntityFinder.jnb), CType(CType(_owner, PedContext).Target, GTA.Entity), EntityComparer.iml) Then
                                    Dim hitPosition As GTA.Math.Vector3 = PositionReader.iib(HitEntityFinder.jnc(hit, HitEntityFinder.jnb), PositionReader.ihv)
                                    Dim hitModel As GTA.Model = ModelLoader2.ivv(HitEntityFinder.jnc(hit, HitEntityFinder.jnb), ModelLoader2.ivt)
                                    Dim dimensions As GTA.Math.Vector3 = rc.jqx(hitModel, rc.jqw)
                                    Dim size As Double = VectorDistance2.jqe(dimensions, VectorDistance2.jqd)
                                    If size > 2 Then
                                        landed = True
                                    End If
                                End If
                            Else
                                ' For a non-entity hit, landing means the hit point and the ped
                                ' position, both passed through the same iyo transform, lie less
                                ' than 1 unit apart.
                                Dim gap As GTA.Math.Vector3 = VectorOps.isl(VectorMath.iyt(DistanceHelper.izb(hit, DistanceHelper.iza), VectorMath.iyo), VectorMath.iyt(PositionReader.iib(_ped, PositionReader.ihv), VectorMath.iyo), VectorOps.isk)
                                If VectorDistance2.jqe(gap, VectorDistance2.jqd) < 1 Then
                                    landed = True
                                End If
                            End If
                        End If

                        If Not landed Then
                            ' A second cast with the 0.35 parameter repeats the same tests when
                            ' the first ray does not confirm landing.
                            hit = RaycastSpawner.jqt(PositionReader.iib(_ped, PositionReader.iht), VectorOps.isl(PositionReader.iib(_ped, PositionReader.iht), upOffset, VectorOps.isj), 0.35F, GTA.IntersectOptions.Everything, CType(_ped, GTA.Entity), RaycastSpawner.jqs)
                            If HitUtil.iyy(hit, HitUtil.iyw) Then
                                If HitUtil.iyy(hit, HitUtil.iyx) Then
                                    If Not EntityComparer.imp(HitEntityFinder.jnc(hit, HitEntityFinder.jnb), CType(CType(_owner, PedContext).Target, GTA.Entity), EntityComparer.iml) Then
                                        Dim hitPosition As GTA.Math.Vector3 = PositionReader.iib(HitEntityFinder.jnc(hit, HitEntityFinder.jnb), PositionReader.ihv)
                                        Dim hitModel As GTA.Model = ModelLoader2.ivv(HitEntityFinder.jnc(hit, HitEntityFinder.jnb), ModelLoader2.ivt)
                                        Dim dimensions As GTA.Math.Vector3 = rc.jqx(hitModel, rc.jqw)
                                        Dim size As Double = VectorDistance2.jqe(dimensions, VectorDistance2.jqd)
                                        If size > 2 Then
                                            landed = True
                                        End If
                                    End If
                                Else
                                    Dim gap As GTA.Math.Vector3 = VectorOps.isl(VectorMath.iyt(DistanceHelper.izb(hit, DistanceHelper.iza), VectorMath.iyo), VectorMath.iyt(PositionReader.iib(_ped, PositionReader.ihv), VectorMath.iyo), VectorOps.isk)
                                    If VectorDistance2.jqe(gap, VectorDistance2.jqd) < 1 Then
                                        landed = True
                                    End If
                                End If
                            End If
                        End If

                        If landed Then
                            Dim drift As GTA.Math.Vector3 = VectorOps.isl(_offset, PositionReader.iib(_ped, PositionReader.ihv), VectorOps.isk)
                            ' A landing only starts phase 2 once the ped is within 15 units of the
                            ' smoothed offset. Otherwise phase 1 keeps running until this check
                            ' passes or the 2000 ms timeout fires.
                            If VectorDistance2.jqe(drift, VectorDistance2.jqd) < 15 Then
                                _phase = 2
                                _startTime = ClockHelper.iat(ClockHelper.ias)
                                now = ClockHelper.iat(ClockHelper.ias)
                                Me._lastTime = TimerFactory.jql(now, New TimeSpan(1, 1, 1), TimerFactory.jqj)
                            End If
                        End If

                    ElseIf Me._phase = 2 Then

                        Dim now As Date = ClockHelper.iat(ClockHelper.ias)
                        Dim elapsed As TimeSpan = TimeMath.iav(now, _lastTime, TimeMath.iau)
                        ' Limits bursts to one per 25 ms, and _lastTime is refreshed before the
                        ' model check, so a failed check still waits for the next interval.
                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 25 Then
                            _lastTime = ClockHelper.iat(ClockHelper.ias)
                            If ModelLoader.iks(ModelLoader.ikm) Then

                                ' Effects are anchored at eight bones: head, spine, both feet,
                                ' both upper arms and both hands.
                                Dim bones As New List(Of GTA.Bone)

                                bones.Add(GTA.Bone.SKEL_Head)
                                bones.Add(GTA.Bone.SKEL_Spine2)
                                bones.Add(GTA.Bone.IK_L_Foot)
                                bones.Add(GTA.Bone.IK_R_Foot)
                                bones.Add(GTA.Bone.SKEL_L_UpperArm)
                                bones.Add(GTA.Bone.SKEL_R_UpperArm)
                                bones.Add(GTA.Bone.IK_L_Hand)
                                bones.Add(GTA.Bone.IK_R_Hand)

                                For Each bone As GTA.Bone In bones
                                    ' Each bone gets an effect at its position with a random
                                    ' rotation between -90 and 90 on every axis, scaled by 1.5
                                    ' times _intensity.
                                    ExplosionSpawner.izz(CType(Game.Animation.EffectAnchor, GTA.Entity), TextTable.iaj(96062, TextTable.iag), TextTable.iaj(20754, TextTable.iag), VectorMath.iyt(BoneReader.jmi(_ped, bone, BoneReader.jmh), VectorMath.iyp), New GTA.Math.Vector3(CSng(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, -90, 90, RandomPicker.jle)), CSng(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, -90, 90, RandomPicker.jle)), CSng(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, -90, 90, RandomPicker.jle))), 1.5 * Me._intensity, 1.0, ExplosionSpawner.izy)
                                Next

                                ' Intensity trace: 0.5 becomes 0.85, then 1.2, and the next burst
                                ' clamps it to 1. The burst scales are therefore 0.75, 1.275, 1.8,
                                ' then 1.5 from then on.
                                If Me._intensity < 1 Then
                                    Me._intensity += 0.35
                                Else
                                    Me._intensity = 1
                                End If
                            End If
                        End If

                        ' Lowers the ped value by 5 on every call in phase 2. A positive value can
                        ' dip below zero once, for example 3 becomes -2, and the next call pins it
                        ' to 0.
                        If EntityKeys.jcr(_ped, EntityKeys.jck) > 0 Then
                            HotkeyBinder.ifi(_ped, EntityKeys.jcr(_ped, EntityKeys.jck) - 5, HotkeyBinder.ifa)
                        Else
                            HotkeyBinder.ifi(_ped, 0, HotkeyBinder.ifa)
                        End If

                        now = ClockHelper.iat(ClockHelper.ias)
                        elapsed = TimeMath.iav(now, _startTime, TimeMath.iau)
                        If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 500 Then
                            If Not ActionCheck.jev(_ped, ActionCheck.jee) AndAlso Not EntityComparer.imp(CType(_ped, GTA.Entity), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityComparer.iml) Then
                                MessageSender.icf(_ped, MessageSender.ibv)
                            End If
                            Throw New Exception(TextTable.iaj(26404, TextTable.iag))
                        End If

                    End If

                End Sub

                Friend Shared Function HasNoInstance() As Boolean
                    Return _instance Is Nothing
                End Function

                Friend Shared Function GetInstance() As Beacon
                    Return DirectCast(_instance, Beacon)
                End Function
            End Class

            ''' <summary>
            ''' Moves an effect from a start position in steps derived from _target, with a sideways
            ''' spread that grows as it travels, until it has covered _fadeRange.
            ''' </summary>
            Public Class DecalEffect

                Public _startPosition As GTA.Math.Vector3
                Public _currentPosition As GTA.Math.Vector3
                Public _direction As GTA.Math.Vector3
                Public _spread As Double = 0
                Public _target As GTA.Math.Vector3
                Private _handle As Integer = 0
                Private _secondaryHandle As Integer = 0
                Private _startedAt As Date
                Public _scale As Double = 2
                Public _fadeRange As Double = 20
                Private Shared _instance As Object

                Public Sub New(start As GTA.Math.Vector3, target As GTA.Math.Vector3)
                    _startPosition = start
                    _target = target
                    _currentPosition = _startPosition
                    ' The direction is built from the target's angle plus 90 degrees, so _spread
                    ' offsets the effect at right angles to its heading.
                    _direction = GeometryHelper.jih(DirectionMath.iyh(_target, DirectionMath.iyg) + 90, GeometryHelper.jif)
                    Holder12.lqh(Me, Holder12.Holder12Slot14)
                    _startedAt = ClockHelper.iat(ClockHelper.ias)
                End Sub

                Sub UpdateEffect()

                    Dim now As Date = ClockHelper.iat(ClockHelper.ias)
                    Dim elapsed As TimeSpan = TimeMath.iav(now, _startedAt, TimeMath.iau)
                    ' Once more than 1000 ms have passed since construction or the last
                    ' SpawnEffect, the Holder12 call is repeated on every subsequent update.
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1000 Then
                        Holder12.lqh(Me, Holder12.Holder12Slot14)
                    End If

                    ' Throws while _handle is unset, which happens if SpawnEffect has not run or
                    ' its ModelLoader check failed.
                    If Me._handle <= 0 Then Throw New Exception(TextTable.iaj(87398, TextTable.iag))

                    ' Each call advances the position by _target times 0.1 times _scale, which is
                    ' 0.2 of _target with the default _scale of 2.
                    _currentPosition = VectorOps.isl(_currentPosition, FloatMath.isf(FloatMath.isf(_target, 0.1F, FloatMath.ise), CSng(_scale), FloatMath.ise), VectorOps.isj)
                    yb.klq(Me._handle, VectorMath.iyt(VectorOps.isl(_currentPosition, FloatMath.isf(_direction, CSng(_spread), FloatMath.ise), VectorOps.isk), VectorMath.iyp), New GTA.Math.Vector3(-90.0F, 0.0F, -5.0F), yb.klp)

                    ' Progress is distance from the start divided by _fadeRange. For example, with
                    ' a unit-length _target, 50 calls cover 10 units, giving progress 0.5 and a
                    ' spread of 0.375, and 100 calls reach progress 1.
                    Dim progress As Double = DistanceCalc.iir(_currentPosition, _startPosition, DistanceCalc.iip) / _fadeRange
                    _spread = progress * 0.75

                    CameraShake.jta(Me._handle, MathUtil.igm(0.1, 1 * progress, MathUtil.igi), CameraShake.jsy)

                    ' Reaching the full fade range finishes the effect with the Holder12 slot-15
                    ' call and a throw.
                    If progress >= 1 Then
                        Holder12.lqh(Me, Holder12.Holder12Slot15)
                        Throw New Exception(TextTable.iaj(26404, TextTable.iag))
                    End If

                End Sub

                Friend Sub StopEffects()

                    ' Handles default to 0, and only positive handles are passed on, so an effect
                    ' that was never created is skipped.
                    If Me._handle > 0 Then
                        sa.jtc(Me._handle, ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), 500, -1.0, 1.0, True, sa.jtb)
                    End If

                    If Me._secondaryHandle > 0 Then
                        sa.jtc(Me._secondaryHandle, ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), 500, -1.0, 1.0, True, sa.jtb)
                    End If

                End Sub

                Friend Sub SpawnEffect()

                    ' Resetting the start time here makes UpdateEffect's 1000 ms check count from
                    ' the spawn rather than from construction.
                    _startedAt = ClockHelper.iat(ClockHelper.ias)
                    Holder12.lqh(Me, Holder12.Holder12Slot15)

                    ' _handle is assigned only when this check passes; otherwise it stays 0 and
                    ' the next UpdateEffect throws.
                    If ModelLoader.iks(ModelLoader.ikm) Then
                        Me._handle = ya.klo(CType(Game.Animation.EffectAnchor, GTA.Entity), TextTable.iaj(96094, TextTable.iag), TextTable.iaj(20754, TextTable.iag), VectorMath.iyt(VectorOps.isl(_currentPosition, FloatMath.isf(_direction, CSng(_spread), FloatMath.ise), VectorOps.isk), VectorMath.iyp), New GTA.Math.Vector3(-90.0F, 0.0F, -5.0F), 0.1, 1.0, False, -1, Nothing, -1.0, -1.0, True, ya.kln)
                    End If
                End Sub

                Friend Shared Function HasNoInstance() As Boolean
                    Return _instance Is Nothing
                End Function

                Friend Shared Function GetInstance() As DecalEffect
                    Return DirectCast(_instance, DecalEffect)
                End Function
            End Class

            Partial Public Class BlipTarget
                Inherits StateBase

                ''' <summary>
                ''' BlipTarget state built on StateBase.
                ''' </summary>
                Private _completed As Byte
                Private _spawnTime As Date
                Public Target As Object
                Private _carriedPed As Object
                Private _context As Object
                Private _carryOffset As GTA.Math.Vector3
                Private _mode As TMode
                Public _boneCount As Integer
                Private _isActive As Boolean
                Private _endTime As Date
                Private _isFading As Boolean
                Private _fadeStart As Date
                Private _decalIds As List(Of Integer)
                Friend Shared ActiveCarry As Object

                Public Sub New(owner As PedContext, index As Integer)
                    MyBase.New(owner, index)
                    ' The owner is stored both in the base class and in _context.
                    _context = owner
                    ' The list is created here, so _decalIds is never Nothing after construction.
                    _decalIds = New List(Of Integer)
                End Sub
            End Class

        End Class
    End Class
End Namespace
