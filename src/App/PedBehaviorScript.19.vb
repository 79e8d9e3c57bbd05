' Runs a staged interaction in which a target ped is held at a position relative to a reference
' entity and plays three animation clips in turn, then applies mode-dependent effects or clears a
' blip. InteractionController keeps its progress in _stage, using the _startTime and _endTime
' timestamps. RunInteractionLoop must be called repeatedly, and each call changes _stage at most
' once. PedRecord builds a prop request at a ped's right hand, taking a holder from ObjectRecords
' when one is available, and ResolveProp reads the spawned prop from that holder.
' InteractionController and Bootstrap each expose a shared object through static accessors.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class InteractionModes
            '************************************************************************************************
            Partial Friend Class InteractionController

#Region "Variables"
                ''' <summary>
                ''' Shared by every controller instance. IsStateNull tests it and GetCurrentState
                ''' casts it back to InteractionController.
                ''' </summary>
                Private Shared _currentState As Object
#End Region

                ''' <summary>
                ''' Intended to run every tick. The positioning block runs first and the Select then
                ''' handles the current stage, so a stage change takes effect on the next call.
                ''' </summary>
                Friend Sub RunInteractionLoop()
                    ' True for stages 2 through 6 inclusive, so the target is only re-placed after
                    ' the approach in stage 1 and before the third clip starts in stage 7.
                    Dim isMoving As Boolean = _stage > 1 AndAlso _stage < 7
                    If isMoving Then
                        ' Derived from the reference entity's position and the target's position.
                        ' Z is zeroed next so the direction stays horizontal.
                        Dim direction As Vector3 = VectorMath.iyt(VectorOps.isl(PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), PositionReader.iib(_target, PositionReader.iht), VectorOps.isk), VectorMath.iyo)
                        direction.Z = 0.0F
                        ' Recomputed on every call from the reference entity's current position,
                        ' the flat direction scaled by _originY, and the target's position, with a
                        ' 5.0 factor. As a result the target keeps tracking the reference entity
                        ' while it moves.
                        EntityActions.izr(_target, FloatMath.isf(VectorOps.isl(VectorOps.isl(PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), FloatMath.isf(direction, CSng(_originY), FloatMath.ise), VectorOps.isk), PositionReader.iib(_target, PositionReader.iht), VectorOps.isk), 5.0F, FloatMath.ise), EntityActions.izf)
                        ' The heading comes from the same flattened direction, so position and
                        ' facing stay consistent.
                        CameraControl.ixi(_target, CSng(DirectionMath.iyh(direction, DirectionMath.iyg)), CameraControl.iwz)
                    End If

                    Select Case _stage
                        Case 1
                            Dim targetPosition As Vector3 = PositionReader.iib(_target, PositionReader.iht)
                            ' The approach ends once the two positions are within 1.0 of each
                            ' other.
                            Dim isFar As Boolean = DistanceCalc.iir(targetPosition, PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), DistanceCalc.iip) > 1.0F
                            If isFar Then
                                Dim currentTime As Date = ClockHelper.iat(ClockHelper.ias)
                                Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _endTime, TimeMath.iau)
                                ' The approach is throttled to once every 1000 ms through
                                ' _endTime. Stage 6 reuses _endTime as its own 500 ms timer.
                                If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1000.0 Then
                                    _endTime = ClockHelper.iat(ClockHelper.ias)
                                    AnimationControl.irf(_target, True, AnimationControl.ira)
                                    EntityActions.izr(BoneLookup.iwy(_target, BoneLookup.iwx), VectorOps.isl(PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), FloatMath.isf(VectorMath.iyt(VectorOps.isl(PositionReader.iib(_target, PositionReader.iht), PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), VectorOps.isk), VectorMath.iyo), 0.5F, FloatMath.ise), VectorOps.isj), EntityActions.izn)
                                End If
                            Else
                                ' On arrival the code enters stage 2 and starts its timer.
                                ' _originY is then fixed from 0.35 and the current distance
                                ' through MathUtil.igm, and the positioning block keeps using that
                                ' value until stage 7.
                                _stage = 2
                                _startTime = ClockHelper.iat(ClockHelper.ias)
                                NativeCover.ivn(BoneLookup.iwy(_target, BoneLookup.iwx), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), NativeCover.ivj)
                                targetPosition = PositionReader.iib(_target, PositionReader.iht)
                                _originY = MathUtil.igm(0.35, DistanceCalc.iir(targetPosition, PositionReader.iib(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), PositionReader.iht), DistanceCalc.iip), MathUtil.igi)
                            End If

                        Case 2
                            Dim currentTime As Date = ClockHelper.iat(ClockHelper.ias)
                            Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _startTime, TimeMath.iau)
                            ' This is a plain 500 ms pause before the first clip starts.
                            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 500.0 Then
                                _stage = 3
                                _startTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 3
                            ' The first clip is started until EntityCheck.iyd reports it at 1.0.
                            ' Its speed is then set to 1.2 plus 0.2 times a Chance.iwu draw, so a
                            ' draw of 0.5 gives 1.3.
                            If Not EntityCheck.iyd(CType(_target, Entity), TextTable.iaj(95662, TextTable.iag), TextTable.iaj(2082, TextTable.iag), 1.0, EntityCheck.iyb) Then
                                PedAnimator.iyf(CType(_target, Ped), TextTable.iaj(95662, TextTable.iag), TextTable.iaj(2082, TextTable.iag), 8.0, Global.Game.Animation.animFlags.unk2_air, False, 1.0, 0.0992504859566689, True, "", -8.0, -1, False, PedAnimator.iye)
                            Else
                                EntityAnimator.iyn(CType(_target, Entity), TextTable.iaj(95662, TextTable.iag), TextTable.iaj(2082, TextTable.iag), 1.2 + Chance.iwu(ChannelHandle, Chance.iwa) * 0.2, EntityAnimator.iyk)
                                ' A second draw is scaled by 0.4 and lowers stage 4's exit
                                ' threshold.
                                _distanceBias = Chance.iwu(ChannelHandle, Chance.iwa) * 0.4
                                _stage = 4
                                _startTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 4
                            ' The threshold 0.85525… is the clip's start value 0.09925… plus
                            ' 0.756. With a bias of 0.2 the check runs against 0.655, so a larger
                            ' bias ends the clip earlier.
                            If Not EntityCheck.iyd(CType(_target, Entity), TextTable.iaj(95662, TextTable.iag), TextTable.iaj(2082, TextTable.iag), 0.85525048595667 - _distanceBias, EntityCheck.iyb) Then
                                _stage = 5
                                _startTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 5
                            ' The second clip starts with blend 4.0 and start value 0.28496…, then
                            ' runs at speed 1.0 once the check passes.
                            If Not EntityCheck.iyd(CType(_target, Entity), TextTable.iaj(95726, TextTable.iag), TextTable.iaj(95802, TextTable.iag), 1.0, EntityCheck.iyb) Then
                                PedAnimator.iyf(CType(_target, Ped), TextTable.iaj(95726, TextTable.iag), TextTable.iaj(95802, TextTable.iag), 4.0, Global.Game.Animation.animFlags.unk2_air, False, 1.0, 0.28496041893959, True, "", -8.0, -1, False, PedAnimator.iye)
                            Else
                                EntityAnimator.iyn(CType(_target, Entity), TextTable.iaj(95726, TextTable.iag), TextTable.iaj(95802, TextTable.iag), 1.0, EntityAnimator.iyk)
                                _stage = 6
                                _startTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 6
                            Dim currentTime As Date = ClockHelper.iat(ClockHelper.ias)
                            Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _endTime, TimeMath.iau)
                            ' This timer shares _endTime with stage 1 and fires at most every 500
                            ' ms. The animation check below runs on every call regardless.
                            If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 500.0 Then
                                _endTime = ClockHelper.iat(ClockHelper.ias)
                                If Holder16.lqp(-1, Holder16.Holder16Slot01) > 0 Then
                                    ' Requires averageFractionTime to be positive and at least
                                    ' cleanerCheck. RandomPicker.jlf is given cleanerCheck and
                                    ' averageFractionTime + 1, so cleanerCheck 2 and
                                    ' averageFractionTime 5 pass 2 and 6, and the result is
                                    ' subtracted from Holder16.lqp's value before it goes to
                                    ' Holder17.lqr.
                                    If CType(_pageInfo, InteractionModes).averageFractionTime >= CType(_pageInfo, InteractionModes).cleanerCheck AndAlso CType(_pageInfo, InteractionModes).averageFractionTime > 0 Then
                                        Holder17.lqr(Holder16.lqp(-1, Holder16.Holder16Slot01) - RandomPicker.jlf(ChannelHandle, CType(_pageInfo, InteractionModes).cleanerCheck, CType(_pageInfo, InteractionModes).averageFractionTime + 1, RandomPicker.jle), -1, Holder17.Holder17Slot01)
                                    End If
                                End If
                            End If
                            ' When the 0.98 check fails, the second clip's speed drops to 0.1,
                            ' which keeps it almost still while stage 7 starts the third clip.
                            If Not EntityCheck.iyd(CType(_target, Entity), TextTable.iaj(95726, TextTable.iag), TextTable.iaj(95802, TextTable.iag), 0.98, EntityCheck.iyb) Then
                                EntityAnimator.iyn(CType(_target, Entity), TextTable.iaj(95726, TextTable.iag), TextTable.iaj(95802, TextTable.iag), 0.1, EntityAnimator.iyk)
                                _stage = 7
                                _startTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 7
                            If Not EntityCheck.iyd(CType(_target, Entity), TextTable.iaj(95588, TextTable.iag), TextTable.iaj(95650, TextTable.iag), 1.0, EntityCheck.iyb) Then
                                PedAnimator.iyf(CType(_target, Ped), TextTable.iaj(95588, TextTable.iag), TextTable.iaj(95650, TextTable.iag), 4.0, Global.Game.Animation.animFlags.unk2_air, False, 1.0, 0.264666596889496, True, "", -8.0, -1, False, PedAnimator.iye)
                            Else
                                EntityAnimator.iyn(CType(_target, Entity), TextTable.iaj(95588, TextTable.iag), TextTable.iaj(95650, TextTable.iag), 1.0, EntityAnimator.iyk)
                                _stage = 8
                                _startTime = ClockHelper.iat(ClockHelper.ias)
                            End If

                        Case 8
                            ' The threshold 0.80466… is the third clip's start value 0.26466… plus
                            ' 0.54. Once the check fails, Holder12.lqh is called with this
                            ' controller for slots 02 and 03.
                            If Not EntityCheck.iyd(CType(_target, Entity), TextTable.iaj(95588, TextTable.iag), TextTable.iaj(95650, TextTable.iag), 0.804666596889496, EntityCheck.iyb) Then
                                Holder12.lqh(Me, Holder12.Holder12Slot02)
                                Holder12.lqh(Me, Holder12.Holder12Slot03)
                            End If
                    End Select
                End Sub

                ''' <summary>
                ''' Both checks must pass, otherwise the call does nothing.
                ''' </summary>
                Friend Sub ApplyInteractionEffects()
                    Dim canAct As Boolean = EntityChecker.iio(CType(_target, Entity), EntityChecker.iie) AndAlso ActionCheck.jev(_target, ActionCheck.jee)
                    If canAct Then
                        EntityCleanup.jjg(BoneLookup.iwy(_target, BoneLookup.iwx), EntityCleanup.jiu)
                        AnimationControl.irf(_target, True, AnimationControl.ira)
                        ' Only flowers has its own branch. Robber, and any other value of _mode,
                        ' take the Else path.
                        Dim isFlowers As Boolean = (_mode = TpedInteractMode.flowers)
                        If isFlowers Then
                            Holder18.lqt(BoneLookup.iwy(_target, BoneLookup.iwx), PositionReader.iib(_target, PositionReader.iht), 50.0F, Holder18.Holder18Slot01)
                            ' The result of this native call on the target ped decides which of
                            ' the two effect names is passed to Effects.kpa.
                            Dim nativeResult As Boolean = [Function].Call(Of Boolean)(CType(7899137457135336006L, Hash), NativeArgs.ivz(CType(_target, Ped), NativeArgs.ivy))
                            If nativeResult Then
                                Effects.kpa(CType(_target, Ped), TextTable.iaj(95494, TextTable.iag), 1.0, Effects.koz)
                            Else
                                Effects.kpa(CType(_target, Ped), TextTable.iaj(95466, TextTable.iag), 1.0, Effects.koz)
                            End If
                        Else
                            ' The other branch passes the target's bone entity and position to
                            ' qo.jpu with 20000.
                            qo.jpu(BoneLookup.iwy(_target, BoneLookup.iwx), PositionReader.iib(_target, PositionReader.iht), 20000, qo.jps)
                        End If
                    End If
                End Sub

                ''' <summary>
                ''' Always ends by throwing. _stage is reset only when it is positive, so a negative
                ''' value is left as it is.
                ''' </summary>
                Friend Sub ClearBlipAndStop()
                    If _stage > 0 Then
                        _stage = 0
                    End If

                    ' The blip is passed to MessageSender.icf only when this check is true.
                    Dim blipExists As Boolean = jx.ina(CType(_blip, Blip), jx.imz)
                    If blipExists Then
                        MessageSender.icf(_blip, MessageSender.icb)
                    End If
                    ' Thrown on every call, so callers must catch it, and nothing after the call
                    ' site in the same block runs.
                    Throw New Exception(TextTable.iaj(26404, TextTable.iag))
                End Sub

                Friend Shared Function IsStateNull() As Boolean
                    ' Returns True when no state object is set.
                    Return (_currentState Is Nothing)
                End Function

                '************************************************************************************************
                Friend Shared Function GetCurrentState() As InteractionController
                    ' CType of Nothing yields Nothing, so this returns Nothing while no state is
                    ' set.
                    Return CType(_currentState, InteractionController)
                End Function

            End Class
            '************************************************************************************************

            Public Enum TpedInteractMode
                ''' <summary>
                ''' ApplyInteractionEffects tests only for flowers, so robber is simply handled by
                ''' its Else branch.
                ''' </summary>
                robber = 1
                flowers = 2
            End Enum

        End Class


        ''' <summary>
        ''' Holds two untyped target references plus one shared instance slot that is reached
        ''' through static functions.
        ''' </summary>
        Private Class Bootstrap

            Public PrimaryTarget As Object
            Public SecondaryTarget As Object
            Friend Shared _sharedState As Object

            Public Sub New()

            End Sub

            ''' <summary>
            ''' Returns True when _sharedState is Nothing, so a True result means no shared instance
            ''' is set.
            ''' </summary>
            Friend Shared Function HasSharedState() As Boolean
                Return (_sharedState Is Nothing)
            End Function

            ''' <summary>
            ''' Returns Nothing while the slot is empty.
            ''' </summary>
            Friend Shared Function GetSharedState() As Bootstrap
                Return CType(_sharedState, Bootstrap)
            End Function
        End Class

        Partial Friend Class PedRecord
            ''' <summary>
            ''' Fixed in the constructor from the ped's right-hand bone and used as the spawn point
            ''' of a new holder.
            ''' </summary>
            Private Origin As Vector3
            Private Offset As Vector3
            ''' <summary>
            ''' Starts empty for each record.
            ''' </summary>
            Private [Handles] As List(Of Integer)
            Private LastCheck As Date
            Private Target As Object
            Private _cachedProp As Object
            Private PendingRequest As Object
            ''' <summary>
            ''' Set True as soon as a request exists, whether it was reused or newly created.
            ''' </summary>
            Private IsPending As Boolean
            Private Shared _currentSweep As Object

            ''' <summary>
            ''' A railgun beam of ped: the beam prop (a released one from ObjectRecords, else a new
            ''' request) at its muzzle point; RunSequence sets it up once it exists and then moves it.
            ''' </summary>
            Public Sub New(ped As Ped, placeOnGround As Boolean)
                ' Target and _cachedProp both start as the ped itself.
                Target = ped
                _cachedProp = ped
                [Handles] = New List(Of Integer)
                ' The point is the right-hand bone coordinate with offset (0.7, 0.02, 0.08)
                ' applied.
                Origin = ped.GetBoneCoord(Bone.SKEL_R_Hand, New Vector3(0.7F, 0.02F, 0.08F))
                ' Reuses the first pooled holder and removes it from ObjectRecords, so two records
                ' never share the same holder.
                If GetEntityCount(ObjectRecords) > 0 Then
                    PendingRequest = ObjectRecords(0)
                    RemoveEntityAt(ObjectRecords, 0)
                Else
                    ' Otherwise a new props holder is created at Origin with zero rotation, and
                    ' placeOnGround is passed through.
                    PendingRequest = New Global.Game.Animation.EntityHolder(Global.Game.Animation.PropModel, Global.Game.Animation.EntityHolder.TEntType.Props, Origin, Vector3.Zero, placeOnGround)
                End If
                IsPending = True
            End Sub

            ''' <summary>The beam prop, once the request has spawned it.</summary>
            Private ReadOnly Property Actor As Prop
                Get
                    Return ResolveProp()
                End Get
            End Property

            Public Sub Update()
                ' Only delegates, so per-tick work for a record lives in RunSequence.
                RunSequence()
            End Sub

            Friend Function ResolveProp() As Prop
                ' Without a request there is nothing to read, so Nothing is returned. Otherwise
                ' the holder's HeldEntity is cast to Prop.
                Dim hasRequest As Boolean = (PendingRequest IsNot Nothing)
                If hasRequest Then
                    Return CType(CType(PendingRequest, Global.Game.Animation.EntityHolder).HeldEntity, Prop)
                End If
                Return Nothing
            End Function
        End Class
    End Class
End Namespace
