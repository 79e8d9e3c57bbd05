' Manages a ped context: releasing its handles and alerts, keeping three looped animations playing
' on Target, choosing a ground-level position, and spawning and clearing bursts of bone-attached
' effects. The animation methods and ResetPedTasks must use the same TextTable pairs so that every
' animation started here can also be stopped here. SpawnEffects shares state across calls: it
' stores effect handles in Handles and uses StartTime2 and IsRunning to space bursts apart and to
' tear them down once. HasTimedOut compares the clock with Deadline.
Imports System.Math
Imports NAudio
Imports NAudio.Wave
Imports GTA
Imports GTA.Math
Imports GTA.Native
Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script
    Partial Friend Class PedContext
        ''' <summary>
        ''' HasStarted is cleared before any teardown call runs. ExitActions and AllTargets are
        ''' looped over without a null check, so both lists must exist. LastAnchor and
        ''' SecondaryHandle are null-checked. Alerts go to the list items first, then to this
        ''' context through OwnerProxy, then to the anchor and secondary handle.
        ''' </summary>
        Public Sub ReleaseHandles()
            HasStarted = False
            CameraUtil.Run(Me, CameraUtil.FirstProxy)
            CameraUtil.Run(Me, CameraUtil.SecondProxy)
            ' PedConfig.Apply runs only when ActionCheck.Check on Data fails.
            If Not ActionCheck.Check(Data, ActionCheck.CheckProxy) Then
                PedConfig.Apply(Data, True, True, True, False, False, PedConfig.ApplyProxy)
            End If
            ScriptBinder.Run(Owner, ScriptBinder.FirstProxy)
            For Each action As StateBase In ExitActions
                AlertSystem.Send(action, True, AlertSystem.ItemProxy)
            Next
            For Each entry As StateBase In AllTargets
                AlertSystem.Send(entry, True, AlertSystem.ItemProxy)
            Next
            AlertSystem.Send(Me, True, AlertSystem.OwnerProxy)
            ScriptBinder.Run(Me, ScriptBinder.SecondProxy)
            If LastAnchor IsNot Nothing Then
                AlertSystem.Send(LastAnchor, True, AlertSystem.ItemProxy)
            End If
            If SecondaryHandle IsNot Nothing Then
                AlertSystem.Send(SecondaryHandle, True, AlertSystem.ItemProxy)
            End If
        End Sub
        ''' <summary>
        ''' Meant to be polled. A call that finds the animation not playing starts it and returns
        ''' False. Later calls find it playing, set its value to 0.0 through TimeProxy and return
        ''' True.
        ''' </summary>
        Friend Function RunAnimationStep() As Boolean
            Dim notPlaying As Boolean = Not EntityCheck.IsPlayingAnim(Target, TextTable.GetText(13334, TextTable.GetTextProxy), TextTable.GetText(48034, TextTable.GetTextProxy), 1.0, EntityCheck.IsPlayingAnimProxy)
            If notPlaying Then
                PedAnimator.PlayAnim(Target, TextTable.GetText(13334, TextTable.GetTextProxy), TextTable.GetText(48034, TextTable.GetTextProxy), 2.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.0928097349405289, True, "", -8.0, -1, False, PedAnimator.PlayAnimProxy)
                Return False
            End If
            EntityAnimator.SetAnimValue(Target, TextTable.GetText(13334, TextTable.GetTextProxy), TextTable.GetText(48034, TextTable.GetTextProxy), 0.0, EntityAnimator.TimeProxy)
            Return True
        End Function
        ''' <summary>
        ''' Works like RunAnimationStep on a second clip of the same dictionary text, and starts it
        ''' from a different value.
        ''' </summary>
        Friend Function PlayFallbackAnimation() As Boolean
            Dim notPlaying As Boolean = Not EntityCheck.IsPlayingAnim(Target, TextTable.GetText(13334, TextTable.GetTextProxy), TextTable.GetText(48094, TextTable.GetTextProxy), 1.0, EntityCheck.IsPlayingAnimProxy)
            If notPlaying Then
                PedAnimator.PlayAnim(Target, TextTable.GetText(13334, TextTable.GetTextProxy), TextTable.GetText(48094, TextTable.GetTextProxy), 2.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.202793335169554, True, "", -8.0, -1, False, PedAnimator.PlayAnimProxy)
                Return False
            End If
            EntityAnimator.SetAnimValue(Target, TextTable.GetText(13334, TextTable.GetTextProxy), TextTable.GetText(48094, TextTable.GetTextProxy), 0.0, EntityAnimator.TimeProxy)
            Return True
        End Function
        ''' <summary>
        ''' Works like the two methods above, but once the clip is playing it writes
        ''' 0.49213250875473 through SpeedProxy, the same value PlayAnim receives when it starts the
        ''' clip. It returns True whenever the clip is already playing.
        ''' </summary>
        Friend Function IsAnimationFinished() As Boolean
            Dim notPlaying As Boolean = Not EntityCheck.IsPlayingAnim(Target, TextTable.GetText(13256, TextTable.GetTextProxy), TextTable.GetText(51972, TextTable.GetTextProxy), 1.0, EntityCheck.IsPlayingAnimProxy)
            If notPlaying Then
                PedAnimator.PlayAnim(Target, TextTable.GetText(13256, TextTable.GetTextProxy), TextTable.GetText(51972, TextTable.GetTextProxy), 2.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.49213250875473, True, "", -8.0, -1, False, PedAnimator.PlayAnimProxy)
                Return False
            End If
            EntityAnimator.SetAnimValue(Target, TextTable.GetText(13256, TextTable.GetTextProxy), TextTable.GetText(51972, TextTable.GetTextProxy), 0.49213250875473, EntityAnimator.SpeedProxy)
            Return True
        End Function
        ''' <summary>
        ''' Stops each clip started by the three methods above with a 1.5 blend. A new clip added
        ''' there must also be stopped here.
        ''' </summary>
        Friend Sub ResetPedTasks()
            SpeechHelper.StopAnim(Target, TextTable.GetText(13334, TextTable.GetTextProxy), TextTable.GetText(48034, TextTable.GetTextProxy), 1.5, SpeechHelper.StopAnimProxy)
            SpeechHelper.StopAnim(Target, TextTable.GetText(13334, TextTable.GetTextProxy), TextTable.GetText(48094, TextTable.GetTextProxy), 1.5, SpeechHelper.StopAnimProxy)
            SpeechHelper.StopAnim(Target, TextTable.GetText(13256, TextTable.GetTextProxy), TextTable.GetText(51972, TextTable.GetTextProxy), 1.5, SpeechHelper.StopAnimProxy)
        End Sub
        Public Sub SetPosition(newPosition As Vector3)
            ' AndAlso short-circuits, so RandomChance.Roll is called only when IsActive is set. On
            ' a successful roll, newPosition is ignored and Position goes back to the stored base.
            Dim keep As Boolean = IsActive AndAlso RandomChance.Roll(200, RandomChance.RollProxy)
            If keep Then
                Position = BasePosition
            Else
                Position = newPosition
                ' Z is flattened before the value is stored as the new base. For example, (10, 5,
                ' 3) becomes (10, 5, 0) for both Position and BasePosition.
                Position.Z = 0F
                BasePosition = Position
            End If
        End Sub
        Friend Sub SpawnEffects()
            If Distance2 >= 200 Then
                CameraControl.Apply(Target, -1.0F, CameraControl.ApplyProxy)
            End If
            Dim moment As Date = ClockHelper.GetNow(ClockHelper.GetNowProxy)
            Dim elapsed As TimeSpan = TimeMath.Subtract(moment, EndTime, TimeMath.SubtractProxy)
            Dim ready As Boolean
            ' If 200 ms or more have passed since EndTime, effects are ready only when Level is 4.
            ' Within 200 ms, including when EndTime lies in the future, they are ready regardless.
            ' For example, EndTime 150 ms ago gives ready; EndTime 300 ms ago with Level 3 sends
            ' control to the teardown branch.
            If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsProxy) >= 200 Then
                ready = (Level = 4)
            Else
                ready = True
            End If
            If ready Then
                ' IsRunning is set before the 500 ms spacing check, so a throttled call still
                ' counts as running for the teardown branch.
                IsRunning = True
                moment = ClockHelper.GetNow(ClockHelper.GetNowProxy)
                elapsed = TimeMath.Subtract(moment, StartTime2, TimeMath.SubtractProxy)
                If Not (TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsProxy) > 500) Then
                    Return
                End If
                StartTime2 = ClockHelper.GetNow(ClockHelper.GetNowProxy)
                ' Scale grows with Distance2 up to a cap of 2. For Distance2 = 300, scale = 0.75
                ' and alpha = 0.1 + 0.05 × 0.625 = 0.13125. For Distance2 = 1000, scale = 2 and
                ' alpha = 0.1.
                Dim scale As Double = MathUtil.Min(2.0, 1.0 * (Distance2 / 400.0), MathUtil.MinProxy)
                Dim alpha As Double = 0.1 + 0.05 * (1.0 - scale / 2.0)
                ' Distance-scaled effects are added only when Distance2 is above 200, which makes
                ' scale greater than 0.5.
                If scale > 0.5 Then
                    [Handles].Add(EffectSpawner.StartOnBone(Target, 57005, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                    [Handles].Add(EffectSpawner.StartOnBone(Target, 18905, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                    [Handles].Add(EffectSpawner.StartOnBone(Target, 52301, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                    [Handles].Add(EffectSpawner.StartOnBone(Target, 14201, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                End If
                ' Every burst then adds four effects with a fixed scale of 0.15 and alpha of 0.2,
                ' plus three more when IsActive2 is off. A burst therefore adds 4, 7, 8 or 11
                ' handles.
                scale = 0.15
                alpha = 0.2
                [Handles].Add(EffectSpawner.StartOnBone(Target, 57005, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                [Handles].Add(EffectSpawner.StartOnBone(Target, 18905, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                [Handles].Add(EffectSpawner.StartOnBone(Target, 52301, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                [Handles].Add(EffectSpawner.StartOnBone(Target, 14201, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                If Not IsActive2 Then
                    [Handles].Add(EffectSpawner.StartOnBone(Target, 31086, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                    [Handles].Add(EffectSpawner.StartOnBone(Target, 45509, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                    [Handles].Add(EffectSpawner.StartOnBone(Target, 40269, TextTable.GetText(20560, TextTable.GetTextProxy), TextTable.GetText(12796, TextTable.GetTextProxy), New Vector3(0F, 0F, 0F), New Vector3(0F, 0F, 0F), 1.0 * scale * Intensity2, 1.0 * alpha, -1, Nothing, -1.0, -1.0, True, EffectSpawner.StartOnBoneProxy))
                End If
                ' The fade applies to every handle in Handles, including those from earlier
                ' bursts, because this method clears the list only in the teardown branch.
                For Each effectHandle As Integer In [Handles]
                    EffectFader.FadeOut(effectHandle, Target, 1000, -1.0, -1.0, True, EffectFader.FadeOutProxy)
                Next
                ' Intensity2 goes back to 1.0 after one burst, so any other value affects a single
                ' burst only.
                If Intensity2 <> 1.0 Then
                    Intensity2 = 1.0
                End If
            Else
                ' The IsRunning guard makes the teardown run once per change from ready to not
                ' ready.
                If IsRunning Then
                    IsRunning = False
                    moment = ClockHelper.GetNow(ClockHelper.GetNowProxy)
                    ' StartTime2 is moved one hour back, so the 500 ms check above passes on
                    ' the first call after the effects are ready again.
                    StartTime2 = TimerFactory.SubtractSpan(moment, New TimeSpan(1, 0, 0), TimerFactory.SubtractSpanProxy)
                    ' Each stored handle goes to PriorityHelper.Remove before the list is emptied,
                    ' so later fades do not touch removed handles.
                    If GetIntCount([Handles]) > 0 Then
                        For Each effectHandle As Integer In [Handles]
                            PriorityHelper.Remove(effectHandle, PriorityHelper.RemoveProxy)
                        Next
                        ClearInts([Handles])
                    End If
                End If
            End If
        End Sub
        Friend Function HasTimedOut(milliseconds As Integer) As Boolean
            ' For a positive window, the result is True while no more than that many milliseconds
            ' have passed since Deadline. For example, with a window of 500, a Deadline 300 ms ago
            ' gives True and one 700 ms ago gives False. A future Deadline gives a negative
            ' elapsed time and so also True.
            If milliseconds > 0 Then
                Dim moment As Date = ClockHelper.GetNow(ClockHelper.GetNowProxy)
                Dim elapsed As TimeSpan = TimeMath.Subtract(moment, Deadline, TimeMath.SubtractProxy)
                Return TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsProxy) <= milliseconds
            End If
            ' For a window of zero or less, the result is simply the IsActive2 flag.
            Return IsActive2
        End Function
    End Class
End Class
End Namespace
