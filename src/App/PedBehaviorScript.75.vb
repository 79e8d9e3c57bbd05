' Drives two level-based states of a ped's behavior, where each state's Level is 0 when idle and
' positive once engaged, and the query methods read nothing but Level.
' ActivePedState.AcquireTarget takes the target from the owning PedContext, decides whether it can
' be reached, and raises Level to 1 with a destination and fresh timestamps. Restart flags aiming
' only while Level is between 1 and 3. ApproachPedTask.Halt drops Level back to 0, may release the
' held entity, restores movement defaults and recomputes ClimbRate on the context.
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Friend Class ApproachPedTask
                Inherits StateBase

                ''' <summary>
                ''' Holder30.lta runs on every call, even when the task is already idle; the reset
                ''' below runs only when Level was positive, so a repeated Halt does no further
                ''' work.
                ''' </summary>
                Public Overrides Sub Halt(force As Boolean)
                    Holder30.lta(Me, force, Holder30.Holder30Slot02)
                    Dim wasActive As Boolean = Level > 0
                    If Not wasActive Then Return

                    Level = 0
                    ' The held entity is released only when aiming was flagged and it also passes
                    ' the EntityChecker test.
                    Dim releaseHeld As Boolean = _isAiming AndAlso EntityChecker.iio(CType(HeldEntity, Entity), EntityChecker.iie)
                    If releaseHeld Then
                        EntityCleanup.jjg(HeldEntity, EntityCleanup.jjc)
                    End If

                    Holder27.lsf(Context, Holder27.Holder27Slot09)
                    ' Speed, Radius and Height go back to 0, 1 and 1, so the next engagement
                    ' starts from the same baseline.
                    Speed = 0
                    Radius = 1
                    Height = 1
                    _isFleeing = False
                    Holder12.lqh(Context, Holder12.Holder12Slot07)
                    Holder27.lsf(Context, Holder27.Holder27Slot01)
                    SpeechHelper.izt(CType(_target, Ped), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(97430, TextTable.iag), 1.5, SpeechHelper.izs)
                    SpeechHelper.izt(CType(_target, Ped), TextTable.iaj(13486, TextTable.iag), TextTable.iaj(52344, TextTable.iag), 1.5, SpeechHelper.izs)

                    Dim targetPos As Vector3 = PositionReader.iib(_target, PositionReader.ihv)
                    ' ClimbRate is recomputed from the target position on every Halt that got past
                    ' the Level check.
                    CType(Context, PedContext).ClimbRate = VectorDistance2.jqe(targetPos, VectorDistance2.jqd)
                End Sub
            End Class

            Partial Friend Class ActivePedState
                Inherits StateBase

                Private _startTime As DateTime
                Private _lastCheckTime As DateTime
                Private _target As Object
                Private _isActive As Boolean = False
                Private _isAiming As Boolean = False
                Public TargetPosition As Vector3 = New Vector3()
                Private _aimOffset As Vector3 = New Vector3()
                Private _lastPosition As Vector3 = New Vector3()
                Private _aimOffset2 As Vector3 = New Vector3()
                ''' <summary>
                ''' The private weight starts at 0 and is zeroed again on each engagement, while the
                ''' public BlendWeight defaults to 1 and is not touched here.
                ''' </summary>
                Private _blendWeight As Double = 0
                Private _isArmed As Boolean = False
                Private _isEvading As Boolean = True
                Public MinRange As Double = 0
                Public MaxRange As Double = 1
                Public BlendWeight As Double = 1

                Public Sub New(ByVal owner As PedContext, Optional priority As Integer = -1, Optional first As Boolean = False)
                    MyBase.New(owner, priority)
                    Diagnostics2.iad(Diagnostics2.hzj)
                    Diagnostics2.iad(Diagnostics2.hzk)
                    ' The first flag only seeds _isActive, and Level is left as the base
                    ' constructor set it.
                    _isActive = first
                End Sub

                ''' <summary>
                ''' True exactly when Level is 0, so for any non-negative Level it is the opposite
                ''' of IsBlocked2.
                ''' </summary>
                Public Overrides Function IsOverdue() As Boolean
                    Return Level = 0
                End Function

                ''' <summary>
                ''' Level 1 counts as engaged but not yet running, and only 2 and above count as
                ''' running.
                ''' </summary>
                Public Overrides Function IsRunning() As Boolean
                    Return Level > 1
                End Function

                Public Overrides Sub AcquireTarget(ByRef target As Entity, Optional position As Vector3 = Nothing, Optional resetTask As Boolean = True)
                    _target = CType(Context, PedContext).Target
                    ' IsArmed is cleared before any early return, so even a rejected target leaves
                    ' it False.
                    IsArmed = False
                    zf.krn(Me, target, position, resetTask, zf.krl)

                    ' A target that fails either check gets the forced Holder30.lta call, and
                    ' HeldEntity keeps its previous value.
                    Dim cannotEngage As Boolean = PedQuery.jpn(_target, PedQuery.jou) OrElse Not ActionCheck.jev(_target, ActionCheck.jee)
                    If cannotEngage Then
                        Holder30.lta(Me, True, Holder30.Holder30Slot04)
                        Return
                    End If

                    HeldEntity = target
                    ' When already engaged at any nonzero Level, the call only replaces
                    ' HeldEntity.
                    If Level <> 0 Then Return

                    Dim targetPos As Vector3 = VectorMath.iyt(PositionReader.iib(_target, PositionReader.iht), VectorMath.iyq)
                    Dim canReach As Boolean
                    ' The checks run in order: a target passing EntityChecker is unreachable, an
                    ' IsActive2 context makes it reachable, and otherwise the ray cast decides.
                    If EntityChecker.iio(target, EntityChecker.iie) Then
                        canReach = False
                    ElseIf CType(Context, PedContext).IsActive2 Then
                        canReach = True
                    Else
                        canReach = RayCaster.kch(CType(_target, Entity), 2.0, IntersectOptions.Everything, 0.5, False, RayCaster.kcg)
                    End If

                    ' If the target is reachable and the vertical value exceeds 10, for example
                    ' 12, the method returns with Level still 0, so the target is not engaged.
                    If canReach AndAlso MathUtil3.jwt(targetPos.Z - PositionReader.iib(_target, PositionReader.iht).Z, MathUtil3.jws) > 10.0F Then Return

                    Level = 1
                    Destination = VectorOps.isl(PositionReader.iib(_target, PositionReader.iht), FloatMath.isf(CType(Context, PedContext).Destination, 5.0F, FloatMath.ise), VectorOps.isj)

                    Dim sameLevel As Boolean = Not EntityChecker.iio(CType(HeldEntity, Entity), EntityChecker.iie) AndAlso MathUtil3.jwt(targetPos.Z - PositionReader.iib(_target, PositionReader.iht).Z, MathUtil3.jws) < 10.0F
                    ' Example: a vertical value of 7 with a held entity failing the check rebuilds
                    ' Destination from targetPos and lifts Z by 0.5, so 12 becomes 12.5. A value
                    ' of exactly 10 meets neither threshold and keeps the default destination.
                    If sameLevel Then
                        Destination = VectorOps.isl(targetPos, FloatMath.isf(CType(Context, PedContext).Destination, 5.0F, FloatMath.ise), VectorOps.isj)
                        Destination.Z = CSng(targetPos.Z + 0.5)
                    End If

                    _aimOffset = New Vector3()
                    _aimOffset2 = New Vector3()
                    wt.khg(CType(_target, Ped), 2.0, wt.khe)
                    _blendWeight = 0
                    _isEvading = True
                    ' Both timestamps are set together at engagement, so later elapsed-time checks
                    ' count from this moment.
                    _startTime = ClockHelper.iat(ClockHelper.ias)
                    _lastCheckTime = ClockHelper.iat(ClockHelper.ias)
                End Sub

                Public Overrides Sub Restart(target As Entity, Optional position As Vector3 = Nothing)
                    ' Level 0 and Level 4 and above are ignored. For levels 1 to 3, Restart flags
                    ' aiming, clears ActionIds and zeroes TargetPosition.
                    Dim inRange As Boolean = Level > 0 AndAlso Level < 4
                    If inRange Then
                        _isAiming = True
                        ClearIntList(ActionIds)
                        TargetPosition = New Vector3()
                    End If
                End Sub

                ''' <summary>
                ''' Uses the same test as being engaged, so it is true for any positive Level,
                ''' including 1.
                ''' </summary>
                Public Function IsBlocked2() As Boolean
                    Return Level > 0
                End Function
            End Class

        End Class

    End Class
End Namespace
