' Plays out a ped's bleeding sequence on _targetEntity inside AimTask. UpdateBleeding moves the
' shared Level field through stages 30 to 35 by testing and restarting animations and stamping
' _lastChangeTime. SpawnBloodSplatter fires particle effects and blood decals around the target
' and ends with BlipApi and Holder27 calls. Both methods loop over an integer state in a Select
' Case: each case does one step and picks the next. Guards on HasNoActiveState or GetActiveState
' either go on, return, or jump back to the checkpoint held in resumeState. Progress carries
' between calls only through fields such as Level and _lastChangeTime, because every local
' restarts from its default on each call.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Public Class AimTask
                Inherits StateBase

                ''' <summary>
                ''' Each call walks the state graph from case 116 until some case returns. When
                ''' _isBleeding is set, the stageIs30 to stageIs35 chain handles Level 30 to 35.
                ''' When it is clear, the atStage30 to atStage34 chain handles Level 30 to 34. In a
                ''' typical stage, a negated EntityCheck.iyd result on _targetEntity either restarts
                ''' an animation and ends the call, or advances Level and stamps _lastChangeTime so
                ''' a later call can measure time since that change.
                ''' </summary>
                Friend Sub UpdateBleeding()
                    Dim bleeding As Boolean
                    Dim stageIs30 As Boolean
                    Dim notActive As Boolean
                    Dim animANotDone As Boolean
                    Dim activeNow As Boolean
                    Dim stageIs31 As Boolean
                    Dim animBNotDone As Boolean
                    Dim stageIs32 As Boolean
                    Dim animBNotStarted As Boolean
                    Dim stageIs33 As Boolean
                    Dim animCNotDone As Boolean
                    Dim stageIs34 As Boolean
                    Dim animCNotAtMark As Boolean
                    Dim stageIs35 As Boolean
                    Dim waitOver As Boolean
                    Dim currentTime As DateTime
                    Dim elapsed As TimeSpan
                    Dim atStage30 As Boolean
                    Dim animDNotDone As Boolean
                    Dim atStage31 As Boolean
                    Dim animDNotAtMark1 As Boolean
                    Dim atStage32 As Boolean
                    Dim animDNotAtMark2 As Boolean
                    Dim atStage33 As Boolean
                    Dim animDNotAtMark3 As Boolean
                    Dim atStage34 As Boolean
                    Dim delayOver As Boolean
                    Dim animDNotAtMark4 As Boolean
                    Dim contextActive As Boolean
                    ' This is the checkpoint that guard failures jump to. It starts at 116, so an
                    ' early failure re-reads _isBleeding. Cases 115, 29, 47, 50, 19, 65, 95, 109
                    ' and 28 move it on to 120, 7, 21, 51, 32, 61, 66, 76 and 85, so a later
                    ' failure re-enters at the newest checkpoint.
                    Dim resumeState As Integer = 116
                    Dim state As Integer = resumeState

                    ' The loop has no exit test of its own and ends only through a Return: in case
                    ' 51, in case 21, or in the list of terminal states near the end.
                    Do
                        Select Case state
                            Case 40
                                ' Bleeding path at Level 34. A False from EntityCheck.iyd at
                                ' 0.170556607998908 on the 15038/96914 pair makes animCNotAtMark
                                ' True, which lets case 88 raise Level to 35. Otherwise the call
                                ' ends in case 110.
                                animCNotAtMark = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(15038, HashLookup.iag), HashLookup.iaj(96914, HashLookup.iag), 0.170556607998908, EntityCheck.iyb)
                                state = 24
                            Case 31
                                ' Threshold checks on the 13424/52344 pair use 0.221875954061747
                                ' in case 78, 0.287875954061747 here, 0.322317435860634 in case
                                ' 96, and 0.436875954061747 in case 50. This one runs at Level 32
                                ' on the non-bleeding path, and a True result sends Level to 33 in
                                ' case 10.
                                animDNotAtMark2 = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.287875954061747, EntityCheck.iyb)
                                state = 12
                            Case 88
                                ' Level 35 is the last stage either chain sets. With no active
                                ' state, case 102 passes Me to Holder27.lsf under Holder27Slot04,
                                ' and case 48 calls EntityAnimator.iyn with EntityAnimator.iyl
                                ' before _lastChangeTime is stamped. With an active state, control
                                ' moves to the non-bleeding tests in case 38, none of which match
                                ' 35.
                                Level = 35
                                If HasNoActiveState() Then state = 102 Else state = 38
                            Case 24
                                If animCNotAtMark Then state = 88 Else state = 110
                            Case 50, 62
                                ' Case 17 reaches this check after restarting the 13424/52344
                                ' animation at 1.0, and case 49 reaches it directly when delayOver
                                ' is False. Case 51 then calls Dispatcher.ldj only if
                                ' animDNotAtMark4 is True, and returns otherwise.
                                animDNotAtMark4 = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.436875954061747, EntityCheck.iyb)
                                resumeState = 51
                                state = 51
                            Case 101
                                ' The TimeSpanMath.iay value of elapsed must be strictly above
                                ' 300.0. For example, 300.0 returns through case 113, while 300.5
                                ' goes on to Dispatcher.ldj in case 53.
                                waitOver = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 300.0
                                state = 107
                            Case 38
                                ' Non-bleeding path: Level is tested one value at a time, 30 here,
                                ' 31 in case 2, 32 in case 33, 33 in case 121 and 34 in case 47.
                                ' Each miss falls through to the next test.
                                atStage30 = (Level = 30)
                                state = 114
                            Case 39
                                state = 4
                            Case 51
                                If Not animDNotAtMark4 Then Return
                                state = 97
                            Case 13
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.1, EntityAnimator.iyk)
                                state = 5
                            Case 18
                                ' Restarts the 14934/96858 animation with flag value 48 and ends
                                ' the call via case 91. It is reached when animBNotDone is True at
                                ' Level 31 on the bleeding path, or from case 96 when an active
                                ' state exists.
                                PedAnimator.iyf(CType(_targetEntity, Ped), HashLookup.iaj(14934, HashLookup.iag), HashLookup.iaj(96858, HashLookup.iag), 2.0, CType(48, Game.Animation.animFlags), False, 1.0, 0.047, True, "", -8.0, -1, False, PedAnimator.iye)
                                state = 91
                            Case 61
                                _lastChangeTime = Clock.iat(Clock.ias)
                                state = 84
                            Case 25, 85
                                ' Case 85 is the checkpoint set after case 28 starts the
                                ' 14764/50920 animation. Case 25 is reached when contextActive was
                                ' already True (via case 111) or was forced True by case 79.
                                activeNow = contextActive
                                state = 3
                            Case 117
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(15038, HashLookup.iag), HashLookup.iaj(96914, HashLookup.iag), 2.0, EntityAnimator.iyk)
                                state = 30
                            Case 115
                                ' bleeding is the snapshot of _isBleeding taken in case 116. On
                                ' True, the checkpoint becomes 120, so later guard failures retry
                                ' the bleeding stage tests instead of re-reading the field.
                                If Not bleeding Then
                                    state = 38
                                Else
                                    resumeState = 120
                                    state = 120
                                End If
                            Case 70
                                stageIs31 = (Level = 31)
                                ' A miss on Level 30 in case 41 lands here. With no active state,
                                ' case 22 handles Level 31; otherwise control returns to the
                                ' checkpoint.
                                If HasNoActiveState() Then state = 22 Else state = resumeState
                            Case 68
                                ' At Level 33 on the bleeding path, an active state sends control
                                ' to case 32, which raises Level to 34 without any animation test.
                                ' Without one, case 64 calls AnimationPlayer.izt on the
                                ' 14934/96858 pair at 5.0 and then tests the 15038/96914 pair.
                                If Not stageIs33 Then
                                    state = 16
                                ElseIf GetActiveState() IsNot Nothing Then
                                    state = 32
                                Else
                                    state = 64
                                End If
                            Case 109
                                ' Non-bleeding Level 30 when animDNotDone is True: the 13424/52344
                                ' animation starts with animFlags.unk2_air and the call ends via
                                ' case 76. Level stays 30 until a later call finds the check
                                ' passing.
                                PedAnimator.iyf(CType(_targetEntity, Ped), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 2.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.0278759540617466, True, "", -8.0, -1, False, PedAnimator.iye)
                                resumeState = 76
                                state = 76
                            Case 14
                                stageIs33 = (Level = 33)
                                state = 68
                            Case 11
                                ' currentTime is paired with _lastChangeTime in case 45 to form
                                ' elapsed.
                                currentTime = Clock.iat(Clock.ias)
                                If HasNoActiveState() Then state = 45 Else state = 17
                            Case 7
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(96346, HashLookup.iag), HashLookup.iaj(96406, HashLookup.iag), 0.1, EntityAnimator.iyk)
                                If GetActiveState() Is Nothing Then state = 75 Else state = 60
                            Case 72
                                ' contextActive comes from IsActive2 in case 8. Case 111 goes to
                                ' case 25 when it is True, or to the 14764/50920 check in case 99
                                ' when it is False. If an active state exists first, case 67 only
                                ' stamps _lastChangeTime and returns.
                                notActive = Not contextActive
                                If Not HasNoActiveState() Then state = 67 Else state = 111
                            Case 75
                                _lastChangeTime = Clock.iat(Clock.ias)
                                ' When an active state exists, resumeState is still 7 here after
                                ' case 29, so control goes back to case 7 and calls
                                ' EntityAnimator.iyn again.
                                If GetActiveState() Is Nothing Then state = 86 Else state = resumeState
                            Case 30
                                _lastChangeTime = Clock.iat(Clock.ias)
                                state = 37
                            Case 74
                                ' animDNotDone comes from case 112 at Level 30. False moves Level
                                ' to 31 in case 122 and restarts the animation at 1.0 in case 43.
                                ' True replays it in case 109.
                                If Not animDNotDone Then state = 122 Else state = 109
                            Case 34
                                ' Bleeding path, Level 33. True sends control to case 54, which
                                ' replays the pair at 12.0. False sets the checkpoint to 32, and
                                ' case 100 raises Level to 34.
                                animCNotDone = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(15038, HashLookup.iag), HashLookup.iaj(96914, HashLookup.iag), 1.0, EntityCheck.iyb)
                                state = 19
                            Case 17
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.0, EntityAnimator.iyk)
                                state = 50
                            Case 97
                                Dispatcher.ldj(Me, False, Dispatcher.ldh)
                                state = 35
                            Case 107
                                If waitOver Then state = 53 Else state = 113
                            Case 41
                                ' Only when Level is 30 and no state is active does case 8 consult
                                ' the context. A miss moves on to the Level 31 test in case 70.
                                If Not stageIs30 Then
                                    state = 70
                                ElseIf HasNoActiveState() Then
                                    state = 8
                                Else
                                    state = resumeState
                                End If
                            Case 27
                                If Not animANotDone Then
                                    state = 59
                                ElseIf GetActiveState() Is Nothing Then
                                    state = 28
                                Else
                                    state = 7
                                End If
                            Case 89
                                state = 47
                            Case 9
                                stageIs35 = (Level = 35)
                                ' stageIs35 True leads to the timer steps in case 11. False ends
                                ' the call in case 87.
                                If GetActiveState() Is Nothing Then state = 108 Else state = resumeState
                            Case 122
                                Level = 31
                                state = 43
                            Case 16
                                stageIs34 = (Level = 34)
                                If GetActiveState() Is Nothing Then state = 58 Else state = resumeState
                            Case 71
                                currentTime = Clock.iat(Clock.ias)
                                If GetActiveState() IsNot Nothing Then state = 55 Else state = 60
                            Case 100
                                Level = 34
                                ' Bleeding path, Level 34. With no active state, case 117 calls
                                ' EntityAnimator.iyn on the 15038/96914 pair at 2.0 and case 30
                                ' stamps _lastChangeTime before returning.
                                If HasNoActiveState() Then state = 117 Else state = resumeState
                            Case 64
                                AnimationPlayer.izt(CType(_targetEntity, Ped), HashLookup.iaj(14934, HashLookup.iag), HashLookup.iaj(96858, HashLookup.iag), 5.0, AnimationPlayer.izs)
                                state = 34
                            Case 55
                                If Not atStage31 Then
                                    state = 33
                                ElseIf HasNoActiveState() Then
                                    state = 78
                                Else
                                    state = resumeState
                                End If
                            Case 102
                                Holder27.lsf(Me, Holder27.Holder27Slot04)
                                If HasNoActiveState() Then state = 48 Else state = resumeState
                            Case 66
                                ' Level is already 32 from case 95. After this call, case 104
                                ' stamps _lastChangeTime and the call ends.
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(14934, HashLookup.iag), HashLookup.iaj(96858, HashLookup.iag), -0.15, EntityAnimator.iyk)
                                state = 104
                            Case 83
                                animBNotDone = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(14934, HashLookup.iag), HashLookup.iaj(96858, HashLookup.iag), 1.0, EntityCheck.iyb)
                                state = 15
                            Case 80
                                If Not stageIs32 Then
                                    state = 14
                                Else
                                    ' The result of this call is not used. State 0 matches no
                                    ' listed case, so the Case Else check runs next.
                                    HasNoActiveState()
                                    state = 0
                                End If
                            Case 4
                                stageIs32 = (Level = 32)
                                If GetActiveState() Is Nothing Then state = 80 Else state = 42
                            Case 59
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(14764, HashLookup.iag), HashLookup.iaj(50920, HashLookup.iag), 1.0, EntityAnimator.iyk)
                                state = 79
                            Case 10
                                Level = 33
                                If HasNoActiveState() Then state = 52 Else state = resumeState
                            Case 98
                                _lastChangeTime = Clock.iat(Clock.ias)
                                state = 36
                            Case 99
                                animANotDone = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(14764, HashLookup.iag), HashLookup.iaj(50920, HashLookup.iag), 1.0, EntityCheck.iyb)
                                state = 27
                            Case 29
                                ' Case 7 then calls EntityAnimator.iyn on the 96346/96406 pair at
                                ' 0.1. Case 75 stamps _lastChangeTime and returns when
                                ' GetActiveState is Nothing.
                                Level = 31
                                resumeState = 7
                                state = 7
                            Case 81
                                _lastChangeTime = Clock.iat(Clock.ias)
                                state = 13
                            Case 121
                                atStage33 = (Level = 33)
                                state = 92
                            Case 15
                                If Not animBNotDone Then state = 95 Else state = 18
                            Case 77
                                Holder27.lsf(Me, Holder27.Holder27Slot04)
                                state = 106
                            Case 96
                                animDNotAtMark3 = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.322317435860634, EntityCheck.iyb)
                                If HasNoActiveState() Then state = 82 Else state = 18
                            Case 95
                                Level = 32
                                resumeState = 66
                                state = 66
                            Case 20
                                ' delayOver follows the same strict above-300.0 rule as waitOver.
                                ' True sends control to case 17, which restarts the 13424/52344
                                ' animation at 1.0. False skips straight to the threshold check in
                                ' case 62.
                                delayOver = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 300.0
                                state = 49
                            Case 114
                                If Not atStage30 Then
                                    state = 2
                                ElseIf HasNoActiveState() Then
                                    state = 112
                                Else
                                    state = resumeState
                                End If
                            Case 49
                                If delayOver Then state = 17 Else state = 62
                            Case 21
                                ' atStage34 is set only in case 47. Reaching this case from 22, 54
                                ' or 90 finds it still False, so the call returns at once.
                                If Not atStage34 Then Return
                                state = 71
                            Case 12
                                If animDNotAtMark2 Then
                                    state = 10
                                ElseIf HasNoActiveState() Then
                                    state = 103
                                Else
                                    state = resumeState
                                End If
                            Case 65
                                ' Reached from case 57 after Level becomes 32, from case 3 or case
                                ' 118. Case 61 then stamps _lastChangeTime and returns.
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.35, EntityAnimator.iyk)
                                resumeState = 61
                                state = 61
                            Case 79
                                contextActive = True
                                state = 25
                            Case 57
                                Level = 32
                                state = 65
                            Case 67
                                _lastChangeTime = Clock.iat(Clock.ias)
                                state = 105
                            Case 8
                                ' CType throws InvalidCastException if Context holds a type that
                                ' is not a PedContext.
                                contextActive = CType(Context, PedContext).IsActive2
                                state = 72
                            Case 53
                                Dispatcher.ldj(Me, False, Dispatcher.ldh)
                                state = 26
                            Case 92
                                If atStage33 Then
                                    state = 96
                                ElseIf GetActiveState() Is Nothing Then
                                    state = 89
                                Else
                                    state = resumeState
                                End If
                            Case 78
                                animDNotAtMark1 = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 0.221875954061747, EntityCheck.iyb)
                                state = 118
                            Case 32
                                state = 100
                            Case 2
                                atStage31 = (Level = 31)
                                state = 55
                            Case 48
                                ' This value is 0.002 above the 0.170556607998908 that case 40
                                ' tested before Level reached 35. It is passed with
                                ' EntityAnimator.iyl instead of iyk.
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(15038, HashLookup.iag), HashLookup.iaj(96914, HashLookup.iag), 0.172556607998908, EntityAnimator.iyl)
                                state = 67
                            Case 44
                                Level = 33
                                state = 98
                            Case 43
                                EntityAnimator.iyn(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.0, EntityAnimator.iyk)
                                state = 90
                            Case 33
                                atStage32 = (Level = 32)
                                state = 23
                            Case 60
                                ' elapsed here uses currentTime, which case 71 sets on the path
                                ' from case 21. Case 20 then applies the 300.0 rule.
                                elapsed = TimeMath.iav(currentTime, _lastChangeTime, TimeMath.iau)
                                state = 20
                            Case 1
                                state = 9
                            Case 58
                                If stageIs34 Then
                                    state = 40
                                ElseIf GetActiveState() Is Nothing Then
                                    state = 1
                                Else
                                    state = resumeState
                                End If
                            Case 104
                                _lastChangeTime = Clock.iat(Clock.ias)
                                state = 6
                            Case 54
                                ' Both branches end this call: case 21 returns because atStage34
                                ' is still False on this path, and case 56 is terminal.
                                PedAnimator.iyf(CType(_targetEntity, Ped), HashLookup.iaj(15038, HashLookup.iag), HashLookup.iaj(96914, HashLookup.iag), 12.0, CType(48, Game.Animation.animFlags), False, 1.0, 0.140556607998908, True, "", -8.0, -1, False, PedAnimator.iye)
                                If GetActiveState() IsNot Nothing Then state = 21 Else state = 56
                            Case 42
                                Level = 34
                                If HasNoActiveState() Then state = 81 Else state = resumeState
                            Case 112
                                animDNotDone = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(13424, HashLookup.iag), HashLookup.iaj(52344, HashLookup.iag), 1.0, EntityCheck.iyb)
                                ' With an active state, control jumps into the bleeding-path check
                                ' in case 34 even though this is the non-bleeding chain.
                                If Not HasNoActiveState() Then state = 34 Else state = 74
                            Case 3
                                If activeNow Then
                                    state = 29
                                ElseIf GetActiveState() Is Nothing Then
                                    state = 119
                                Else
                                    state = 57
                                End If
                            Case 82
                                If animDNotAtMark3 Then state = 42 Else state = 46
                            Case 120
                                stageIs30 = (Level = 30)
                                If HasNoActiveState() Then state = 41 Else state = 11
                            Case 45
                                elapsed = TimeMath.iav(currentTime, _lastChangeTime, TimeMath.iau)
                                If GetActiveState() IsNot Nothing Then state = 74 Else state = 101
                            Case 116
                                ' Reading the field once keeps the branch in case 115 stable for
                                ' the rest of this call.
                                bleeding = _isBleeding
                                If HasNoActiveState() Then state = 115 Else state = 113
                            Case 23
                                If Not atStage32 Then
                                    state = 121
                                ElseIf GetActiveState() Is Nothing Then
                                    state = 31
                                Else
                                    state = resumeState
                                End If
                            Case 90
                                _lastChangeTime = Clock.iat(Clock.ias)
                                ' Case 21 returns here too, because atStage34 has not been set on
                                ' this path.
                                If Not HasNoActiveState() Then state = 21 Else state = 94
                            Case 52
                                _lastChangeTime = Clock.iat(Clock.ias)
                                If HasNoActiveState() Then state = 77 Else state = resumeState
                            Case 47
                                atStage34 = (Level = 34)
                                resumeState = 21
                                state = 21
                            Case 28
                                PedAnimator.iyf(CType(_targetEntity, Ped), HashLookup.iaj(14764, HashLookup.iag), HashLookup.iaj(50920, HashLookup.iag), 2.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.461120465993881, True, "", -8.0, -1, False, PedAnimator.iye)
                                resumeState = 85
                                state = 85
                            Case 106
                                ' Me is passed to Holder27.lsf under Holder27Slot04 in case 77,
                                ' then HeldPed under Holder27Slot05 here. SpawnBloodSplatter ends
                                ' with the same HeldPed call.
                                Holder27.lsf(HeldPed, Holder27.Holder27Slot05)
                                state = 73
                            Case 63
                                If animBNotStarted Then state = 44 Else state = 69
                            Case 118
                                If animDNotAtMark1 Then state = 57 Else state = 93
                            Case 19
                                If animCNotDone Then
                                    state = 54
                                Else
                                    resumeState = 32
                                    state = 32
                                End If
                            Case 22
                                If stageIs31 Then
                                    state = 83
                                ElseIf GetActiveState() IsNot Nothing Then
                                    state = 21
                                Else
                                    state = 39
                                End If
                            Case 108
                                If stageIs35 Then state = 11 Else state = 87
                            Case 111
                                If Not notActive Then
                                    state = 25
                                ElseIf GetActiveState() Is Nothing Then
                                    state = 99
                                Else
                                    state = resumeState
                                End If
                            Case 5, 6, 26, 35, 36, 37, 46, 56, 69, 73, 76, 84, 86, 87, 91, 93, 94, 103, 105, 110, 113, 119
                                Return
                            Case Else
                                ' Reached only through state 0 from case 80, at Level 32 on the
                                ' bleeding path. It passes 0.022 and EntityCheck.iyc instead of
                                ' iyb. A True animBNotStarted moves Level to 33 in case 44 and
                                ' stamps _lastChangeTime; False ends the call.
                                animBNotStarted = Not EntityCheck.iyd(CType(_targetEntity, Entity), HashLookup.iaj(14934, HashLookup.iag), HashLookup.iaj(96858, HashLookup.iag), 0.022, EntityCheck.iyc)
                                state = 63
                        End Select
                    Loop
                End Sub

                ''' <summary>
                ''' Each call starts at case 8, then runs PedTasks2.knu on the target ped and reads
                ''' _isBleeding. When not bleeding and ModelLoader.iks reports True with no active
                ''' state, it computes splatPosition, fires three ExplosionSpawner.izz effects and
                ''' lays three decals. When bleeding, it chains EffectSpawner2.kip calls at index
                ''' 28422 instead. The only Return is in case 6, reached only after case 4, so every
                ''' completed call passes the BlipApi and Holder27 steps.
                ''' </summary>
                Friend Sub SpawnBloodSplatter()
                    Dim bleeding As Boolean
                    Dim effectsLoaded As Boolean
                    Dim splatPosition As Vector3
                    ' A guard that fails before case 13 re-enters case 8 and repeats AreaPush.lap.
                    ' After case 13 the checkpoint is 15, so a failure in case 17 re-runs the case
                    ' 15 effect and the pool decal.
                    Dim resumeState As Integer = 8
                    Dim state As Integer = resumeState

                    Do
                        Select Case state
                            Case 17
                                ' The pool decal is 0.45 by 0.45, smaller than the 1.2 by 1.2
                                ' splatter and mist decals in cases 1 and 12.
                                DecalEmitter.juf(splatPosition, Game.Animation.TDecalTypes.porousPool_blood, 0.45, 0.45, 20.0, 1.0, 0.2, 0.01, 0.01, DecalEmitter.jue)
                                If GetActiveState() Is Nothing Then state = 1 Else state = resumeState
                            Case 15
                                ' Each ExplosionSpawner.izz call here uses the same VectorMath.iyt
                                ' offset of splatPosition and is anchored on
                                ' Game.Animation.EffectAnchor, not on the target.
                                ExplosionSpawner.izz(CType(Game.Animation.EffectAnchor, Entity), HashLookup.iaj(96062, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(splatPosition, VectorMath.iyp), New Vector3(0F, 0F, 0F), 1.0, 1.0, ExplosionSpawner.izy)
                                state = 17
                            Case 6
                                Return
                            Case 21
                                EffectSpawner2.kip(CType(_targetEntity, Entity), 28422, HashLookup.iaj(96936, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), New Vector3(0.05F, 0F, 0F), New Vector3(0F, 0F, 0F), 2.0, 1.0, EffectSpawner2.kio)
                                state = 2
                            Case 5, 9
                                ' Case 5 is reached directly when effectsLoaded is False, skipping
                                ' every splatPosition effect. Case 9 is reached from case 18 with
                                ' an active state, or from case 2.
                                BlipApi.ihc(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), HashLookup.iaj(96996, HashLookup.iag), BlipFactory.ieh), CType(_targetEntity, Entity), False, 1.0, 150.0, False, False, 0.0, BlipApi.ihb)
                                state = 4
                            Case 20
                                effectsLoaded = ModelLoader.iks(ModelLoader.ikm)
                                state = 18
                            Case 18
                                ' A False load result skips the effect and decal steps and goes
                                ' straight to the closing blip.
                                If Not effectsLoaded Then
                                    state = 5
                                ElseIf Not HasNoActiveState() Then
                                    state = 9
                                Else
                                    state = 16
                                End If
                            Case 4
                                ' Setting resumeState to 6 before jumping makes the terminal state
                                ' the checkpoint for the rest of the call.
                                Holder27.lsf(HeldPed, Holder27.Holder27Slot05)
                                resumeState = 6
                                state = 6
                            Case 13
                                ExplosionSpawner.izz(CType(Game.Animation.EffectAnchor, Entity), HashLookup.iaj(96972, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(splatPosition, VectorMath.iyp), New Vector3(0F, 0F, 0F), 1.0, 1.0, ExplosionSpawner.izy)
                                resumeState = 15
                                state = 15
                            Case 7
                                PedTasks2.knu(CType(_targetEntity, Ped), PedTasks2.knm)
                                state = 11
                            Case 16
                                ' splatPosition is assigned only here. It comes from the
                                ' SKEL_R_Hand bone via BoneReader.jmi, combined with
                                ' VectorFactory.imi through VectorOps.isl and then adjusted by
                                ' VectorMath.iyt with iyq.
                                splatPosition = VectorMath.iyt(VectorOps.isl(BoneReader.jmi(_targetEntity, Bone.SKEL_R_Hand, BoneReader.jmh), VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), VectorMath.iyq)
                                state = 14
                            Case 11
                                bleeding = _isBleeding
                                state = 19
                            Case 10
                                ' This is the third kip call in the bleeding chain, using the
                                ' 54590 pair at 0.5. Without an active state it continues to case
                                ' 21; with one it jumps back to the case 8 checkpoint.
                                EffectSpawner2.kip(CType(_targetEntity, Entity), 28422, HashLookup.iaj(54590, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), New Vector3(0.05F, 0F, 0F), New Vector3(90F, 0F, 0F), 0.5, 1.0, EffectSpawner2.kio)
                                If HasNoActiveState() Then state = 21 Else state = resumeState
                            Case 19
                                If Not bleeding Then
                                    state = 20
                                ElseIf GetActiveState() IsNot Nothing Then
                                    state = 1
                                Else
                                    state = 3
                                End If
                            Case 12
                                DecalEmitter.juf(splatPosition, Game.Animation.TDecalTypes.splatters_blood_mist, 1.2, 1.2, 20.0, 1.0, 0.2, 0.01, 0.01, DecalEmitter.jue)
                                state = 5
                            Case 2
                                ' The handle returned by EffectSpawner.iyj is passed straight to
                                ' sa.jtc together with the target and 1000.
                                sa.jtc(EffectSpawner.iyj(CType(_targetEntity, Entity), 28422, HashLookup.iaj(96490, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), New Vector3(0.05F, 0F, 0F), New Vector3(0F, 0F, 0F), 0.35, 1.0, -1, Nothing, -1.0, -1.0, True, EffectSpawner.iyi), CType(_targetEntity, Entity), 1000, -1.0, -1.0, False, sa.jtb)
                                state = 9
                            Case 14
                                ExplosionSpawner.izz(CType(Game.Animation.EffectAnchor, Entity), HashLookup.iaj(96936, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(splatPosition, VectorMath.iyp), New Vector3(0F, 0F, 0F), 2.0, 1.0, ExplosionSpawner.izy)
                                state = 13
                            Case 8
                                ' The 1, 0.05 and 20.0 arguments go to AreaPush.lap with the
                                ' target's position from EntityPosition.iib.
                                AreaPush.lap(1, 0.05, EntityPosition.iib(_targetEntity, EntityPosition.iht), 20.0, AreaPush.lao)
                                If HasNoActiveState() Then state = 7 Else state = resumeState
                            Case 3
                                ' The first kip call on the bleeding path uses rotation -90. The
                                ' Case Else branch repeats it with +90, and case 10 follows with
                                ' the 54590 pair.
                                EffectSpawner2.kip(CType(_targetEntity, Entity), 28422, HashLookup.iaj(96062, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), New Vector3(0.05F, 0F, 0F), New Vector3(-90F, 0F, 0F), 1.0, 1.0, EffectSpawner2.kio)
                                ' The result of GetActiveState is not used here. State 0 matches
                                ' no listed case, so Case Else runs next.
                                GetActiveState()
                                state = 0
                            Case 1
                                DecalEmitter.juf(splatPosition, Game.Animation.TDecalTypes.splatters_blood, 1.2, 1.2, 20.0, 1.0, 0.2, 0.01, 0.01, DecalEmitter.jue)
                                state = 12
                            Case Else
                                EffectSpawner2.kip(CType(_targetEntity, Entity), 28422, HashLookup.iaj(96062, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), New Vector3(0.05F, 0F, 0F), New Vector3(90F, 0F, 0F), 1.0, 1.0, EffectSpawner2.kio)
                                state = 10
                        End Select
                    Loop
                End Sub

            End Class

        End Class

    End Class
End Namespace
