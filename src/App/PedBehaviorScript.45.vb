' Drives a ped's flight pose each time UpdateFlightPose2 is called, choosing between a slow pose
' set and an idle pose set, then keeping a looping start clip and an upper-body overlay running on
' the Target. The pose choice writes shared fields (_startDict, _startClip, _animDict, _animName,
' _poseWeight, _targetPhase and the oscillation bounds), which the later steps of the same call
' read. A change of pose index resets the blend start and the phase offset, and each call nudges
' that offset between its bounds. Detach and ApplyDetachment pass a flag between them, and
' StopFlightAnims tears down the fixed clip pairs plus the current start pair.
Imports GTA

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script
    Partial Friend Class PedContext

        ''' <summary>
        ''' Each call starts or restarts at most one animation and then returns early, so a full
        ''' setup can take more than one call. The phase writes only happen once both clips are
        ''' detected on the Target.
        ''' </summary>
        Friend Sub UpdateFlightPose2()
            If PedQuery.jpn(Target, PedQuery.jou) Then
                Return
            End If
            PromptApi.ksk(Me, PromptApi.krr)
            IsRollingBack = False
            ' _isCompleted reacts only to the falling edge: when the check stops passing after
            ' having passed, the current start pair gets a single izt call with 5.0, and further
            ' calls do nothing until the check passes again.
            If ActionRunner.kin(Me, ActionRunner.kia) Then
                _isCompleted = True
            ElseIf _isCompleted Then
                _isCompleted = False
                SpeechHelper.izt(DirectCast(Target, Ped), DirectCast(_startDict, String), DirectCast(_startClip, String), 5.0, SpeechHelper.izs)
            End If
            ' While blended, or blocking with a positive Phase, the pose update is put off with a
            ' 2.0 delay and nothing below runs. IsBlended is cleared so only the first such call
            ' clears it.
            If IsBlended OrElse (Phase > 0 AndAlso IsBlocking) Then
                IsBlended = False
                FrameDelay.jkl(Me, 2.0, FrameDelay.jkc)
                Return
            End If
            Dim isNear As Boolean = VectorDistance2.jqe(PositionReader.iib(Target, PositionReader.ihv), VectorDistance2.jqd) < 2.0F
            ' These defaults hold unless a branch below overrides them; the slow branch keeps the
            ' 0.002 bounds and the 0.00035 step.
            _rateName = TextTable.iaj(1, TextTable.iah)
            _holdWeight = 1.0
            _targetPhase = 0.369
            _tolerance = 0.002
            _lowerBound = 0.002
            _stepSize = 0.00035
            _blendInTime = 0.5
            Dim newPose As Short = 0
            If TargetSpeed = -1 Then
                HandleRelease.jdf(TargetSpeed, HandleRelease.jde)
            End If
            ' The slow branch is also held for 1500 after _startTime2. Example: if speed triggers
            ' the lock at time T, the branch stays selected until T plus 1500 even when MaxSpeed
            ' drops back under _limit at once.
            If MaxSpeed > _limit OrElse IsFrozen OrElse TimeSpanMath.iay(TimeMath.iav(ClockHelper.iat(ClockHelper.ias), _startTime2, TimeMath.iau), TimeSpanMath.iaw) < 1500.0 OrElse ForcedState = TForcedFlightState.slow Then
                ' _startTime2 is only stamped when the lock is first entered, so staying locked
                ' does not extend the 1500 window.
                If Not _isFlightLocked Then
                    _startTime2 = ClockHelper.iat(ClockHelper.ias)
                End If
                _isFlightLocked = True
                newPose = 1
                _startClip = TextTable.iaj(53536, TextTable.iag)
                _startDict = TextTable.iaj(14284, TextTable.iag)
                ' A negative target phase makes the blend start clamp to 0 below and sends the
                ' phase step through the _blendInTime path rather than setting an absolute phase.
                _targetPhase = -1.0
                _animDict = TextTable.iaj(53592, TextTable.iag)
                _animName = TextTable.iaj(13486, TextTable.iag)
                _poseWeight = 0.328682167232037
                ' default_pose has no body of its own and keeps pose 1 with the values set just
                ' above.
                Select Case DirectCast(Config, PedSettings).SlowPose
                    Case PedSettings.TSlowFlightPose.default_pose
                    Case PedSettings.TSlowFlightPose.crossed_arms
                        newPose = 11
                        _animDict = TextTable.iaj(53524, TextTable.iag)
                        _animName = TextTable.iaj(16412, TextTable.iag)
                        _poseWeight = 0.945388922691345
                    Case PedSettings.TSlowFlightPose.arm_on_belly_side
                        newPose = 12
                        _animDict = TextTable.iaj(53524, TextTable.iag)
                        _animName = TextTable.iaj(16348, TextTable.iag)
                        _poseWeight = 0.797912726402283
                End Select
                If IsNoseDown Then
                    IsNoseDown = False
                    PriorityHelper.ihm(TargetSpeed, PriorityHelper.ihj)
                End If
            Else
                ' Idle poses use codes 2 and 21 to 23, and slow poses use 1, 11 and 12, so a
                ' switch between or within the sets always changes _poseIndex.
                newPose = 2
                _isFlightLocked = False
                _startClip = TextTable.iaj(53568, TextTable.iag)
                _startDict = TextTable.iaj(14284, TextTable.iag)
                _targetPhase = 0.217995514273644
                _tolerance = 0.001
                _lowerBound = -0.001
                _animDict = TextTable.iaj(50920, TextTable.iag)
                _animName = TextTable.iaj(53628, TextTable.iag)
                _poseWeight = 0.02
                Select Case DirectCast(Config, PedSettings).IdlePose
                    Case PedSettings.TIdleFlightPose.default_pose
                        newPose = 21
                        _animDict = TextTable.iaj(53508, TextTable.iag)
                        _animName = TextTable.iaj(13158, TextTable.iag)
                        _poseWeight = 0.5
                        _startClip = TextTable.iaj(51972, TextTable.iag)
                        _startDict = TextTable.iaj(13256, TextTable.iag)
                        _targetPhase = 0.49213250875473
                        _tolerance = 0.01
                        _lowerBound = -0.01
                        _stepSize = 0.00015
                    ' default_pose2 keeps pose 2 with the base idle values, phase 0.218 and bounds
                    ' of plus or minus 0.001.
                    Case PedSettings.TIdleFlightPose.default_pose2
                    Case PedSettings.TIdleFlightPose.crossed_arms
                        newPose = 22
                        _animDict = TextTable.iaj(53524, TextTable.iag)
                        _animName = TextTable.iaj(16412, TextTable.iag)
                        _poseWeight = 0.945388922691345
                        _startClip = TextTable.iaj(51972, TextTable.iag)
                        _startDict = TextTable.iaj(13256, TextTable.iag)
                        _targetPhase = 0.49213250875473
                        _tolerance = 0.01
                        _lowerBound = -0.01
                        _stepSize = 0.00015
                    Case PedSettings.TIdleFlightPose.arm_on_belly_side
                        newPose = 23
                        _animDict = TextTable.iaj(53524, TextTable.iag)
                        _animName = TextTable.iaj(16348, TextTable.iag)
                        _poseWeight = 0.797912726402283
                        _startClip = TextTable.iaj(51972, TextTable.iag)
                        _startDict = TextTable.iaj(13256, TextTable.iag)
                        _targetPhase = 0.49213250875473
                        _tolerance = 0.01
                        _lowerBound = -0.01
                        _stepSize = 0.00015
                End Select
                If IsNoseDown Then
                    IsNoseDown = False
                    PriorityHelper.ihm(TargetSpeed, PriorityHelper.ihj)
                End If
            End If
            ' IsFinished2 is consumed once, and _animDict is cleared only for this call, since the
            ' next call sets it again in the branch above.
            If IsFinished2 Then
                IsFinished2 = False
                _animDict = ""
            End If
            ' A new pose restarts the blend. Example: moving to idle pose 21 sets _blendStart to
            ' 0.492 and _elapsed to 0, while moving to a slow pose gives -1, which clamps to 0.
            If _poseIndex <> newPose Then
                _blendStart = _targetPhase
                If _blendStart <= 0.0 Then
                    _blendStart = 0.0
                End If
                _elapsed = 0.0
            End If
            _poseIndex = CByte(newPose)
            ' When the overlay is missing but the start clip is already on, the start pair gets an
            ' izt call with 2.0 before the overlay is started just below.
            If NativeInput.ibh(DirectCast(_animDict, String), "", False, NativeInput.ibg) <> 0 AndAlso Not EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(_animName, String), DirectCast(_animDict, String), 1.0, EntityCheck.iyb) AndAlso EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(_startDict, String), DirectCast(_startClip, String), 1.0, EntityCheck.iyb) Then
                SpeechHelper.izt(DirectCast(Target, Ped), DirectCast(_startDict, String), DirectCast(_startClip, String), 2.0, SpeechHelper.izs)
            End If
            ' The overlay rate is the looked-up rate times Cooldown. The method returns right
            ' after the overlay starts, so the start clip and phase are only handled on a later
            ' call.
            If NativeInput.ibh(DirectCast(_animDict, String), "", False, NativeInput.ibg) <> 0 AndAlso Not EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(_animName, String), DirectCast(_animDict, String), 1.0, EntityCheck.iyb) Then
                PedAnimator.iyf(DirectCast(Target, Ped), DirectCast(_animName, String), DirectCast(_animDict, String), AnimSpeedTable.jwb(DirectCast(_rateName, String), AnimSpeedTable.jwa) * Cooldown, PedAnimations.animFlags.AF_LOOPING Or PedAnimations.animFlags.AF_UPPERBODY Or PedAnimations.animFlags.AF_SECONDARY, False, 1.0, _poseWeight, True, "", -8.0, -1, False, PedAnimator.iye)
                _animPlaying = True
                Return
            End If
            ' Cooldown goes back to 1.0 only once the overlay is found running, so the overlay
            ' start above uses whatever value Cooldown held then.
            Cooldown = 1.0
            If NativeInput.ibh(DirectCast(_animDict, String), "", False, NativeInput.ibg) <> 0 Then
                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(_animName, String), DirectCast(_animDict, String), 0.01, EntityAnimator.iyk)
                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(_animName, String), DirectCast(_animDict, String), _poseWeight, EntityAnimator.iym)
                _animPlaying = True
                ' _poseWeight moves by 0.0001 per call in the current _direction. With _direction
                ' at 1, 0.02 becomes 0.0201. Above 0.2 the direction turns negative, and below 0
                ' the weight is clamped to 0 and turned positive.
                _poseWeight += _direction * 0.0001
                If _poseWeight > 0.2 Then
                    _direction = -1
                ElseIf _poseWeight < 0.0 Then
                    _poseWeight = 0.0
                    _direction = 1
                End If
            End If
            ' If the start clip is not found it is started with _holdWeight as looping and not
            ' interruptable, taking _blendStart through igm. The return leaves the phase write for
            ' the next call.
            If Not EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(_startDict, String), DirectCast(_startClip, String), 1.0, EntityCheck.iyb) Then
                PedAnimator.iyf(DirectCast(Target, Ped), DirectCast(_startDict, String), DirectCast(_startClip, String), _holdWeight, PedAnimations.animFlags.AF_LOOPING Or PedAnimations.animFlags.AF_NOT_INTERRUPTABLE, True, 1.0, MathUtil.igm(0.0, _blendStart, MathUtil.igi), True, "", -8.0, -1, False, PedAnimator.iye)
                Return
            End If
            ' A non-negative target sets the clip to _blendStart plus the current offset. A
            ' negative target, from the slow set, passes _blendInTime with a different selector.
            If _targetPhase >= 0.0 Then
                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(_startDict, String), DirectCast(_startClip, String), _blendStart + _elapsed, EntityAnimator.iyl)
            Else
                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(_startDict, String), DirectCast(_startClip, String), _blendInTime, EntityAnimator.iyk)
            End If
            ' The offset bounces between _lowerBound and _tolerance. Example for idle pose 2: with
            ' a step of 0.00035 it goes 0, 0.00035, 0.0007, 0.00105, which passes 0.001 and flips
            ' LandingStep to -1, then falls to -0.00105 and flips back to 1.
            If _tolerance > 0.0 Then
                _elapsed += _stepSize * LandingStep
                If _elapsed > _tolerance Then
                    LandingStep = -1
                ElseIf _elapsed < _lowerBound Then
                    LandingStep = 1
                End If
            End If
        End Sub
        ''' <summary>
        ''' Sets the flag that ApplyDetachment later consumes, so ApplyDetachment acts only after a
        ''' Detach.
        ''' </summary>
        Friend Sub Detach()
            _isDetached = True
            ScriptBinder.kpv(Me, ScriptBinder.kpt)
        End Sub
        ''' <summary>
        ''' Acts once per Detach: the flag is cleared before the 1.0 delay is queued, so repeated
        ''' calls do nothing until Detach runs again.
        ''' </summary>
        Friend Sub ApplyDetachment()
            If _isDetached Then
                _isDetached = False
                FrameDelay.jkl(Me, 1.0, FrameDelay.jkd)
            End If
        End Sub
        ''' <summary>
        ''' Resets Cooldown, so the next overlay start in UpdateFlightPose2 runs at the plain
        ''' looked-up rate. Then izt is called for a fixed list of dictionary and clip pairs, with
        ''' 10.0 or 1.5 each, and for the current start pair.
        ''' </summary>
        Friend Sub StopFlightAnims()
            Cooldown = 1.0
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(53682, TextTable.iag), TextTable.iaj(53568, TextTable.iag), 10.0, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(14284, TextTable.iag), TextTable.iaj(53536, TextTable.iag), 10.0, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(13540, TextTable.iag), TextTable.iaj(20670, TextTable.iag), 1.5, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(53746, TextTable.iag), TextTable.iaj(53768, TextTable.iag), 1.5, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), DirectCast(_startDict, String), DirectCast(_startClip, String), 10.0, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(13256, TextTable.iag), TextTable.iaj(51972, TextTable.iag), 1.5, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(52462, TextTable.iag), 1.5, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(52564, TextTable.iag), TextTable.iaj(52512, TextTable.iag), 10.0, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(13096, TextTable.iag), TextTable.iaj(52608, TextTable.iag), 10.0, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(52666, TextTable.iag), 1.5, SpeechHelper.izs)
            SpeechHelper.izt(DirectCast(Target, Ped), TextTable.iaj(13096, TextTable.iag), TextTable.iaj(52666, TextTable.iag), 1.5, SpeechHelper.izs)
            ' Queues the same 2.0 delay with the same selector that UpdateFlightPose2 uses when it
            ' puts off a blended update.
            FrameDelay.jkl(Me, 2.0, FrameDelay.jkc)
        End Sub
    End Class

End Class
End Namespace
