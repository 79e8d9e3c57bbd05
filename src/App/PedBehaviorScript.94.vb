Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script


    ''' <summary>
    ''' Per-ped settings holder. Every field is public and holds its type default (0, False, Nothing
    ''' or a zero Vector3) until something assigns it.
    ''' </summary>
    Friend Class PedSettings


        Public Owner As Object

        Public FlightMode As Integer
        Public FlightPhase As Integer

        Public Altitude, AltitudeTarget As Double

        Public Speed As Double
        Public SpeedTarget As Double

        Public ComboStep As Integer
        Public ComboCount As Integer
        Public HitCount As Integer
        Public Damage As Double


        Public IsGrounded As Boolean

        Public Stamina As Double
        Public IsBoosting As Boolean

        Public BoostTimer As Double
        Public CooldownTimer As Double
        Public PitchAngle As Double

        Public YawAngle As Double
        Public RollAngle As Double

        Public PitchRate As Double
        Public YawRate As Double
        Public RollRate As Double
        Public ClimbRate As Double
        Public GlideRate As Double

        Public LockedTargetId As Integer

        Public Tier As Short
        Public Level As Short

        Public IsFlying As Boolean

        Public IsLanding As Boolean

        Public WindResistance As Double
        Public GravityScale As Double

        Public ThrustDirection As Vector3

        Public HeadingVector As Vector3
        Public Velocity As Vector3

        Public AimPoint As Vector3

        Public Heading As Double
        Public Drift As Double
        Public ForwardSpeed As Double

        Public LateralSpeed As Double
        Public VerticalSpeed As Double
        Public Acceleration As Double


        Public TargetPosition As Vector3
        Public StartPosition As Vector3
        Public LandingPoint As Vector3
        Public Anchor As Vector3

        Public TiltAngle As Double
        Public BankAngle As Double
        Public Throttle As Double
        Public Turbulence As Double


        Public Elevation As Double
        Public Bob As Double

        Public Sway As Double
        Public Shake As Double
        Public Fade As Double

        Public Blend As Double
        Public Lift As Double
        Public Drag As Double
        Public Mass As Double
        Public Friction As Double
        Public Restitution As Double

        Public Stiffness As Double
        Public Damping As Double
        Public Inertia As Double
        Public Weight As Double


        Public GrabAnimation As Grabbing.GrabController.GrabAnimator.TGrabAnim
        Public IsGrabbing As Boolean
        Public MovementMode As PedBehaviorScript.PedContext.BlipTarget.TMode
        Public HyperUpPose As THyperFlightUpPose
        Public FastPose As TFastFlightPose
        Public IdlePose As TIdleFlightPose
        Public SlowPose As TSlowFlightPose

        Public HeadDrawable As Game.Animation.pedDrawableID
        Public TorsoDrawable As Game.Animation.pedDrawableID
        Public LegsDrawable As Game.Animation.pedDrawableID
        Public ArmsDrawable As Game.Animation.pedDrawableID
        Public HandsDrawable As Game.Animation.pedDrawableID

        Public FeetDrawable As Game.Animation.pedDrawableID

        Public Tag As Object
        Public Cache As Object
        Public Token As Object
        Public Handle As Object


        Public HeadTexture As Game.Animation.pedDrawableID
        Public TorsoTexture As Game.Animation.pedDrawableID
        Public LegsTexture As Game.Animation.pedDrawableID

        Public ArmsTexture As Game.Animation.pedDrawableID
        Public HandsTexture As Game.Animation.pedDrawableID
        Public FeetTexture As Game.Animation.pedDrawableID

        Public HeadIndex As Integer
        Public TorsoIndex As Integer
        Public LegsIndex As Integer
        Public ArmsIndex As Integer
        Public HandsIndex As Integer
        Public FeetIndex As Integer
        Public PropIndex As Integer

        Public AccessoryIndex As Integer
        Public HairIndex As Integer
        Public TextureIndex As Integer
        Public PaletteIndex As Integer

        Public LayerIndex As Integer

        Public MaskIndex As Integer
        Public OverlayIndex As Integer

        Public FlapSpeed As Double
        Public FlapAmplitude As Double
        Public HoverHeight As Double

        Public HoverSpeed As Double
        Public DiveAngle As Double
        Public ClimbAngle As Double

        Public ReachDistance As Double
        Public StrikeForce As Double
        Public KnockbackForce As Double


        Public PushForce As Double

        Public AttackCount As Integer
        Public ComboIndex As Integer


        Public ChargeTime As Double
        Public HoldTime As Double
        Public RecoveryTime As Double

        Public StunTime As Double
        Public EvadeDistance As Double
        Public SprintMultiplier As Double


        Public JumpHeight As Double
        Public ThrowDistance As Double

        Public VisionMode As PedBehaviorScript.PedContext.TVisionMode

        Public ScanRange As Double
        Public ScanStrength As Double
        Public GlowIntensity As Double
        Public HeatLevel As Double

        ''' <summary>
        ''' Starts at 1, so a pose field left at its default of 0 matches no named member.
        ''' </summary>
        Public Enum TFastFlightPose
            oneArm = 1
            both_v2 = 2
            both_v1 = 3
            relaxed = 4
        End Enum

        ''' <summary>
        ''' Same names and values as TFastFlightPose, so a numeric cast between the two keeps the
        ''' pose name.
        ''' </summary>
        Public Enum THyperFlightUpPose
            oneArm = 1
            both_v2 = 2
            both_v1 = 3
            relaxed = 4
        End Enum

        ''' <summary>
        ''' Here crossed_arms is 3 and arm_on_belly_side is 4, but in TSlowFlightPose they are 2 and
        ''' 3. Convert between idle and slow poses by name, never by casting the number.
        ''' </summary>
        Public Enum TIdleFlightPose
            default_pose = 1
            default_pose2 = 2
            crossed_arms = 3
            arm_on_belly_side = 4
        End Enum
        Public Enum TSlowFlightPose
            default_pose = 1
            crossed_arms = 2
            arm_on_belly_side = 3
        End Enum


        ''' <summary>
        ''' Copies the current flight values into the settings file and onto the owning ped's stored
        ''' data. Owner must be a PedContext whose _followTarget is a ModEntry, or the casts throw
        ''' InvalidCastException. If Owner is Nothing, it fails with NullReferenceException at the
        ''' first member access.
        ''' </summary>
        Public Sub SyncFlightState()

            EntityCleanup.jjg(CType(Owner, PedContext).ban, EntityCleanup.jip)

            ' All four vectors and six scalars go to the same target and share the second key
            ' 55204. Only the first key differs per value.
            VectorNatives.kes(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(68128, TextTable.iag), TextTable.iaj(55204, TextTable.iag), ThrustDirection, VectorNatives.ker)
            VectorNatives.kes(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(68174, TextTable.iag), TextTable.iaj(55204, TextTable.iag), Velocity, VectorNatives.ker)
            VectorNatives.kes(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(68222, TextTable.iag), TextTable.iaj(55204, TextTable.iag), TargetPosition, VectorNatives.ker)
            VectorNatives.kes(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(68266, TextTable.iag), TextTable.iaj(55204, TextTable.iag), LandingPoint, VectorNatives.ker)

            ' Each scalar passes through MathNatives.jgc with MathNatives.jgb before it is
            ' written. The vectors above are passed to VectorNatives.kes unchanged.
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61084, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(ForwardSpeed, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61188, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(VerticalSpeed, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(60988, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(Heading, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61388, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(Throttle, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61488, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(Elevation, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61296, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(TiltAngle, MathNatives.jgb), IniWriter.ibi)

            ' These writes reuse the same key pairs as the settings-file writes above, so each
            ' stored value lines up with its settings entry. Changing a key in one block but not
            ' the other splits them apart. Stored data gets the raw Double, while the file gets
            ' the value after MathNatives.jgc.
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61084, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = ForwardSpeed
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61188, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = VerticalSpeed
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(60988, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = Heading
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61388, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = Throttle
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61488, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = Elevation
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61296, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = TiltAngle


        End Sub

    End Class

    ''' <summary>
    ''' Random is 0, so a field of this type that was never set means Random, not None.
    ''' </summary>
    Public Enum TAISpawnWeapon
        Random = 0
        Mjolnir = 1
        StormBreaker = 2
        Both = 3
        None = 4
    End Enum

    ''' <summary>
    ''' Values are sparse, with the ai_ entries in the 100s and the melee_ entries in the 200s. They
    ''' cannot be used as array indices or walked as a contiguous range.
    ''' </summary>
    Public Enum TSpecialAttack
        none = 0
        groundPunch = 7
        heartRipOff = 9
        headRipOff = 10
        ai_melee = 100
        ai_throwVictim = 101
        ai_thrownVehicle = 102
        melee_upperTakeDown = 203
        melee_groundPunch = 207
        melee_upperTakeDownGroundPunch = 210
        melee_groundPunch_standing = 212
        melee_groundPunch_standing_grab = 213
    End Enum

    ''' <summary>
    ''' None is 0, so a field of this type that was never set means no transformation.
    ''' </summary>
    Public Enum TTransformationType
        None = 0
        Fade_screen = 1
        Fast_suit_change = 2
        Fast_suit_change_fly_up = 3
        Fast_suit_change_random = 4
    End Enum
End Class

End Namespace
