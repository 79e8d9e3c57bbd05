Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript

        ' --- app1: list helpers in the style of PedContext's (PBS.56), for BuildEntry and ProcessTransformations.
        Friend Shared Function CountItems(pList As Object) As Integer
            Return DirectCast(pList, List(Of PedContext)).Count
        End Function

        Friend Shared Function GetCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of TTransformationType)).Count
        End Function

        Friend Shared Sub RemoveItemAt(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of TTransformationType)).RemoveAt(pIndex)
        End Sub
        ' --- end app1 (PedBehaviorScript)

        ' --- app0: list and particle helpers of the railgun guards (PBS.11) and the grab lists (PBS.13).
        Private Shared Function ContainsHandle(pList As Object, handle As Integer) As Boolean
            For Each item As Ped In DirectCast(pList, List(Of Ped))
                If item.Handle = handle Then Return True
            Next
            Return False
        End Function

        Private Shared Function CountIds(pList As Object) As Integer
            Return DirectCast(pList, List(Of Integer)).Count
        End Function

        Private Shared Sub ClearIds(pList As Object)
            DirectCast(pList, List(Of Integer)).Clear()
        End Sub

        Private Shared Function CountPeds(pList As Object) As Integer
            Return DirectCast(pList, List(Of Ped)).Count
        End Function

        Private Shared Function CountMarkers(pList As Object) As Integer
            Return DirectCast(pList, List(Of Bootstrap)).Count
        End Function

        Private Shared Sub RemoveMarkerAt(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of Bootstrap)).RemoveAt(pIndex)
        End Sub

        Private Shared Function CountTrackers(pList As Object) As Integer
            Return DirectCast(pList, List(Of AttackState)).Count
        End Function

        Private Shared Sub RemoveTracker(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of AttackState)).RemoveAt(pIndex)
        End Sub

        Private Shared Function GetSnapshotCount(pList As Object) As Integer
            Return DirectCast(pList, List(Of PedContext.ActionQueueEntry)).Count
        End Function

        Private Shared Sub StartBoneParticle(entity As Entity, boneId As Integer, effect As String, asset As String, offset As Vector3, rotation As Vector3, scale As Double, alpha As Double, duration As Integer, owner As Entity, startAlpha As Double, endAlpha As Double, stopWithOwner As Boolean)
            Global.Game.Animation.StartLoopedEffectOnBone(entity, boneId, effect, asset, offset, rotation, scale, alpha, duration, owner, startAlpha, endAlpha, stopWithOwner)
        End Sub

        Private Shared Function LastParticleHandle() As Integer
            Return HandleFactory.jfi(HandleFactory.jfe)
        End Function

        Private Shared Sub SetParticleColour(handle As Integer, r As Double, g As Double, b As Double)
            ParticleRenderer.jfk(handle, r, g, b, ParticleRenderer.jfj)
        End Sub

        Private Shared Sub RemoveParticle(handle As Integer)
            Global.Game.Animation.RemoveEffect(handle)
        End Sub
        ''' <summary>
        ''' The script's keys (HandleKeyPress, while no selection is pending) drive the main menu; a
        ''' selected preset row (its payload is the ModEntry) is taken on as the player's character,
        ''' as its Ctrl + hot key does (the held one again drops it).
        ''' </summary>
        Friend Sub DispatchMenuKey(key As System.Windows.Forms.Keys)
            Dim host As Menu.ScriptHost = DirectCast(MenuHandle, Menu.ScriptHost)
            If host.HandleKey(key) = Menu.ScriptHost.menuResult.selectItem Then
                Dim entry As Menu2.ModManager.ModEntry = TryCast(host.GetSelectedOption().Payload, Menu2.ModManager.ModEntry)
                If entry IsNot Nothing Then
                    TryGrabEntity(entry)
                End If
            End If
        End Sub
        ' --- end app0 (PedBehaviorScript)

        ' --- app3: list helpers of OnTick's sweeps (PBS.9).
        Private Shared Function CountConvoyMembers(pList As Object) As Integer
            Return DirectCast(pList, List(Of ConvoyMember)).Count
        End Function

        Private Shared Function CountGroupSlots(pList As Object) As Integer
            Return DirectCast(pList, List(Of GroupSlot)).Count
        End Function

        Private Shared Sub RemoveGroupSlot(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of GroupSlot)).RemoveAt(pIndex)
        End Sub

        Private Shared Function CountItemChanges(pList As Object) As Integer
            Return DirectCast(pList, List(Of PedContext.DecalEffect)).Count
        End Function

        Private Shared Sub RemoveItemChange(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of PedContext.DecalEffect)).RemoveAt(pIndex)
        End Sub

        Private Shared Function CountRouteWaypoints(pList As Object) As Integer
            Return DirectCast(pList, List(Of RouteWaypoint)).Count
        End Function

        Private Shared Sub RemoveRouteWaypoint(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of RouteWaypoint)).RemoveAt(pIndex)
        End Sub

        Private Shared Sub RemoveSavedTarget(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of SavedTarget)).RemoveAt(pIndex)
        End Sub

        Private Shared Function CountPedActions(pList As Object) As Integer
            Return DirectCast(pList, List(Of LightPulse)).Count
        End Function

        Private Shared Sub RemoveArchivedItem(pList As Object, pIndex As Integer)
            DirectCast(pList, List(Of PedContext)).RemoveAt(pIndex)
        End Sub
        ' --- end app3 (PedBehaviorScript)

        Partial Friend Class PedContext

            ' --- app1: fields used only in PBS.4, 33, 43 and 47.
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
            ' --- end app1 (PedContext)

            ' --- app2: the steering request that the flight update (PBS.43) reads: it flies along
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
            ' --- end app2 (PedContext)

            ' --- app3: cleared by AttackState (PBS.89) once its ped is placed.
            Public IsSpawning As Boolean = True
            ' Read late-bound by OnTick's tracker loop (PBS.9): a spawned character's map blip is made once while pending.
            Public IsBlipPending As Boolean = True
            Public IsBlipSuppressed As Boolean
            Public IsPrimaryMarker As Boolean
            Public IsSecondaryMarker As Boolean
            ' --- end app3 (PedContext)

            ' --- app0: read by the target finder (PBS.15).
            Partial Public Class AimTask
                Public ReadOnly Property IsHolding As Boolean
                    Get
                        Return HeldPed IsNot Nothing
                    End Get
                End Property
            End Class
            ' --- end app0 (PedContext)

            ' --- coordinator: the base UpdateTarget that each override calls first (Holder12Slot18).
            Partial Public Class StateBase
                Friend Sub BaseUpdateTarget()
                    MyClass.UpdateTarget()
                End Sub
            End Class

        End Class

        ' --- app0: the constructor PedContext.New calls (PBS.25:323, Config = New PedSettings(Me)).
        Partial Friend Class PedSettings
            ''' <summary>
            ''' Also builds the character's settings table (owner.ban) on the entry's ini, under the
            ''' main menu: the variables the files reach by key, each loaded into its field (grab
            ''' animation 22222 and movement mode 22254, written by the grab-style and movement-mode
            ''' choices; the flight values that SyncFlightState writes back under 55204), and the two
            ''' rows whose value those choices show (17676, 17722).
            ''' </summary>
            Public Sub New(owner As PedContext)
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
                MaskIndex = 25 : PaletteIndex = 25 : TextureIndex = 25 : OverlayIndex = 25
                AccessoryIndex = 25 : HairIndex = 25 : LayerIndex = 25 : HoverHeight = 25.0
                FlapSpeed = 200.0 : FlapAmplitude = 200.0
                ' -1 leaves the outfit as it is; the grab holds with one hand, the animator's own default.
                HeadDrawable = CType(-1, Game.Animation.pedDrawableID) : ArmsDrawable = HeadDrawable
                HeadTexture = HeadDrawable : ArmsTexture = HeadDrawable
                GrabAnimation = Grabbing.GrabController.GrabAnimator.TGrabAnim.oneHand
                Dim entry As Menu2.ModManager.ModEntry = DirectCast(owner._followTarget, Menu2.ModManager.ModEntry)
                Dim table As New PedTracking.PedSystem.Entity2(CStr(entry.Title), DirectCast(MenuHandle, Menu.ScriptHost), DirectCast(entry.Config, IniStorage.IniFile))
                owner.ban = table
                table.AddVariable(TextTable.iaj(22222, TextTable.iag), "", GrabAnimation, PedTracking.PedSystem.Entity2.TVarType.integerVar, "")
                table.AddVariable(TextTable.iaj(22254, TextTable.iag), "", MovementMode, PedTracking.PedSystem.Entity2.TVarType.integerVar, "")
                Dim flight As String = TextTable.iaj(55204, TextTable.iag)
                table.AddVariable(TextTable.iaj(68128, TextTable.iag), "", ThrustDirection, PedTracking.PedSystem.Entity2.TVarType.vector3Var, flight)
                table.AddVariable(TextTable.iaj(68174, TextTable.iag), "", Velocity, PedTracking.PedSystem.Entity2.TVarType.vector3Var, flight)
                table.AddVariable(TextTable.iaj(68222, TextTable.iag), "", TargetPosition, PedTracking.PedSystem.Entity2.TVarType.vector3Var, flight)
                table.AddVariable(TextTable.iaj(68266, TextTable.iag), "", LandingPoint, PedTracking.PedSystem.Entity2.TVarType.vector3Var, flight)
                table.AddVariable(TextTable.iaj(61084, TextTable.iag), "", ForwardSpeed, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
                table.AddVariable(TextTable.iaj(61188, TextTable.iag), "", VerticalSpeed, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
                table.AddVariable(TextTable.iaj(60988, TextTable.iag), "", Heading, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
                table.AddVariable(TextTable.iaj(61388, TextTable.iag), "", Throttle, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
                table.AddVariable(TextTable.iaj(61488, TextTable.iag), "", Elevation, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
                table.AddVariable(TextTable.iaj(61296, TextTable.iag), "", TiltAngle, PedTracking.PedSystem.Entity2.TVarType.doubleVar, flight)
                table.GetHost().AddItem(TextTable.iaj(17676, TextTable.iag), TextTable.iaj(17676, TextTable.iag), TextTable.GetText(CInt(GrabAnimation), TextTable.NumberTarget))
                table.GetHost().AddItem(TextTable.iaj(17722, TextTable.iag), TextTable.iaj(17722, TextTable.iag), TextTable.GetText(CInt(MovementMode), TextTable.NumberTarget))
            End Sub

            ''' <summary>
            ''' The way back: each variable of the table is read again from the entry's ini into its
            ''' field, after a menu choice has saved the table or another context has saved the file.
            ''' </summary>
            Friend Sub ReloadTable()
                Dim table As PedTracking.PedSystem.Entity2 = DirectCast(CType(Owner, PedContext).ban, PedTracking.PedSystem.Entity2)
                GrabAnimation = CType(ReloadValue(table, 22222, ""), Grabbing.GrabController.GrabAnimator.TGrabAnim)
                MovementMode = CType(ReloadValue(table, 22254, ""), PedContext.BlipTarget.TMode)
                ThrustDirection = CType(ReloadValue(table, 68128, TextTable.iaj(55204, TextTable.iag)), Vector3)
                Velocity = CType(ReloadValue(table, 68174, TextTable.iaj(55204, TextTable.iag)), Vector3)
                TargetPosition = CType(ReloadValue(table, 68222, TextTable.iaj(55204, TextTable.iag)), Vector3)
                LandingPoint = CType(ReloadValue(table, 68266, TextTable.iaj(55204, TextTable.iag)), Vector3)
                ForwardSpeed = CDbl(ReloadValue(table, 61084, TextTable.iaj(55204, TextTable.iag)))
                VerticalSpeed = CDbl(ReloadValue(table, 61188, TextTable.iaj(55204, TextTable.iag)))
                Heading = CDbl(ReloadValue(table, 60988, TextTable.iaj(55204, TextTable.iag)))
                Throttle = CDbl(ReloadValue(table, 61388, TextTable.iaj(55204, TextTable.iag)))
                Elevation = CDbl(ReloadValue(table, 61488, TextTable.iaj(55204, TextTable.iag)))
                TiltAngle = CDbl(ReloadValue(table, 61296, TextTable.iaj(55204, TextTable.iag)))
            End Sub

            Private Shared Function ReloadValue(table As PedTracking.PedSystem.Entity2, key As Integer, category As String) As Object
                Dim item As PedTracking.PedSystem.Entity2.Element = table.FindVariable(TextTable.iaj(key, TextTable.iag), category, "")
                item.LoadValue()
                Return item.Value
            End Function
        End Class
        ' --- end app0 (PedSettings)
    End Class
End Namespace
