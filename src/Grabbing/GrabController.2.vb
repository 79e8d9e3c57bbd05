' Sets up one GrabController and picks its target. The constructor fills in defaults for approach,
' hold, throw and release push. RefreshTargetState runs a chain of guard checks on a candidate
' entity and, only if all pass, resets the per-target fields and stores it as Target.
' ResetDefaults reads that Target to choose an animation clip, Duration, BaseOffset and Mode.
' MoveTo and ApplyForce pass movement on to PositionMover and MoveRelay, and the two small queries
' report stage readiness and remaining charges.
Imports GTA
Imports GTA.Math

Namespace Grabbing
    Partial Public Class GrabController

        ''' <summary>
        ''' The controller of one ped (the Anchor) that grabs, carries and throws. It starts with no
        ''' target; the grab, carry and throw settings get their defaults here.
        ''' </summary>
        Public Sub New(ByVal anchor As Object)
            Me.Anchor = anchor
            ' While the Anchor is the player's character, UpdateState follows the player's ped.
            _isLinked = EntityComparer.imp(DirectCast(anchor, Entity), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityComparer.iml)
            ' Actor and Handle are both built from Me, so they are created only after Anchor and
            ' _isLinked hold their values.
            Actor = New GrabAnimator(Me)
            Handle = New GrabController2(Me)
            Props = New List(Of Prop)
            SeenHandles = New List(Of Integer)
            HandledPeds = New List(Of Integer)
            ' DirectCast needs ModelName to hold a String or Nothing here; any other type throws
            ' InvalidCastException.
            _primaryModel = New Model(DirectCast(ModelName, String))
            AnimDict = ""
            AnimName = ""
            AnimClipDict = ""
            AnimClip = ""
            AnimDict2 = ""
            AnimName2 = ""
            AnimName3 = ""
            AnimDictionary = ""
            ClipName = ""
            Group = ""
            IdleAnimDict = ""
            Handler = ""
            Callback = ""
            RunAnimName = ""
            Listener = ""
            Context = ""
            CurrentAnimDict = ""
            ' Approach: the speed factor starts at Radius and climbs by MaxDistance a tick up to
            ' Height; the grab starts within Weight, and stage 0 gives up after Index2 ms.
            Radius = 5.0
            Height = 25.0
            MaxDistance = 1.0
            Weight = 1.5
            Index2 = 5000
            Threshold = 5.0
            SpawnDelay = 1.0
            DelayTime = 1.0
            BlendRatio = 1.0
            ' Hold: the target ped is held by the neck in the right hand.
            GrabBone = Bone.SKEL_R_Hand
            CurrentBone = Bone.SKEL_Neck_1
            ' Bone is an enum value, so HitBone keeps the neck even if CurrentBone is changed
            ' later.
            HitBone = CurrentBone
            BasePosition2 = New Vector3(0.12F, 0.03F, -0.02F)
            IsFrozen2 = True
            IsInterruptible = True
            CanAttack = True
            ' Throw: force factors for peds (Speed) and other entities (Pitch), no delay override.
            Speed = 1.0
            Pitch = 1.0
            Scale = 1.0
            Intensity = 1.0
            Distance = 1.0
            KillCount = -1
            CachedMaxIndex = -1
            DensityScale = 1.0
            ' Limit starts at 200, the same value as MoveTo's default timeout, which MoveTo writes
            ' into Limit when it moves to a position.
            Limit = 200
            ' Release push: the local offsets the three release clips push towards, at full scale.
            AimPoint2 = New Vector3(0.0F, 1.0F, 0.5F)
            LateralImpulse = New Vector3(0.5F, 1.0F, 0.5F)
            BaseImpulse = New Vector3(0.0F, 1.0F, 0.25F)
            Energy = 1.0
            DampingA = 1.0
            DampingB = 1.0
            Aggression = 1.0
        End Sub

        ''' <summary>
        ''' Every early Return leaves Target and the stage fields unchanged. IsBusy is cleared first
        ''' and set again only on the restart path. IsActive becomes True only on the ignored path
        ''' and False once a target is accepted.
        ''' </summary>
        Public Sub RefreshTargetState(targetEntity As Entity, Optional keepInterrupted As Boolean = False, Optional skipRayCheck As Boolean = False, Optional checkAction As Boolean = True, Optional restart As Boolean = False)
            IsBusy = False
            ' On restart, AlertSystem.ken is called with False when Handle passes PedQuery.jpk. A
            ' target failing the iig check then ends the call with IsBusy still False.
            If restart Then
                If PedQuery.jpn(Handle, PedQuery.jpk) Then
                    AlertSystem.ken(Handle, False, AlertSystem.kdv)
                End If
                If Not EntityChecks.iio(targetEntity, EntityChecks.iig) Then Return
                IsBusy = True
            End If
            ' IsStageReady applies the same iie check to Target, so a target refused here would
            ' also fail that query.
            If Not EntityChecks.iio(targetEntity, EntityChecks.iie) Then Return

            Dim ignored As Boolean = False
            If EntityChecks.iio(targetEntity, EntityChecks.iih) AndAlso Not ObjectChecks.iov(targetEntity, ObjectChecks.iom) Then
                ignored = PedQuery.jpn(targetEntity, PedQuery.jov)
            End If
            ' An ignored target returns before Target is replaced or any counter is reset.
            If ignored Then
                IsActive = True
                Return
            End If

            Dim blocked As Boolean = False
            ' The block applies only when skipRayCheck is False, the ray test holds, the target
            ' passes iig, and as a Ped it fails PedQuery.jou.
            If Not skipRayCheck AndAlso RayCaster.kch(targetEntity, 1.0, IntersectOptions.Everything, 0.5, False, RayCaster.kcg) AndAlso EntityChecks.iio(targetEntity, EntityChecks.iig) Then
                blocked = Not PedQuery.jpn(DirectCast(targetEntity, Ped), PedQuery.jou)
            End If
            If blocked Then Return

            If Not PedQuery.jpn(Me, PedQuery.jpj) Then Return

            ' checkAction matters only here: passing False lets an iig target through even when
            ' ActionCheck.jed holds for it.
            If EntityChecks.iio(targetEntity, EntityChecks.iig) AndAlso ActionCheck.jev(targetEntity, ActionCheck.jed) AndAlso checkAction Then Return

            If EntityChecks.iio(targetEntity, EntityChecks.iii) AndAlso PropListOps.kgv(Props, EntityKeys.jcr(targetEntity, EntityKeys.jbx), PropListOps.kgu) Then Return

            Dim stale As Boolean = False
            ' While IsLocked, the staleness test is skipped. Otherwise, if the TimeSpanMath.iay
            ' value of the time since LastUpdate is, say, 250, stale is True and an iil target is
            ' refused; a value of 150 lets it through.
            If Not IsLocked Then
                Dim currentTime As Date = Clock.iat(Clock.ias)
                Dim elapsed As TimeSpan = TimeMath.iav(currentTime, LastUpdate, TimeMath.iau)
                stale = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 200.0
            End If
            If stale AndAlso EntityChecks.iio(targetEntity, EntityChecks.iil) Then Return

            ' From here the target is accepted, and stage counters and flags go back to their
            ' starting values.
            Index = 0
            IsAlerted = False
            ' keepInterrupted survives only for a target that fails iig or passes ActionCheck.jee;
            ' otherwise Interrupted is cleared.
            Interrupted = keepInterrupted
            If Interrupted AndAlso EntityChecks.iio(targetEntity, EntityChecks.iig) AndAlso Not ActionCheck.jev(targetEntity, ActionCheck.jee) Then
                Interrupted = False
            End If
            Radius2 = 5.0
            Target = targetEntity
            IsNear = False
            ' IsNear is set only for iig targets: the difference between target and Anchor head Z,
            ' after MathUtil3.jwt, must come out under 0.25. A value of 0.15 sets it; 0.3 leaves
            ' it False.
            If EntityChecks.iio(DirectCast(Target, Entity), EntityChecks.iig) Then
                Dim headPosition As Vector3 = BoneReader.jmi(DirectCast(Target, Ped), Bone.SKEL_Head, BoneReader.jmh)
                IsNear = MathUtil3.jwt(headPosition.Z - BoneReader.jmi(Anchor, Bone.SKEL_Head, BoneReader.jmh).Z, MathUtil3.jws) < 0.25
            End If
            ActiveIndex = 0
            ' Deadline is read before the setup call and StartTime after it, so StartTime is never
            ' the earlier reading.
            Deadline = Clock.iat(Clock.ias)
            IsActive = False
            ' AimPoint combines the target position with a vector built from the target and Anchor
            ' positions, scaled by 0.5.
            AimPoint = VectorOps.isl(EntityPosition.iib(Target, EntityPosition.iht), FloatMath.isf(VectorMath.iyt(VectorOps.isl(EntityPosition.iib(Target, EntityPosition.iht), EntityPosition.iib(Anchor, EntityPosition.iht), VectorOps.isk), VectorMath.iyo), 0.5F, FloatMath.ise), VectorOps.isj)
            HasStarted = False
            IsHostile = False
            ' This runs after Target and the reset fields are in place; ResetDefaults calls the
            ' same helper with the kgb selector.
            ControllerSetup.kgo(Me, ControllerSetup.kga)
            Level = Radius
            IsRagdoll = False
            StartTime = Clock.iat(Clock.ias)
        End Sub

        ''' <summary>
        ''' Chooses clip, Duration, BaseOffset and Mode in three tiers: targets passing iig, targets
        ''' whose model passes any of three ModelFilter tests, and all others. The others split on
        ''' Velocity and the flags. The four flags are cleared first, so only the chosen branch sets
        ''' them.
        ''' </summary>
        Friend Sub ResetDefaults()
            IsLooping = False
            Armed = False
            IsHidden = False
            HasWeapon = False
            IsDead = False
            ControllerSetup.kgo(Me, ControllerSetup.kgb)
            Dim model As Model = ModelLoader2.ivv(Target, ModelLoader2.ivt)
            ' Velocity comes from ModelSize.jqx on the Target's model. Its VectorDistance2.jqe
            ' value is later compared with 2 and 5.3.
            Velocity = ModelSize.jqx(model, ModelSize.jqw)

            If EntityChecks.iio(DirectCast(Target, Entity), EntityChecks.iig) Then
                AnimClipDict = HashLookup.iaj(15470, HashLookup.iag)
                AnimClip = HashLookup.iaj(47600, HashLookup.iag)
                Duration = 0.1233
                BaseOffset = New Vector3()
                IsLooping = True
                Mode = 255
            Else
                If EntityChecks.iio(DirectCast(Target, Entity), EntityChecks.iii) Then
                    ' For iii targets, a jqe value of 2.5 sets IsDead and clears HasWeapon, while
                    ' 1.5 does the reverse, so the two flags are never both True.
                    IsDead = VectorDistance2.jqe(Velocity, VectorDistance2.jqd) > 2.0F
                    HasWeapon = Not IsDead
                End If

                Dim smallModel As Boolean
                ' The model is read again before each filter, and the first match of the three
                ' settles smallModel.
                model = ModelLoader2.ivv(Target, ModelLoader2.ivt)
                If ModelFilter.jgr(model, ModelFilter.jgk) Then
                    smallModel = True
                Else
                    model = ModelLoader2.ivv(Target, ModelLoader2.ivt)
                    If ModelFilter.jgr(model, ModelFilter.jgj) Then
                        smallModel = True
                    Else
                        model = ModelLoader2.ivv(Target, ModelLoader2.ivt)
                        smallModel = ModelFilter.jgr(model, ModelFilter.jgl)
                    End If
                End If

                If smallModel Then
                    AnimClipDict = HashLookup.iaj(15470, HashLookup.iag)
                    AnimClip = HashLookup.iaj(47600, HashLookup.iag)
                    Duration = 0.129
                    AnimClipDict = ""
                    BaseOffset = New Vector3()
                    Armed = True
                    Mode = 255
                Else
                    Dim useAlternate As Boolean
                    ' IsFrozen2, True by default, decides the alternate clip for iih targets with
                    ' jqe under 5.3 (for example 4.0) and for HasWeapon targets. All others take
                    ' the plain clip.
                    If EntityChecks.iio(DirectCast(Target, Entity), EntityChecks.iih) AndAlso Not (VectorDistance2.jqe(Velocity, VectorDistance2.jqd) >= 5.3) Then
                        useAlternate = IsFrozen2
                    ElseIf HasWeapon AndAlso Not IsDead Then
                        useAlternate = IsFrozen2
                    Else
                        useAlternate = False
                    End If

                    If useAlternate Then
                        AnimClipDict = HashLookup.iaj(15470, HashLookup.iag)
                        AnimClip = HashLookup.iaj(47600, HashLookup.iag)
                        Duration = 0.164
                        ' BaseOffset adds three VectorFactory vectors, two of them scaled by 0.5
                        ' and 0.9.
                        BaseOffset = VectorOps.isl(VectorOps.isl(FloatMath.isf(VectorFactory.imi(VectorFactory.imd), 0.5F, FloatMath.ise), VectorFactory.imi(VectorFactory.ime), VectorOps.isj), FloatMath.isf(VectorFactory.imi(VectorFactory.ils), 0.9F, FloatMath.ise), VectorOps.isj)
                        ' CByte rounds Attempts and throws OverflowException when it is outside 0
                        ' to 255.
                        Mode = CByte(Attempts)
                        IsHidden = True
                    Else
                        AnimClipDict = HashLookup.iaj(15470, HashLookup.iag)
                        AnimClip = HashLookup.iaj(47600, HashLookup.iag)
                        Duration = 0.524
                        BaseOffset = New Vector3()
                        Mode = CByte(Attempts)
                    End If
                End If
            End If

            ' Whichever branch ran, Mode becomes 255 when the Anchor fails the same comparison the
            ' constructor uses for _isLinked.
            If Not EntityComparer.imp(DirectCast(Anchor, Entity), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityComparer.iml) Then
                Mode = 255
            End If
        End Sub

        Public Function IsStageReady() As Boolean
            ' True only for ActiveIndex 0 to 3 with a Target passing iie. RefreshTargetState
            ' resets ActiveIndex to 0, which meets the first part.
            Return ActiveIndex > -1 AndAlso ActiveIndex < 4 AndAlso EntityChecks.iio(DirectCast(Target, Entity), EntityChecks.iie)
        End Function

        Public Function HasCharges() As Boolean
            ' Zero or negative Charges both count as none.
            Return Charges > 0
        End Function

        ''' <summary>
        ''' Nothing goes in as the entity, and unlike MoveTo, Limit and Destination are left
        ''' untouched.
        ''' </summary>
        Public Sub ApplyForce(position As Vector3, speed As Double, Optional running As Boolean = False, Optional precise As Boolean = False)
            ' This forwards the given position and a fixed 200 to MoveRelay.
            MoveRelay.kgy(Me, Nothing, speed, running, precise, 200, position, MoveRelay.kgw)
        End Sub

        ''' <summary>
        ''' The point path is taken when targetEntity is the current Target or fails iie.
        ''' targetEntity is then dropped and timeout goes into Limit.
        ''' </summary>
        Public Sub MoveTo(targetEntity As Entity, speed As Double, running As Boolean, Optional precise As Boolean = False, Optional timeout As Integer = 200, Optional position As Vector3 = Nothing)
            If EntityComparer.imp(targetEntity, DirectCast(Target, Entity), EntityComparer.iml) OrElse Not EntityChecks.iio(targetEntity, EntityChecks.iie) Then
                targetEntity = Nothing
                Limit = timeout
                Destination = position
                ' A zero Destination, which includes the default position, means no point was
                ' given. The Anchor's position is then offset along its heading, or, for a
                ' player-matching Anchor, a random vector scaled by 50 is added to a VectorFactory
                ' vector.
                If VectorCompare.jfr(Destination, New Vector3(), VectorCompare.jfq) Then
                    Destination = VectorOps.isl(EntityPosition.iib(Anchor, EntityPosition.iht), GeometryHelper.jih(HeadingGetter.jgx(Anchor, HeadingGetter.jgt), GeometryHelper.jif), VectorOps.isj)
                    If EntityComparer.imp(DirectCast(Anchor, Entity), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityComparer.iml) Then
                        Destination = VectorOps.isl(VectorFactory.imi(VectorFactory.ilw), FloatMath.isf(RandomVector.ixk(False, False, RandomVector.ixj), 50.0F, FloatMath.ise), VectorOps.isj)
                    End If
                End If
                PositionMover.khb(Me, Destination, speed, running, precise, PositionMover.kgz)
            Else
                ' Otherwise EffectPlayer.jsk runs first with Target, Anchor and 2000. The other
                ' entity becomes Owner, and the goal is the point BoneRelay.khd gives for it.
                EffectPlayer.jsk(DirectCast(Target, Entity), DirectCast(Anchor, Entity), 2000, EffectPlayer.jsj)
                Owner = targetEntity
                PositionMover.khb(Me, BoneRelay.khd(Me, targetEntity, BoneRelay.khc), speed, running, precise, PositionMover.kgz)
            End If
        End Sub

        Friend Function GetBonePosition(targetEntity As Entity) As Vector3
            ' Starts from the BoneOps.isg result with a zero offset; for iig targets the SKEL_ROOT
            ' bone position replaces it.
            Dim position As Vector3 = BoneOps.isi(targetEntity, New Vector3(), BoneOps.isg)
            If EntityChecks.iio(targetEntity, EntityChecks.iig) Then
                position = BoneReader.jmi(DirectCast(targetEntity, Ped), Bone.SKEL_ROOT, BoneReader.jmh)
            End If
            Return position
        End Function
    End Class
End Namespace
