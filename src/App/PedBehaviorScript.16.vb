' Holds small time-driven effect and interaction objects nested in the script. SavedTarget,
' RouteWaypoint, GroupSlot and SlotParticle each expose a logic step that reads elapsed wall-clock
' time and pushes positions or states into native helpers. Each step throws a looked-up message
' once its time window ends, or once the watched target stops passing its check. GroupSlot drives
' its SlotParticle children, which read the parent's start time, duration and owner.
' InteractionModes keeps toggle state plus tunable defaults, and starts or tears down an
' interaction when toggled.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        ''' <summary>
        ''' Reports whether ArchiveHandle has been assigned; it does not check anything else about
        ''' the handle.
        ''' </summary>
        Friend Function HasArchiveHandle() As Boolean
            Return ArchiveHandle IsNot Nothing
        End Function

        ''' <summary>
        ''' Unconditionally returns False, so callers never see the archive as locked.
        ''' </summary>
        Private Function IsArchiveLocked() As Boolean
            Return False
        End Function

        Friend Class SavedTarget
            Private _position As Vector3 = New Vector3()
            Private _velocity As Vector3 = New Vector3()
            Private _startTime As DateTime
            Private _effectHandle As Integer = 0

            Public Sub New(position As Vector3, velocity As Vector3)
                _position = position
                _velocity = velocity
                ' The effect handle is created once here, and logic and cleanup act on it
                ' afterwards; cleanup skips a zero handle.
                _effectHandle = ParticleStarter.Invoke(Game.Animation.EffectAnchor, HashLookup.GetText(50080, HashLookup.Source), HashLookup.GetText(50148, HashLookup.Source), VectorMath.Invoke(_position, VectorMath.Target), New Vector3(0.0F, 0.0F, 0.0F), 0.3, 0.11, False, -1, Nothing, -1.0, -1.0, True, ParticleStarter.Target)
                _startTime = DateTime.Now
            End Sub

            Public Sub logic()
                ' The lifetime grows with downward speed: Z = -2 gives 250 + 250 × 2 = 750 ms,
                ' while a zero or upward Z keeps 250 ms.
                Dim duration As Integer = 250
                If _velocity.Z < 0.0F Then
                    duration = CInt(duration + 250.0F * (System.Math.Abs(_velocity.Z) / 1.0F))
                End If
                Dim progress As Double = DateTime.Now.Subtract(_startTime).TotalMilliseconds / duration
                ' The step throws to end the effect once elapsed time reaches the lifetime.
                If progress >= 1.0 Then
                    Throw New Exception(HashLookup.GetText(26404, HashLookup.Source))
                End If
                ' A copy is taken so the stored velocity stays as given; the Z drop is recomputed
                ' from it on every call rather than building up. At progress 0.5, Z is lowered by
                ' 0.25.
                Dim velocity As Vector3 = _velocity
                velocity.Z = CSng(_velocity.Z - 0.5 * progress)
                _position += velocity * 0.0125F
                ParticleMover.Invoke(_effectHandle, VectorMath.Invoke(_position, VectorMath.Target), New Vector3(), ParticleMover.Target)
                ' Shake strength fades linearly and is floored at 0.02: progress 0.5 gives 0.15,
                ' and progress 0.95 would give 0.015, which the floor raises to 0.02.
                CameraShake.Invoke(_effectHandle, System.Math.Max(0.02, 0.3 * (1.0 - progress)), CameraShake.Target)
            End Sub

            Public Sub cleanup()
                If _effectHandle <> 0 Then
                    Delays.Invoke(_effectHandle, Delays.Target)
                End If
            End Sub
        End Class

        Friend Class RouteWaypoint
            Private _source As Game.Animation.EntityHolder
            Private _target As Game.Animation.EntityHolder
            Private _lastCheck As DateTime
            Private _targetPending As Boolean = True
            Private _sourcePending As Boolean = True

            Public Sub New(source As Game.Animation.EntityHolder, target As Game.Animation.EntityHolder)
                _source = source
                _target = target
                _lastCheck = DateTime.Now
            End Sub

            ''' <summary>
            ''' Checks run at most once per 100 ms, however often logic is called.
            ''' </summary>
            Public Sub logic()
                If DateTime.Now.Subtract(_lastCheck).TotalMilliseconds > 100.0 Then
                    _lastCheck = DateTime.Now
                    If EntityChecks.Invoke(_target.HeldEntity, EntityChecks.Target) Then
                        If ObjectChecks.Invoke(_target.HeldEntity, ObjectChecks.Target) Then
                            AnimationControl.Invoke(_target.HeldEntity, False, AnimationControl.Target)
                        End If
                        ' Each pending flag makes its fader call fire only on the first passing
                        ' check for that entity.
                        If _targetPending Then
                            _targetPending = False
                            EntityFader.Invoke(_target.HeldEntity, 10000, False, EntityFader.Target)
                        End If
                    ElseIf Not _targetPending Then
                        Throw New Exception(HashLookup.GetText(26404, HashLookup.Source))
                    End If
                    ' The source is handled only when it passes the first check and fails the
                    ' second. AnimationControl is then called with True on every throttled tick,
                    ' not just once.
                    If EntityChecks.Invoke(_source.HeldEntity, EntityChecks.Target) AndAlso Not ObjectChecks.Invoke(_source.HeldEntity, ObjectChecks.Target) Then
                        AnimationControl.Invoke(_source.HeldEntity, True, AnimationControl.Target)
                        If _sourcePending Then
                            _sourcePending = False
                            EntityFader.Invoke(_source.HeldEntity, 10000, False, EntityFader.Target)
                        End If
                    End If
                End If
            End Sub
        End Class

        Friend Class GroupSlot
            Private _owner As PedContext
            Private _extra As Object
            Private _startTime As DateTime
            Private _duration As Integer
            Private _particles As List(Of SlotParticle)

            Public Sub logic()
                ' With a zero duration and any elapsed time, progress is infinite and the step
                ' throws on its first call.
                Dim progress As Double = DateTime.Now.Subtract(_startTime).TotalMilliseconds / _duration
                For Each particle As SlotParticle In _particles
                    ' Exceptions from one particle, including its own end-of-life throw, are
                    ' swallowed, so the rest still update.
                    Try
                        EventHub.Invoke(particle, EventHub.UpdateTarget)
                    Catch ex As Exception
                    End Try
                Next
                ' The strict comparison lets the step run one more time at exactly progress 1.0.
                If progress > 1.0 Then
                    Throw New Exception(HashLookup.GetText(26404, HashLookup.Source))
                End If
            End Sub

            Friend Class SlotParticle
                Private _parent As GroupSlot
                Private _effectHandle As Integer
                Private _velocity As Vector3
                Private _position As Vector3
                Private _origin As Vector3

                Public Sub New(parent As GroupSlot, position As Vector3, heading As Short)
                    _parent = parent
                    _position = position
                    _origin = _position
                    ' Heading is spread by 15 times a Chance result, and vertical speed is an
                    ' independent Chance result scaled by 0.35.
                    _velocity = GeometryHelper.Invoke(heading + 15.0 * Chance.Invoke(ChannelHandle, Chance.Target), GeometryHelper.Target)
                    _velocity.Z = CSng(Chance.Invoke(ChannelHandle, Chance.Target) * 0.35)
                    ' The effect's lifetime is set to the parent's duration minus 50, and it is
                    ' tied to the parent owner's Target.
                    _effectHandle = ParticleStarter.Invoke(Game.Animation.EffectAnchor, HashLookup.GetText(50182, HashLookup.Source), HashLookup.GetText(20754, HashLookup.Source), VectorMath.Invoke(_position, VectorMath.Target), New Vector3(), 1.0, 1.0, False, _parent._duration - 50, _parent._owner.Target, -1.0, 1.0, True, ParticleStarter.Target)
                End Sub

                Public Sub logic()
                    ' Movement is per call, not per unit of time: velocity (1, 0, 0.35) moves
                    ' 0.075 in X and 0.02625 in Z each step.
                    _position += _velocity * 0.075F
                    ParticleMover.Invoke(_effectHandle, VectorMath.Invoke(_position, VectorMath.Target), New Vector3(), ParticleMover.Target)
                    ' Lifetime comes from the parent's start time and duration, so every particle
                    ' of a slot ends together.
                    If DateTime.Now.Subtract(_parent._startTime).TotalMilliseconds > _parent._duration Then
                        Throw New Exception(HashLookup.GetText(26404, HashLookup.Source))
                    End If
                End Sub
            End Class
        End Class

        Partial Friend Class InteractionModes
            Private _wasSeated As Boolean
            Private _startTime As DateTime
            Private _lastTime As DateTime
            Private _retryCount As Integer
            Private _handledPedIds As List(Of Integer)
            Public TimeoutSeconds As Integer
            Public cleanerCheck As Integer
            Public averageFractionTime As Integer
            Public KickEnabled As Boolean
            Private _records As List(Of InteractionController)

            Public Sub New()
                _wasSeated = False
                _retryCount = 0
                _handledPedIds = New List(Of Integer)
                ' Defaults: TimeoutSeconds is 5000, cleanerCheck is 50, averageFractionTime is
                ' 200, and kicking is enabled.
                TimeoutSeconds = 5000
                cleanerCheck = 50
                averageFractionTime = 200
                KickEnabled = True
                _records = New List(Of InteractionController)
            End Sub

            Public Sub toggle()
                _wasSeated = Not _wasSeated
                ' Turning off ragdolls the player using 500 and 500 and a rigid type, then makes
                ' two native calls with 0 and False.
                If Not _wasSeated Then
                    PedRagdoll.Invoke(GTA.Game.Player.Character, 500, 500, Game.Animation.TRagdollType.rigid, True, True, False, PedRagdoll.Target)
                    [Function].Call(CType(10299065303624326052UL, Hash), 0, False)
                    [Function].Call(CType(3658658653323582058UL, Hash), 0, False)
                Else
                    _startTime = DateTime.Now
                    _lastTime = DateTime.Now
                    ' EntityKeys is called twice here, once to store the retry count and once for
                    ' the start test. A start through EventHub happens only when that second
                    ' result is above zero.
                    _retryCount = EntityKeys.Invoke(GTA.Game.Player, EntityKeys.Target)
                    _handledPedIds.Clear()
                    If EntityKeys.Invoke(GTA.Game.Player, EntityKeys.Target) > 0 Then
                        EventHub.Invoke(Me, EventHub.StartTarget)
                    End If
                End If
            End Sub
        End Class
    End Class
End Namespace
