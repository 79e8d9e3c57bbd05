' Collects peds close to a point and applies timed effects, ragdolls, pushes, an optional
' explosion and particle bursts to them, while thinning and refreshing the archived context
' entries near that point. ApplySweep runs in fixed phases: gather targets from nearby peds and
' archived items, act on each target, adjust archived items, then emit the explosion and
' particles. _cachedProp is kept out of both target searches and is passed as the source of the
' effects and the explosion. The file also holds cleanup for a record, shared accessors for the
' current sweep, a timed marker grid around a bone, and a convoy member whose Release flags make
' Run stop its animation.
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedRecord

            ''' <summary>
            ''' The target list is not deduplicated, so a ped found both among nearby peds and among
            ''' archived items is processed twice in the action loop.
            ''' </summary>
            Public Sub ApplySweep(position As Vector3, withExplosion As Boolean, Optional strong As Boolean = False)
                Dim targets As List(Of Ped) = New List(Of Ped)
                ' Nearby candidates are searched within a radius of 1.1, slightly wider than the
                ' 1.0 distance used for archived items below.
                Dim nearbyPeds As Ped() = NearbyPedFinder.imk(position, 1.1F, NearbyPedFinder.imj)
                For i As Integer = 0 To nearbyPeds.Length - 1
                    Dim candidate As Ped = nearbyPeds(i)
                    Try
                        Dim include As Boolean
                        ' A ped is included only if it passes the iie check, is not _cachedProp,
                        ' and fails the iin check; any other case leaves include False.
                        If EntityChecks.iio(candidate, EntityChecks.iie) AndAlso Not EntityComparer.imp(candidate, CType(_cachedProp, Entity), EntityComparer.iml) Then
                            include = Not EntityChecks.iio(candidate, EntityChecks.iin)
                        Else
                            include = False
                        End If
                        If include Then
                            targets.Add(candidate)
                        End If
                    Catch ex As Exception
                        ' An exception is logged for that one candidate only, and the loop moves
                        ' on to the next ped.
                        ErrorLogger.iit(ex, ErrorLogger.iis)
                        Diagnostics2.iad(Diagnostics2.hzn)
                    End Try
                Next

                ' Archived targets use the same existence and _cachedProp tests, but distance must
                ' be strictly below 1.0, so an item exactly 1.0 away is skipped.
                For Each item As PedContext In ArchivedItems
                    Dim matches As Boolean
                    If EntityChecks.iio(CType(item.Target, Entity), EntityChecks.iie) AndAlso Not EntityComparer.imp(CType(item.Target, Entity), CType(_cachedProp, Entity), EntityComparer.iml) Then
                        matches = VectorDistance.iir(position, EntityPosition.iib(item.Target, EntityPosition.iht), VectorDistance.iip) < 1.0F
                    Else
                        matches = False
                    End If
                    If matches Then
                        targets.Add(CType(item.Target, Ped))
                    End If
                Next

                For Each target As Ped In targets
                    ' Existence is tested again because the gathering phases and the later native
                    ' calls can see a different entity state.
                    If EntityChecks.iio(target, EntityChecks.iie) Then
                        ' Normal sweeps pass MaxSpawnCount as the duration and strong sweeps pass
                        ' CooldownFrames.
                        Dim duration As Integer = MaxSpawnCount
                        If strong Then
                            duration = CooldownFrames
                        End If
                        th.jwn(target, duration, CType(_cachedProp, Ped), True, th.jwm)
                        Dim knockDown As Boolean
                        ' A target that fails the jee check is always knocked down; one that
                        ' passes is knocked down only on a strong sweep.
                        If Not ActionCheck.jev(target, ActionCheck.jee) Then
                            knockDown = True
                        Else
                            knockDown = strong
                        End If
                        If knockDown Then
                            ' The ragdoll call passes 1000 and 1000 as fixed values, whatever the
                            ' sweep strength.
                            PedRagdoll.jge(target, 1000, 1000, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.jgd)
                        End If
                        Drawer.kly(target, FloatMath.isf(Offset, 15.0F, FloatMath.ise), VectorFactory.imi(VectorFactory.imf), Drawer.klx)
                        ' Only strong sweeps add this second call on SKEL_ROOT with the value 300.
                        If strong Then
                            AttachmentFactory.khp(target, FloatMath.isf(VectorFactory.imi(VectorFactory.ilu), 15.0F, FloatMath.ise), 300, Bone.SKEL_ROOT, "", AttachmentFactory.kho)
                        End If
                    End If
                Next

                ' Unlike the first archived pass, this one does not exclude _cachedProp, so its
                ' own entry can be changed here when it lies within 1.0 of position.
                For Each item As PedContext In ArchivedItems
                    Dim inRange As Boolean
                    If EntityChecks.iio(CType(item.Target, Entity), EntityChecks.iie) Then
                        inRange = VectorDistance.iir(position, EntityPosition.iib(item.Target, EntityPosition.iht), VectorDistance.iip) < 1.0F
                    Else
                        inRange = False
                    End If
                    If inRange Then
                        ' Distance3 drops by MinBlendFactor and is clamped at zero, e.g. 0.3 minus
                        ' 0.5 gives -0.2, stored as 0.0; StartTime is reset only when a decrement
                        ' happened.
                        If MinBlendFactor > 0.0 Then
                            item.Distance3 -= MinBlendFactor
                            If item.Distance3 < 0.0 Then
                                item.Distance3 = 0.0
                            End If
                            item.StartTime = Clock.iat(Clock.ias)
                        End If
                        Dim playEffect As Boolean
                        If item.IsActive Then
                            ' The screen effect is considered only for active items, and then only
                            ' when the ibh call on TimerHandle returns non-zero.
                            playEffect = NativeInput.ibh(CStr(TimerHandle), "", False, NativeInput.ibg) <> 0
                        Else
                            playEffect = False
                        End If
                        If playEffect Then
                            ' Starts the named screen effect TimerHandle for 500 ms with looping
                            ' off.
                            NativeInvoker.jhd(Hash._START_SCREEN_EFFECT, New InputArgument() {oz.jkv(CStr(TimerHandle), oz.jku), ArgValues.jil(500, ArgValues.jik), AttachFlags.jkx(False, AttachFlags.jkw)}, NativeInvoker.jhc)
                        End If
                    End If
                Next

                If withExplosion Then
                    ' The explosion uses the Bullet type at the sweep position, with _cachedProp
                    ' passed as its owner.
                    nc.jad(position, Global.Game.Animation.TExplosionType.Bullet, 0.5, 0.5, True, True, CType(_cachedProp, Entity), nc.jac)
                End If

                ' All three bursts scale with MaxBlendFactor; for 2.0 the first two get 0.8 and
                ' 1.0 and the third gets 20.0 in its second size argument, with a 200 duration
                ' instead of 2000. Each burst is followed by a ParticleRenderer call with 50, 255,
                ' 50.
                If MaxBlendFactor > 0.0 Then
                    ya.klo(CType(Global.Game.Animation.EffectAnchor, Entity), HashLookup.iaj(50434, HashLookup.iag), HashLookup.iaj(12516, HashLookup.iag), VectorMath.iyt(position, VectorMath.iyp), New Vector3(0.0F, 0.0F, 0.0F), 0.4 * MaxBlendFactor, 1.0, False, 2000, ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), -1.0, -1.0, True, ya.kln)
                    ParticleRenderer.jfk(HandleFactory.jfi(HandleFactory.jfe), 50.0, 255.0, 50.0, ParticleRenderer.jfj)
                    ya.klo(CType(Global.Game.Animation.EffectAnchor, Entity), HashLookup.iaj(50458, HashLookup.iag), HashLookup.iaj(20754, HashLookup.iag), VectorMath.iyt(position, VectorMath.iyp), New Vector3(0.0F, 0.0F, 0.0F), 0.5 * MaxBlendFactor, 1.0, False, 2000, ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), -1.0, -1.0, True, ya.kln)
                    ParticleRenderer.jfk(HandleFactory.jfi(HandleFactory.jfe), 50.0, 255.0, 50.0, ParticleRenderer.jfj)
                    ya.klo(CType(Global.Game.Animation.EffectAnchor, Entity), HashLookup.iaj(50494, HashLookup.iag), HashLookup.iaj(50542, HashLookup.iag), VectorMath.iyt(position, VectorMath.iyp), New Vector3(0.0F, 0.0F, 0.0F), 0.0001, 10.0 * MaxBlendFactor, False, 200, ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), -1.0, -1.0, True, ya.kln)
                    ParticleRenderer.jfk(HandleFactory.jfi(HandleFactory.jfe), 50.0, 255.0, 50.0, ParticleRenderer.jfj)
                End If
            End Sub

            ''' <summary>
            ''' Cleanup runs only when the ye.klw result passes the iie check; PendingRequest is
            ''' saved into ObjectRecords before the animation is stopped, and any exception is
            ''' logged instead of rethrown.
            ''' </summary>
            Public Sub Remove()
                Try
                    If EntityChecks.iio(ye.klw(Me, ye.klv), EntityChecks.iie) Then
                        If PendingRequest IsNot Nothing Then
                            ObjectRecords.Add(CType(PendingRequest, Global.Game.Animation.EntityHolder))
                        End If
                        AnimationControl.irf(ye.klw(Me, ye.klv), False, AnimationControl.iqq)
                        qn.jpq(ye.klw(Me, ye.klv), CType(Global.Game.Animation.EffectAnchor, Entity), 0, qn.jpp)
                    End If
                Catch ex As Exception
                    ErrorLogger.iit(ex, ErrorLogger.iis)
                    Diagnostics2.iad(Diagnostics2.hzn)
                End Try
            End Sub

            ''' <summary>
            ''' _currentSweep is shared by all records, so these two functions report one sweep for
            ''' the whole script.
            ''' </summary>
            Friend Shared Function HasNoSweep() As Boolean
                Return _currentSweep Is Nothing
            End Function

            ''' <summary>
            ''' Returns Nothing when HasNoSweep is True, because converting Nothing to a class type
            ''' gives Nothing.
            ''' </summary>
            Friend Shared Function GetSweep() As PedRecord
                Return CType(_currentSweep, PedRecord)
            End Function

            ''' <summary>
            ''' These helpers take an untyped list and cast it, so passing a list of any other
            ''' element type throws InvalidCastException.
            ''' </summary>
            Friend Shared Function GetEntityCount(list As Object) As Integer
                Return CType(list, List(Of Global.Game.Animation.EntityHolder)).Count
            End Function

            Friend Shared Sub RemoveEntityAt(list As Object, index As Integer)
                CType(list, List(Of Global.Game.Animation.EntityHolder)).RemoveAt(index)
            End Sub

            Friend Shared Function GetPointCount(list As Object) As Integer
                Return CType(list, List(Of Vector3)).Count
            End Function

        End Class

        ''' <summary>
        ''' Draws a shrinking grid of markers around a bone of _targetPed until its time runs out.
        ''' </summary>
        Friend Class LightPulse

            Private _targetPed As Object

            Private _startTime As DateTime

            Public Sub DrawPulse()
                Dim now As DateTime = Clock.iat(Clock.ias)
                Dim elapsed As TimeSpan = TimeMath.iav(now, _startTime, TimeMath.iau)
                ' Progress is the TimeSpanMath value divided by 10000; e.g. 2500 gives 0.25,
                ' becomes 0.75 after inversion, and the markers get 1500. At 1.0 or more DrawPulse
                ' throws, so the caller must catch that to end the pulse.
                Dim progress As Double = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) / 10000.0
                If progress >= 1.0 Then
                    Throw New Exception(HashLookup.iaj(26404, HashLookup.iag))
                End If
                Dim boneOffset As Vector3 = xe.kix(CType(_targetPed, Entity), sb.jte(CType(_targetPed, Entity), HashLookup.iaj(50564, HashLookup.iag), sb.jtd), xe.kiw)
                Dim center As Vector3 = BoneOps.isi(_targetPed, boneOffset, BoneOps.ish)
                ' Inverting makes the last marker argument fall from 2000 toward 0 as time passes.
                progress = 1.0 - progress
                Dim offsetX As Double = 0.0
                ' Do...Loop Until tests after the body, so each level runs at least once; X takes
                ' only 0 and -0.05, while Y and Z step by 0.05 from -0.1 toward 0.1.
                Do
                    Dim offsetY As Double = -0.1
                    Do
                        Dim offsetZ As Double = -0.1
                        Do
                            ' Each marker lies at the bone-relative center plus the grid offset,
                            ' in color 255, 55, 0 with size 0.085.
                            nt.jfo(BoneOps.isi(_targetPed, VectorOps.isl(center, New Vector3(CSng(offsetX), CSng(offsetY), CSng(offsetZ)), VectorOps.isj), BoneOps.isg), yg.kma(255, 55, 0, yg.klz), 0.085F, CSng(2000.0 * progress), nt.jfn)
                            offsetZ += 0.05
                        Loop Until offsetZ > 0.1
                        offsetY += 0.05
                    Loop Until offsetY > 0.1
                    offsetX += -0.05
                Loop Until offsetX < -0.05
            End Sub

        End Class

        Partial Friend Class ConvoyMember

            Private _attacker As Object

            Public Ped As Object

            Private _records As List(Of PedRecord2)

            Private _pedSpeed As Double

            Private _hasPendingHit As Boolean

            Private _isEngaged As Boolean

            Private _isSafe As Boolean

            Private _lastChecked As DateTime

            Private _wasHit As Boolean

            Private _lastPosition As Vector3

            Private _healthLimit As Integer

            Private _isCalm As Boolean

            Private _hasCover As Boolean

            Private _shouldStop As Boolean

            Private _cooldownEnd As DateTime

            Private _isLocked As Boolean

            Private _lastSeen As DateTime

            Private _fadeStart As DateTime

            Private _fadeEnd As DateTime

            Private _isFinished As Boolean

            Private Shared _activeSession As Object

            Public Sub Run()
                ' _shouldStop is never cleared in the code shown, so after Release every later Run
                ' repeats the stop call while the ped still passes the iie check.
                If _shouldStop Then
                    Try
                        If EntityChecks.iio(CType(Ped, Entity), EntityChecks.iie) Then
                            AnimationPlayer2.jea(Ped, AnimationPlayer2.jdt)
                        End If
                    Catch ex As Exception
                        ErrorLogger.iit(ex, ErrorLogger.iis)
                        Diagnostics2.iad(Diagnostics2.hzn)
                    End Try
                End If
            End Sub

            ''' <summary>
            ''' Lets the victim go: the next tick ends this member, and Run then stops its pose.
            ''' </summary>
            Public Sub Release()
                _shouldStop = True
                _isFinished = True
            End Sub

        End Class

    End Class
End Namespace
