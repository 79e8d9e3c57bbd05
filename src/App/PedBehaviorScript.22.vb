' Drives one convoy member through RunStateMachine and releases its tracked PedRecord2 entries
' through RebuildRecords. Both methods share the _records list, a set of timestamps compared
' against thresholds, and flags such as _isLocked, _isSafe and _isEngaged. RebuildRecords always
' sets _isLocked, so later RunStateMachine calls take the locked path. Once GetWoundCount then
' reports zero for _records, every RunStateMachine call ends by throwing.
Namespace App
    Partial Public Class PedBehaviorScript
        Inherits GTA.Script

        Partial Friend Class ConvoyMember

            ''' <summary>
            ''' Works through guards that end the call early by throwing or returning. It then
            ''' prunes _records, checks elapsed-time windows and takes one of four branches, chosen
            ''' by ActionCheck.jev and two entity checks.
            ''' </summary>
            Public Sub RunStateMachine()
                ' After _isFinished is set, each call raises EventHub.kju and throws, and nothing
                ' below runs.
                If _isFinished Then
                    EventHub.kju(Me, EventHub.kjt)
                    Throw New Exception(TextTable.iaj(50620, TextTable.iag))
                End If

                ' While locked with a zero wound count, the animation, ragdoll and move steps run
                ' only if EntityChecker.iio passes. The throw at the end happens either way.
                If _isLocked AndAlso GetWoundCount(_records) = 0 Then
                    If EntityChecker.iio(CType(Ped, GTA.Entity), EntityChecker.iie) Then
                        AnimationControl.irf(Ped, False, AnimationControl.iqo)
                        AnimationPlayer2.jea(BoneLookup.iwy(Ped, BoneLookup.iwx), AnimationPlayer2.jdu)
                        PedRagdoll.jge(CType(Ped, GTA.Ped), 2000, 2000, Game.Animation.TRagdollType.try_toStand, True, True, False, PedRagdoll.jgd)
                        EntityActions.izr(Ped, FloatMath.isf(CType(_attacker, PedContext).Destination, 5.0F, FloatMath.ise), EntityActions.izm)
                    End If
                    Throw New Exception(TextTable.iaj(50636, TextTable.iag))
                End If

                ' Walks backwards so that RemoveAt(i) cannot shift indices not yet visited. Any
                ' record whose ControlUtil.kmv call throws is dropped instead of ending the
                ' method.
                For i As Integer = _records.Count - 1 To 0 Step -1
                    Try
                        ControlUtil.kmv(_records(i), ControlUtil.kmb)
                    Catch ex As Exception
                        _records.RemoveAt(i)
                    End Try
                Next

                ' elapsed measures the span since _lastSeen and is compared against 1000.0 and
                ' 5000.0 below.
                Dim current As DateTime = ClockHelper.iat(ClockHelper.ias)
                Dim span As TimeSpan = TimeMath.iav(current, _lastSeen, TimeMath.iau)
                Dim elapsed As Double = TimeSpanMath.iay(span, TimeSpanMath.iaw)

                ' In safe mode the call stops here. For example, with elapsed at 1200 and 4 units
                ' since _lastChecked, it just returns. At 12 units it calls kmv on Me and throws.
                If _isSafe AndAlso (elapsed > 1000.0 OrElse Not ActionCheck.jev(Ped, ActionCheck.jee)) Then
                    current = ClockHelper.iat(ClockHelper.ias)
                    span = TimeMath.iav(current, _lastChecked, TimeMath.iau)
                    If TimeSpanMath.iay(span, TimeSpanMath.iaw) > 10.0 Then
                        ControlUtil.kmv(Me, ControlUtil.kmc)
                        Throw New Exception(TextTable.iaj(26404, TextTable.iag))
                    End If
                    Return
                End If

                ' The _fadeStart stamp limits AlertSystem.ken to at most once per 500 units,
                ' however often this condition holds.
                If elapsed > 5000.0 AndAlso ((EntityKeys.jcr(Ped, EntityKeys.jca) > 300 AndAlso _hasCover) OrElse EntityComparer.imp(CType(Ped, GTA.Entity), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityComparer.iml)) Then
                    current = ClockHelper.iat(ClockHelper.ias)
                    span = TimeMath.iav(current, _fadeStart, TimeMath.iau)
                    If TimeSpanMath.iay(span, TimeSpanMath.iaw) > 500.0 Then
                        _fadeStart = ClockHelper.iat(ClockHelper.ias)
                        AlertSystem.ken(Me, False, AlertSystem.kdx)
                    End If
                End If

                ' Runs on every call that gets past the safe-mode return.
                NativeInvoker.jhd(CType(9201271453299690075UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ivz(CType(Ped, GTA.Ped), NativeArgs.ivy), AttachFlags.jkx(False, AttachFlags.jkw)}, NativeInvoker.jhc)

                ' Each of the first three branches enters safe mode only on the transition,
                ' stamping _lastChecked once. The 10.0 window above therefore counts from first
                ' entry, not from the latest call.
                If Not ActionCheck.jev(Ped, ActionCheck.jee) Then
                    ' An engaged member whose EntityKeys.jcb value has dropped below the recorded
                    ' _healthLimit switches to safe mode.
                    If _isEngaged AndAlso EntityKeys.jcr(Ped, EntityKeys.jcb) < _healthLimit Then
                        If Not _isSafe Then
                            _isSafe = True
                            _lastChecked = ClockHelper.iat(ClockHelper.ias)
                        End If
                    End If
                    _hasPendingHit = True
                    _isEngaged = False
                    NativeInvoker.jhd(CType(8195582117541601333UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ivz(CType(Ped, GTA.Ped), NativeArgs.ivy)}, NativeInvoker.jhc)
                    NativeInvoker.jhd(CType(10199190270953494990UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ivz(CType(Ped, GTA.Ped), NativeArgs.ivy)}, NativeInvoker.jhc)
                    ' _shouldStop is never cleared in this code, so once it is set, the
                    ' HotkeyBinder.ifi call at the end repeats on every later call that reaches
                    ' it.
                    _shouldStop = True
                    AnimationPlayer2.jea(BoneLookup.iwy(Ped, BoneLookup.iwx), AnimationPlayer2.jdu)
                    HotkeyBinder.ifi(Ped, 100, HotkeyBinder.iew)
                    ' Resets the baseline to a fixed 100 rather than to the current value.
                    _healthLimit = 100
                ElseIf EntityChecker.iio(CType(Ped, GTA.Entity), EntityChecker.iim) Then
                    If _isEngaged AndAlso EntityKeys.jcr(Ped, EntityKeys.jcb) < _healthLimit Then
                        If Not _isSafe Then
                            _isSafe = True
                            _lastChecked = ClockHelper.iat(ClockHelper.ias)
                        End If
                    End If
                    _isEngaged = False
                    AnimationControl.irf(Ped, False, AnimationControl.irb)
                    AnimationControl.irf(Ped, True, AnimationControl.irb)
                    AnimationPlayer2.jea(BoneLookup.iwy(Ped, BoneLookup.iwx), AnimationPlayer2.jdu)
                    ' Re-bases _healthLimit to the current value, so the next comparison measures
                    ' only a drop after this point.
                    _healthLimit = EntityKeys.jcr(Ped, EntityKeys.jcb)
                ElseIf Not EntityCheck.iyd(CType(Ped, GTA.Entity), TextTable.iaj(13304, TextTable.iag), TextTable.iaj(50662, TextTable.iag), 1.0, EntityCheck.iyb) Then
                    current = ClockHelper.iat(ClockHelper.ias)
                    span = TimeMath.iav(current, _cooldownEnd, TimeMath.iau)
                    ' _cooldownEnd is stamped by the final branch. For example, if that branch
                    ' last ran 2500 units ago, 2500 > 2000 forces safe mode even when not engaged.
                    If (_isEngaged AndAlso Not _isCalm) OrElse TimeSpanMath.iay(span, TimeSpanMath.iaw) > 2000.0 Then
                        If Not _isSafe Then
                            _isSafe = True
                            _lastChecked = ClockHelper.iat(ClockHelper.ias)
                        End If
                    End If
                    PedAnimator.iyf(CType(Ped, GTA.Ped), TextTable.iaj(13304, TextTable.iag), TextTable.iaj(50662, TextTable.iag), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, _pedSpeed, True, "", -8.0, -1, False, PedAnimator.iye)
                Else
                    ' Records when the animation was started, the value baseline, and the engaged
                    ' state that the branches above test.
                    _cooldownEnd = ClockHelper.iat(ClockHelper.ias)
                    EntityAnimator.iyn(CType(Ped, GTA.Entity), TextTable.iaj(13304, TextTable.iag), TextTable.iaj(50662, TextTable.iag), _pedSpeed, EntityAnimator.iyl)
                    _healthLimit = EntityKeys.jcr(Ped, EntityKeys.jcb)
                    _isEngaged = True
                End If

                If _shouldStop Then
                    HotkeyBinder.ifi(Ped, 100, HotkeyBinder.iew)
                End If
            End Sub

            ''' <summary>
            ''' Sets _isLocked before anything else, even when nothing is released. With clearAll it
            ''' releases every record and empties the list, skipping the message when there are
            ''' none. Otherwise it releases a random subset, at most once per 500 units.
            ''' </summary>
            Public Sub RebuildRecords(clearAll As Boolean)
                _isLocked = True
                If clearAll Then
                    If _records.Count > 0 Then
                        BlipApi.ihc(DialogBuilder.jss(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(50680, TextTable.iag), TextTable.iaj(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, 1, 4, RandomPicker.jle), TextTable.iah), TextTable.iaj(43556, TextTable.iag), DialogBuilder.jsr), CType(Ped, GTA.Entity), False, 0.85, 55.0, False, False, 0.0, BlipApi.ihb)
                        For Each record As PedRecord2 In _records
                            ControlUtil.kmv(record, ControlUtil.kmd)
                        Next
                        _records.Clear()
                    End If
                    Return
                End If

                Dim current As DateTime = ClockHelper.iat(ClockHelper.ias)
                Dim span As TimeSpan = TimeMath.iav(current, _fadeEnd, TimeMath.iau)
                ' The _fadeEnd stamp updates even when nothing ends up released, which restarts
                ' the 500-unit window.
                If TimeSpanMath.iay(span, TimeSpanMath.iaw) > 500.0 Then
                    _fadeEnd = ClockHelper.iat(ClockHelper.ias)
                    If GetWoundCount(_records) > 0 Then
                        Dim chosen As New List(Of PedRecord2)
                        For Each record As PedRecord2 In _records
                            ' Each record is kept independently when Chance.iwu returns below 0.5,
                            ' so the subset size varies between calls.
                            If Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) < 0.5 Then
                                chosen.Add(record)
                            End If
                        Next
                        ' If the random pick yields a zero wound count, the first record is added,
                        ' so at least that one is released.
                        If GetWoundCount(chosen) = 0 Then
                            chosen.Add(_records(0))
                        End If
                        For Each record As PedRecord2 In chosen
                            ControlUtil.kmv(record, ControlUtil.kmd)
                        Next
                        ' Uses the same message build as the clearAll path, but with 0.75 in place
                        ' of 0.85.
                        BlipApi.ihc(DialogBuilder.jss(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(50680, TextTable.iag), TextTable.iaj(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, 1, 4, RandomPicker.jle), TextTable.iah), TextTable.iaj(43556, TextTable.iag), DialogBuilder.jsr), CType(Ped, GTA.Entity), False, 0.75, 55.0, False, False, 0.0, BlipApi.ihb)
                    End If
                End If
            End Sub
        End Class
    End Class
End Namespace
