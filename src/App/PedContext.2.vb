Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript

        Partial Friend Class PedContext

            ' Fields used only in PBS.4, 33, 43 and 47.
            Public IsAirborne As Boolean
            Friend bel As New List(Of Integer)
            Friend bci As Vector3
            Friend beh As Double
            Friend bir As Double
            Friend bem As DateTime
            Friend bes As DateTime
            Friend bet As Boolean
            Friend bik As Boolean
            Private AimVector As Vector3
            Private ForcedAim As Vector3
            Private Impulse As Vector3
            Private Push As Vector3
            Private QueuedDirection As Vector3
            Private QueuedOffset As Vector3
            Private SmoothedOffset As Vector3
            Private ClimbFactor As Double
            Private DescentFactor As Double
            Private HeightFactor As Double
            Private LastHeading As Double
            Private PendingRate As Double
            Private Turn As Double
            Private TurnBoost As Double
            Private QueuedTime As DateTime
            Private SkipRotation As Boolean
            Private SkipVelocity As Boolean
            Private LastJumpTime As DateTime
            Private LastMoveCheckTime As DateTime
            Private LastResetTime As DateTime
            Private LastStrideTime As DateTime
            Private LastTurnTime As DateTime
            Private LastPosition As Vector3
            Private MaxForce As Double
            Private SpeedOverride As Double
            Private StepLimit As Double
            Private SwayAmount As Double
            Private AttachOffset As Vector3

            ' The steering request that the flight update (PBS.43) reads: it flies along
            ' QueuedDirection for 100 ms after QueuedTime and multiplies its turn gain by TurnBoost
            ' once; a forced request sets the velocity itself, so that tick's velocity step is
            ' skipped. Reached through PedEffects (MoveToPosition's TurnToward and the states).
            Friend Sub TurnToward(direction As Vector3, Optional force As Boolean = False, Optional speed As Double = 1.0)
                QueuedDirection = direction
                QueuedTime = Clock.Invoke(Clock.NowTarget)
                TurnBoost = speed
                If force Then
                    SkipVelocity = True
                End If
            End Sub

            ' Cleared by AttackState (PBS.89) once its ped is placed.
            Public IsSpawning As Boolean = True
            ' Read late-bound by OnTick's tracker loop (PBS.9): a spawned character's map blip is made once while pending.
            Public IsBlipPending As Boolean = True
            Public IsBlipSuppressed As Boolean
            Public IsPrimaryMarker As Boolean
            Public IsSecondaryMarker As Boolean

            ' The fighter's tracker (PBS.90) reads the context's jump to a point (its PedWatcher)
            ' under this name: whether a jump is under way, and the start of one near its victim.
            Friend ReadOnly Property Prop As Object
                Get
                    Return Watcher
                End Get
            End Property

            ' Read by the target finder (PBS.15).
            Partial Public Class AimTask
                Public ReadOnly Property IsHolding As Boolean
                    Get
                        Return HeldPed IsNot Nothing
                    End Get
                End Property
            End Class

            ' The base UpdateTarget that each override calls first (Holder12Slot18).
            Partial Public Class StateBase
                Friend Sub BaseUpdateTarget()
                    MyClass.UpdateTarget()
                End Sub
            End Class

        End Class
    End Class
End Namespace
