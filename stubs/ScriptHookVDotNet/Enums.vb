' Part of the stand-in for the game's script host API (v2): the enums the mod names.
Namespace GTA
    ''' <summary>
    ''' A few of the bones that ScriptHookVDotNet's Bone enum lists; any other bone id can still be
    ''' cast from its number.
    ''' </summary>
    Public Enum Bone
        SKEL_ROOT = 0
        SKEL_Pelvis = 11816
        SKEL_L_Thigh = 58271
        SKEL_L_Calf = 63931
        SKEL_L_Foot = 14201
        SKEL_R_Thigh = 51826
        SKEL_R_Calf = 36864
        SKEL_R_Foot = 52301
        SKEL_Spine_Root = 57597
        SKEL_Spine0 = 23553
        SKEL_Spine1 = 24816
        SKEL_Spine2 = 24817
        SKEL_Spine3 = 24818
        SKEL_L_Clavicle = 64729
        SKEL_L_UpperArm = 45509
        SKEL_L_Forearm = 61163
        SKEL_L_Hand = 18905
        SKEL_R_Clavicle = 10706
        SKEL_R_UpperArm = 40269
        SKEL_R_Forearm = 28252
        SKEL_R_Hand = 57005
        SKEL_Neck_1 = 39317
        SKEL_Head = 31086
        IK_Head = 12844
        IK_L_Hand = 36029
        IK_R_Hand = 6286
        IK_L_Foot = 65245
        IK_R_Foot = 35502
        PH_L_Hand = 60309
        PH_R_Hand = 28422
    End Enum

    ''' <summary>
    ''' ScriptHookVDotNet's VehicleSeat also names extra seats past RightRear, which this stub
    ''' leaves out.
    ''' </summary>
    Public Enum VehicleSeat
        None = -3
        Any = -2
        Driver = -1
        Passenger = 0
        LeftFront = -1
        RightFront = 0
        LeftRear = 1
        RightRear = 2
    End Enum

    Public Enum VehicleDoor
        FrontLeftDoor = 0
        FrontRightDoor = 1
        BackLeftDoor = 2
        BackRightDoor = 3
        Hood = 4
        Trunk = 5
    End Enum

    Public Enum VehicleWindow
        FrontLeftWindow = 0
        FrontRightWindow = 1
        BackLeftWindow = 2
        BackRightWindow = 3
    End Enum

    <System.Flags>
    Public Enum IntersectOptions
        Everything = -1
        Map = 1
        Mission_Entities = 2
        Peds1 = 12
        Objects = 16
        Unk1 = 32
        Unk2 = 64
        Unk3 = 128
        Vegetation = 256
        Unk4 = 512
    End Enum

    Public Enum CameraShake
        Hand
        SmallExplosion
        MediumExplosion
        LargeExplosion
        Jolt
        Vibrate
        RoadVibration
        Drunk
        SkyDiving
        FamilyDrugTrip
        DeathFail
    End Enum

    Public Enum WindowTitle
        CELL_EMAIL_BOD
        CELL_EMAIL_BODE
        CELL_EMAIL_BODF
        CELL_EMAIL_SOD
        CELL_EMAIL_SODE
        CELL_EMAIL_SODF
        CELL_EMASH_BOD
        CELL_EMASH_BODE
        CELL_EMASH_BODF
        CELL_EMASH_SOD
        CELL_EMASH_SODE
        CELL_EMASH_SODF
        FMMC_KEY_TIP10
        FMMC_KEY_TIP12
        FMMC_KEY_TIP12F
        FMMC_KEY_TIP12N
        FMMC_KEY_TIP8
        FMMC_KEY_TIP8F
        FMMC_KEY_TIP8FS
        FMMC_KEY_TIP8S
        FMMC_KEY_TIP9
        FMMC_KEY_TIP9F
        FMMC_KEY_TIP9N
        PM_NAME_CHALL
    End Enum

    ''' <summary>The game's input controls (by index); the mod names few and casts the rest from numbers.</summary>
    Public Enum Control
        ''' <summary>
        ''' Only a subset of ScriptHookVDotNet's controls; [Enum].Parse by name, as the host's
        ''' --hold uses, fails for any control not listed here.
        ''' </summary>
        NextCamera = 0
        LookLeftRight = 1
        LookUpDown = 2
        Sprint = 21
        Jump = 22
        Enter = 23
        Attack = 24
        Aim = 25
        LookBehind = 26
        Phone = 27
        MoveLeftRight = 30
        MoveUpDown = 31
        MoveUpOnly = 32
        MoveDownOnly = 33
        MoveLeftOnly = 34
        MoveRightOnly = 35
        Duck = 36
        SelectWeapon = 37
        Pickup = 38
        Cover = 44
        Reload = 45
        Talk = 46
        Detonate = 47
        VehicleAccelerate = 71
        VehicleBrake = 72
        VehicleExit = 75
        MeleeAttackLight = 140
        MeleeAttackHeavy = 141
        MeleeAttackAlternate = 142
        MeleeBlock = 143
        FrontendDown = 187
        FrontendUp = 188
        FrontendLeft = 189
        FrontendRight = 190
        FrontendAccept = 201
        FrontendCancel = 202
        Attack2 = 257
        CursorX = 239
        CursorY = 240
    End Enum

    Public Enum BlipColor
        White = 0
        Red = 1
        Green = 2
        Blue = 3
        Yellow = 66
    End Enum

    Public Enum BlipSprite
        Standard = 1
        BigBlip = 2
        PoliceOfficer = 3
        Waypoint = 8
        Enemy = 270
    End Enum

    Public Enum ForceType
        MinForce = 0
        MaxForceRot = 1
        MinForce2 = 2
        MaxForceRot2 = 3
        ForceNoRot = 4
        ForceRotPlusForce = 5
    End Enum

    <System.Flags>
    Public Enum AnimationFlags
        None = 0
        [Loop] = 1
        StayInEndFrame = 2
        UpperBodyOnly = 16
        AllowRotation = 32
        CancelableWithMovement = 128
    End Enum

    Public Enum ExplosionType
        Grenade = 0
        GrenadeL = 1
        StickyBomb = 2
        Molotov1 = 3
        Rocket = 4
        TankShell = 5
        HiOctane = 6
        Car = 7
        Plane = 8
        PetrolPump = 9
        Bike = 10
    End Enum
End Namespace

Namespace GTA.Native
    ''' <summary>
    ''' Each hash enum keeps only a handful of ScriptHookVDotNet's many members.
    ''' </summary>
    Public Enum WeaponHash
        Unarmed = -1569615261
        Railgun = 1834241177
        Pistol = 453432689
        Knife = -1716189206
    End Enum

    Public Enum PedHash
        Michael = 225514697
        Franklin = -1692214353
        Trevor = -1686040670
    End Enum

    Public Enum VehicleHash
        Adder = -1216765807
    End Enum
End Namespace
