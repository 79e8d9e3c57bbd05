' Holds the per-character settings and flight state that PedContext owns, and ties part of it to
' the mod entry's ini file. The constructor seeds the fields from the owning context and fixed
' defaults, then builds an Entity2 table on the entry's Config and stores it in the owner's ban.
' It registers twelve variables: two integers with an empty category, plus four Vector3 and six
' Double values under the section string from key 55204. ReloadTable reads all twelve back from
' the ini, and SyncFlightState writes the ten flight values out, so both need the constructor to
' have run first. The enums below name the poses, AI weapons, special attacks and transformation
' styles.
Imports GTA
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script


    Friend Class PedSettings


        ''' <summary>
        ''' Typed Object, but the constructor only accepts a PedContext; ReloadTable and
        ''' SyncFlightState cast it back on every use, so storing anything else here makes those
        ''' casts throw.
        ''' </summary>
        Public Owner As Object

        ''' <summary>
        ''' Both start from the owner's MaxHealth, and neither is registered in the table or written
        ''' by SyncFlightState.
        ''' </summary>
        Public FlightMode As Integer
        Public FlightPhase As Integer

        ''' <summary>
        ''' Both start from the owner's DamageScale.
        ''' </summary>
        Public Altitude, AltitudeTarget As Double

        Public Speed As Double
        Public SpeedTarget As Double

        Public ComboStep As Integer
        Public ComboCount As Integer
        ''' <summary>
        ''' The constructor sets this to 200; ComboStep and ComboCount stay at zero.
        ''' </summary>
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

        ''' <summary>
        ''' Saved as vector3Var under the flight section, together with Velocity, TargetPosition and
        ''' LandingPoint. ReloadTable overwrites it from the ini, and SyncFlightState writes it
        ''' back.
        ''' </summary>
        Public ThrustDirection As Vector3

        Public HeadingVector As Vector3
        Public Velocity As Vector3

        Public AimPoint As Vector3

        ''' <summary>
        ''' Heading, ForwardSpeed and VerticalSpeed are three of the six doubles saved under the
        ''' flight section. Throttle, TiltAngle and Elevation are the other three.
        ''' </summary>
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


        ''' <summary>
        ''' Saved as an integer variable with an empty category, so ReloadValue must look it up with
        ''' "" as the category. SyncFlightState never writes it.
        ''' </summary>
        Public GrabAnimation As Grabbing.GrabController.GrabAnimator.TGrabAnim
        Public IsGrabbing As Boolean
        ''' <summary>
        ''' Not assigned in the constructor, so it holds its zero value when registered and when its
        ''' menu row is built.
        ''' </summary>
        Public MovementMode As PedBehaviorScript.PedContext.BlipTarget.TMode
        ''' <summary>
        ''' The constructor leaves all four pose fields at 0, which names no member of these enums
        ''' because each starts at 1.
        ''' </summary>
        Public HyperUpPose As THyperFlightUpPose
        Public FastPose As TFastFlightPose
        Public IdlePose As TIdleFlightPose
        Public SlowPose As TSlowFlightPose

        ''' <summary>
        ''' Only HeadDrawable and ArmsDrawable are set to -1; the torso, legs, hands and feet
        ''' drawables stay at 0.
        ''' </summary>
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


        ''' <summary>
        ''' Same as the drawables: HeadTexture and ArmsTexture become -1, and the other four stay at
        ''' 0.
        ''' </summary>
        Public HeadTexture As Game.Animation.pedDrawableID
        Public TorsoTexture As Game.Animation.pedDrawableID
        Public LegsTexture As Game.Animation.pedDrawableID

        Public ArmsTexture As Game.Animation.pedDrawableID
        Public HandsTexture As Game.Animation.pedDrawableID
        Public FeetTexture As Game.Animation.pedDrawableID

        ''' <summary>
        ''' Every index field starts at 25 except FeetIndex and PropIndex, which the constructor
        ''' skips and leave at 0.
        ''' </summary>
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

        ''' <summary>
        ''' FlapSpeed and FlapAmplitude start at 200 and HoverHeight at 25; HoverSpeed, DiveAngle
        ''' and ClimbAngle stay at 0.
        ''' </summary>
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

        ''' <summary>
        ''' Copied from the owner once, at construction, and not tied to the ini.
        ''' </summary>
        Public VisionMode As PedBehaviorScript.PedContext.TVisionMode

        Public ScanRange As Double
        Public ScanStrength As Double
        Public GlowIntensity As Double
        Public HeatLevel As Double

        Public Enum TFastFlightPose
            oneArm = 1
            both_v2 = 2
            both_v1 = 3
            relaxed = 4
        End Enum

        ''' <summary>
        ''' Same names and numbers as TFastFlightPose, but a separate type, so moving a value
        ''' between the two needs an explicit cast.
        ''' </summary>
        Public Enum THyperFlightUpPose
            oneArm = 1
            both_v2 = 2
            both_v1 = 3
            relaxed = 4
        End Enum

        Public Enum TIdleFlightPose
            default_pose = 1
            default_pose2 = 2
            crossed_arms = 3
            arm_on_belly_side = 4
        End Enum
        ''' <summary>
        ''' The shared names carry different numbers from TIdleFlightPose (crossed_arms is 2 here
        ''' and 3 there), so converting between the two by number changes the pose.
        ''' </summary>
        Public Enum TSlowFlightPose
            default_pose = 1
            crossed_arms = 2
            arm_on_belly_side = 3
        End Enum


        ' The constructor PedContext.New calls (PBS.25:323, Config = New PedSettings(Me)).
        ''' <summary>
        ''' Also builds the character's settings table (owner.ban) on the entry's ini, under the
        ''' main menu: the variables the files reach by key, each loaded into its field (grab
        ''' animation 22222 and movement mode 22254, written by the grab-style and movement-mode
        ''' choices; the flight values that SyncFlightState writes back under 55204), and the two
        ''' rows whose value those choices show (17676, 17722).
        ''' </summary>
        Public Sub New(owner As PedContext)
            ' ReloadTable and SyncFlightState reach the table only through this reference.
            Me.Owner = owner
            ' The values the moves read that no ini key loads. The context's own resets (max
            ' health, damage scale, vision mode) stand for its character here.
            FlightMode = owner.MaxHealth
            FlightPhase = owner.MaxHealth
            Altitude = owner.DamageScale
            AltitudeTarget = owner.DamageScale
            VisionMode = owner.VisionMode
            ' The AI fighter's far bound to its victim: its tick's other distance bound, 200.
            HitCount = 200
            ' Factors of force, lift, dash, energy and launches, and the throw scales: neutral.
            RollRate = 1.0 : HeatLevel = 1.0 : ClimbRate = 1.0 : GlowIntensity = 1.0 : GlideRate = 1.0
            ' Fields not assigned anywhere in this constructor keep their zero, False or Nothing
            ' values.
            ScanRange = 1.0 : ScanStrength = 1.0 : Mass = 1.0 : HoldTime = 1.0 : RecoveryTime = 1.0
            SprintMultiplier = 1.0 : StunTime = 1.0 : EvadeDistance = 1.0 : KnockbackForce = 1.0 : PushForce = 1.0
            Weight = 1.0 : Inertia = 1.0
            ' Speeds: the grab throw's cap 200; flight forward at the steering's top speed 80, to
            ' the sides and up or down at 20 (UpdateSteering's 2 upward); the jump at a launch's
            ' 15; a dash's force from 20, as UpdateSteering's sides, not growing (Drag 0).
            Friction = 200.0
            Sway = 80.0 : Fade = 20.0 : Blend = 20.0
            WindResistance = 15.0
            Lift = 20.0
            ' Each move's hit: 25, the files' own hit on a ped beside a dash (25 x intensity); a
            ' finisher's: 200, the files' fixed hit of a blast.
            HeadIndex = 25 : TorsoIndex = 25 : LegsIndex = 25 : ArmsIndex = 25 : HandsIndex = 25
            ' FeetIndex and PropIndex are missing from this list on purpose of the code as shown,
            ' so they keep 0.
            MaskIndex = 25 : PaletteIndex = 25 : TextureIndex = 25 : OverlayIndex = 25
            AccessoryIndex = 25 : HairIndex = 25 : LayerIndex = 25 : HoverHeight = 25.0
            FlapSpeed = 200.0 : FlapAmplitude = 200.0
            ' -1 leaves the outfit as it is; the grab holds with one hand, the animator's own default.
            HeadDrawable = CType(-1, Game.Animation.pedDrawableID) : ArmsDrawable = HeadDrawable
            HeadTexture = HeadDrawable : ArmsTexture = HeadDrawable
            ' Assigned before the AddVariable call below, so the table is registered with oneHand
            ' rather than the enum's zero value.
            GrabAnimation = Grabbing.GrabController.GrabAnimator.TGrabAnim.oneHand
            ' DirectCast throws if _followTarget is some other type. A Nothing passes the cast and
            ' then fails at entry.Title.
            Dim entry As Menu2.ModManager.ModEntry = DirectCast(owner._followTarget, Menu2.ModManager.ModEntry)
            ' The table takes the entry's title as its name, MenuHandle as its host, and the
            ' entry's Config as the ini that backs it.
            Dim table As New PedTracking.PedSystem.Entity2(CStr(entry.Title), DirectCast(MenuHandle, Menu.ScriptHost), DirectCast(entry.Config, IniStorage.IniFile))
            ' Stored before any variable is added. Later methods fetch the table from owner.ban,
            ' never from a local.
            owner.ban = table
            ' The empty category here must match the "" that ReloadTable passes, or FindVariable
            ' will not find the element.
            table.AddVariable(TextTable.iaj(22222, TextTable.iag), "", GrabAnimation, PedTracking.PedSystem.Entity2.TVarType.integerVar, "")
            table.AddVariable(TextTable.iaj(22254, TextTable.iag), "", MovementMode, PedTracking.PedSystem.Entity2.TVarType.integerVar, "")
            ' Computed once here, but ReloadTable and SyncFlightState compute it again on each
            ' call; all of them depend on TextTable.iaj giving the same string for 55204.
            Dim flight As String = TextTable.iaj(55204, TextTable.iag)
            ' The fields are passed as they are at this point; none of the four vectors has been
            ' assigned yet.
            table.AddVariable(TextTable.iaj(68128, TextTable.iag), "", ThrustDirection, PedTracking.PedSystem.Entity2.TVarType.vector3Var, flight)
            table.AddVariable(TextTable.iaj(68174, TextTable.iag), "", Velocity, PedTracking.PedSystem.Entity2.TVarType.vector3Var, flight)
            table.AddVariable(TextTable.iaj(68222, TextTable.iag), "", TargetPosition, PedTracking.PedSystem.Entity2.TVarType.vector3Var, flight)
            table.AddVariable(TextTable.iaj(68266, TextTable.iag), "", LandingPoint, PedTracking.PedSystem.Entity2.TVarType.vector3Var, flight)
            ' None of the six doubles is assigned before registration.
            table.AddVariable(TextTable.iaj(61084, TextTable.iag), "", ForwardSpeed, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
            table.AddVariable(TextTable.iaj(61188, TextTable.iag), "", VerticalSpeed, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
            table.AddVariable(TextTable.iaj(60988, TextTable.iag), "", Heading, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
            table.AddVariable(TextTable.iaj(61388, TextTable.iag), "", Throttle, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
            table.AddVariable(TextTable.iaj(61488, TextTable.iag), "", Elevation, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
            table.AddVariable(TextTable.iaj(61296, TextTable.iag), "", TiltAngle, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
            ' The same key string is used for both the item's first two arguments. The third is
            ' the number of GrabAnimation turned into text, taken at construction time;
            ' ReloadTable does not refresh this row.
            table.GetHost().AddItem(TextTable.iaj(17676, TextTable.iag), TextTable.iaj(17676, TextTable.iag), TextTable.GetText(CInt(GrabAnimation), TextTable.NumberTarget))
            ' Shows MovementMode's number as text, which is its zero value at this point.
            table.GetHost().AddItem(TextTable.iaj(17722, TextTable.iag), TextTable.iaj(17722, TextTable.iag), TextTable.GetText(CInt(MovementMode), TextTable.NumberTarget))
        End Sub

        ''' <summary>
        ''' The way back: each variable of the table is read again from the entry's ini into its
        ''' field, after a menu choice has saved the table or another context has saved the file.
        ''' </summary>
        Friend Sub ReloadTable()
            ' DirectCast fails if ban has not been set to an Entity2 by the constructor.
            Dim table As PedTracking.PedSystem.Entity2 = DirectCast(CType(Owner, PedContext).ban, PedTracking.PedSystem.Entity2)
            ' The boxed value from the table is converted with CType, so a number outside the enum
            ' still converts without error.
            GrabAnimation = CType(ReloadValue(table, 22222, ""), Grabbing.GrabController.GrabAnimator.TGrabAnim)
            MovementMode = CType(ReloadValue(table, 22254, ""), PedContext.BlipTarget.TMode)
            ' CType on an Object holding a Vector3 unboxes it; any other stored type throws
            ' InvalidCastException.
            ThrustDirection = CType(ReloadValue(table, 68128, TextTable.iaj(55204, TextTable.iag)), Vector3)
            Velocity = CType(ReloadValue(table, 68174, TextTable.iaj(55204, TextTable.iag)), Vector3)
            TargetPosition = CType(ReloadValue(table, 68222, TextTable.iaj(55204, TextTable.iag)), Vector3)
            LandingPoint = CType(ReloadValue(table, 68266, TextTable.iaj(55204, TextTable.iag)), Vector3)
            ' CDbl accepts a boxed number or a numeric string from the element.
            ForwardSpeed = CDbl(ReloadValue(table, 61084, TextTable.iaj(55204, TextTable.iag)))
            VerticalSpeed = CDbl(ReloadValue(table, 61188, TextTable.iaj(55204, TextTable.iag)))
            Heading = CDbl(ReloadValue(table, 60988, TextTable.iaj(55204, TextTable.iag)))
            Throttle = CDbl(ReloadValue(table, 61388, TextTable.iaj(55204, TextTable.iag)))
            Elevation = CDbl(ReloadValue(table, 61488, TextTable.iaj(55204, TextTable.iag)))
            TiltAngle = CDbl(ReloadValue(table, 61296, TextTable.iaj(55204, TextTable.iag)))
        End Sub

        ''' <summary>
        ''' Finds the element registered under the given key and category, reloads it from storage,
        ''' and returns its value boxed.
        ''' </summary>
        Private Shared Function ReloadValue(table As PedTracking.PedSystem.Entity2, key As Integer, category As String) As Object
            ' Nothing checks the result for Nothing, so the key and category must match a variable
            ' added in the constructor.
            Dim item As PedTracking.PedSystem.Entity2.Element = table.FindVariable(TextTable.iaj(key, TextTable.iag), category, "")
            ' Loading first makes the returned Value come from the ini, not whatever the element
            ' held in memory.
            item.LoadValue()
            Return item.Value
        End Function

        ''' <summary>
        ''' Writes the four vectors and six doubles to the entry's ini under the flight section,
        ''' then puts the six doubles into the table's elements. GrabAnimation and MovementMode are
        ''' not written.
        ''' </summary>
        Public Sub SyncFlightState()

            ' Called on the table before any writes.
            EntityCleanup.jjg(CType(Owner, PedContext).ban, EntityCleanup.jip)

            ' The key and section strings match those registered in the constructor, so a later
            ' ReloadTable reads these values back.
            VectorNatives.kes(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(68128, TextTable.iag), TextTable.iaj(55204, TextTable.iag), ThrustDirection, VectorNatives.ker)
            VectorNatives.kes(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(68174, TextTable.iag), TextTable.iaj(55204, TextTable.iag), Velocity, VectorNatives.ker)
            VectorNatives.kes(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(68222, TextTable.iag), TextTable.iaj(55204, TextTable.iag), TargetPosition, VectorNatives.ker)
            VectorNatives.kes(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(68266, TextTable.iag), TextTable.iaj(55204, TextTable.iag), LandingPoint, VectorNatives.ker)

            ' Each double passes through MathNatives.jgc, with MathNatives.jgb as its second
            ' argument, before IniWriter.ibk writes it.
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61084, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(ForwardSpeed, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61188, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(VerticalSpeed, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(60988, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(Heading, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61388, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(Throttle, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61488, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(Elevation, MathNatives.jgb), IniWriter.ibi)
            IniWriter.ibk(CType(CType(Owner, PedContext)._followTarget, Menu2.ModManager.ModEntry).Config, TextTable.iaj(61296, TextTable.iag), TextTable.iaj(55204, TextTable.iag), MathNatives.jgc(TiltAngle, MathNatives.jgb), IniWriter.ibi)

            ' Here the raw field values are set, not the values passed through jgc. Only the six
            ' doubles get this update; the table's vector elements are left as they were.
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61084, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = ForwardSpeed
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61188, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = VerticalSpeed
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(60988, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = Heading
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61388, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = Throttle
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61488, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = Elevation
            EntityNatives.ikv(CType(Owner, PedContext).ban, TextTable.iaj(61296, TextTable.iag), TextTable.iaj(55204, TextTable.iag), "", EntityNatives.ikt).hpg = TiltAngle


        End Sub

    End Class

    ''' <summary>
    ''' Explicit values from 0 to 4, with Random at 0, so an unset field of this type reads as
    ''' Random.
    ''' </summary>
    Public Enum TAISpawnWeapon
        Random = 0
        Mjolnir = 1
        StormBreaker = 2
        Both = 3
        None = 4
    End Enum

    ''' <summary>
    ''' The numbering is explicit and has gaps. The ai_ members sit at 100–102, and
    ''' melee_groundPunch is groundPunch plus 200. New members must avoid the values already taken.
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
    ''' None is 0, so a field of this type that is never assigned means no transformation.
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
