' Spawning a nearby-looking ped on a hotkey, tracking a nearby target and stepping the suit-change
' transformations all sit in this part of the script. UpdateSpawnLoop scans peds within 500 units
' for a model to copy, spawns that model in front of the player with randomised action, heading
' and an upward force, then searches for a target and labels it. The search result is kept in the
' TargetHandle field for later use. ProcessTransformations reads and rewrites
' _currentTransformation and the TransformHistory queue, so a random choice is turned into a
' concrete transformation before the Select runs.
Imports System.Runtime.CompilerServices
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    ''' <summary>
    ''' Each tick does nothing unless ModelLoader reports active. The spawn part runs only while
    ''' Ctrl and NumPad0 are both held. The target search and label run whether or not the hotkey is
    ''' held.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub UpdateSpawnLoop()

        Dim canRun As Boolean
        Dim excludedHandles As List(Of Integer)
        Dim hotkeyPressed As Boolean
        Dim chosenModel As Model
        Dim spawnedPed As Ped
        Dim index As Integer
        Dim candidate As Ped
        Dim candidateModel As Model
        Dim spawnedExists As Boolean
        Dim primaryAction As Boolean
        Dim nearbyPeds As Ped()
        Dim isCandidate As Boolean
        Dim targetExists As Boolean
        Dim spawnPosition As Vector3

        canRun = ModelLoader.IsActive(ModelLoader.IsActiveHandler)
        If Not canRun Then Return

        hotkeyPressed = KeyStates.IsKeyDown(System.Windows.Forms.Keys.ControlKey, KeyStates.IsKeyDownHandler) AndAlso
                        KeyStates.IsKeyDown(System.Windows.Forms.Keys.NumPad0, KeyStates.IsKeyDownHandler)

        If hotkeyPressed Then
            chosenModel = Nothing
            nearbyPeds = NearbyPedFinder.GetNearbyPeds(VectorFactory.Create(VectorFactory.SearchCenter), 500.0F, NearbyPedFinder.GetNearbyPedsHandler)
            index = 0
            While index < nearbyPeds.Length
                candidate = nearbyPeds(index)
                Try
                    isCandidate = False
                    If EntityChecks.Exists(candidate, EntityChecks.ExistsHandler) Then
                        candidateModel = ModelLoader2.GetModel(candidate, ModelLoader2.GetModelHandler)
                        Dim previousHash As Integer = ModelHandles.GetHash(candidateModel, ModelHandles.GetHashHandler)
                        ' candidateModel is overwritten with the player's character model here, so
                        ' the comparison on the next line is candidate model against player model.
                        candidateModel = ModelLoader2.GetModel(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetCharacterHandler), ModelLoader2.GetModelHandler)
                        ' Peds that share the player's model are skipped, and the native male
                        ' check runs only for peds that pass the human check. The first match ends
                        ' the scan.
                        If previousHash <> ModelHandles.GetHash(candidateModel, ModelHandles.GetHashHandler) AndAlso ObjectChecks.Check(candidate, ObjectChecks.IsHumanCheck) Then
                            isCandidate = [Function].Call(Of Boolean)(Hash.IS_PED_MALE, New InputArgument() {NativeArgs.ToArgument(candidate, NativeArgs.ToArgumentHandler)})
                        End If
                    End If

                    If isCandidate Then
                        chosenModel = ModelLoader2.GetModel(candidate, ModelLoader2.GetModelHandler)
                        Exit While
                    End If
                Catch ex As Exception
                    ErrorLogger.Log(ex, ErrorLogger.LogHandler)
                    Diagnostics2.ClearError(Diagnostics2.ClearErrorHandler)
                End Try
                index += 1
            End While

            ' This holds Nothing when no ped in the array matched.
            Dim modelToSpawn As Model = chosenModel
            ' For example, with the player at (0,0,0) and a unit SpawnDirection, the spawn point
            ' lies 5 units along that direction.
            spawnPosition = VectorOps.Add(EntityPosition.GetPosition(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.GetPlayerHandler), ModelLookup.GetCharacterHandler), EntityPosition.GetPositionHandler), FloatMath.Multiply(VectorFactory.Create(VectorFactory.SpawnDirection), 5.0F, FloatMath.MultiplyHandler), VectorOps.AddHandler)
            ' The random draw is doubled before it becomes the rotation passed to
            ' RotationFactory.Around.
            spawnedPed = Placement.CreatePed(modelToSpawn, RotationFactory.Around(spawnPosition, CSng(2.0 * Chance.NextDouble(ChannelHandle, Chance.NextDoubleHandler)), RotationFactory.AroundHandler), Placement.CreatePedHandler)
            ' The short pause comes before the existence check, so that check sees the ped after
            ' creation has had a moment to settle.
            Delays.Pause(100, Delays.PauseHandler)

            spawnedExists = EntityChecks.Exists(spawnedPed, EntityChecks.ExistsHandler)
            If spawnedExists Then
                ' Draws below 0.65 run the primary action on the ped's target bone, and any other
                ' draw runs the secondary action.
                primaryAction = Chance.NextDouble(ChannelHandle, Chance.NextDoubleHandler) < 0.65
                If primaryAction Then
                    EntityMarker.Run(BoneLookup.GetTarget(spawnedPed, BoneLookup.GetTargetHandler), EntityMarker.PrimaryAction)
                Else
                    EntityMarker.Run(BoneLookup.GetTarget(spawnedPed, BoneLookup.GetTargetHandler), EntityMarker.SecondaryAction)
                End If
                ' The heading is a fresh draw scaled by 360. A draw of 0.25 gives a heading of 90.
                CameraControl.SetHeading(spawnedPed, CSng(Chance.NextDouble(ChannelHandle, Chance.NextDoubleHandler) * 360.0), CameraControl.SetHeadingHandler)
                AnimationControl.SetEnabled(spawnedPed, False, AnimationControl.SetEnabledHandler)
                ' The force point is the ped's own position plus Up scaled by 10, so it sits 10
                ' units above the ped.
                EntityForceUtil.ApplyForce(spawnedPed, VectorOps.Add(EntityPosition.GetPosition(spawnedPed, EntityPosition.GetPositionHandler), FloatMath.Multiply(VectorFactory.Create(VectorFactory.Up), 10.0F, FloatMath.MultiplyHandler), VectorOps.AddHandler), False, EntityForceUtil.ApplyForceHandler)
            End If
        End If

        ' A new empty exclusion list is built on every tick, so no handle is carried over from
        ' earlier searches.
        excludedHandles = New List(Of Integer)()
        TargetHandle = EntitySearch.FindEntity(Nothing, 5.0, True, True, True, excludedHandles, True, VectorFactory.Create(VectorFactory.SearchOrigin), SearchOptions.Create(False, False, SearchOptions.CreateHandler), False, True, True, 200.0, False, Bone.SKEL_ROOT, True, EntitySearch.FindEntityHandler)
        targetExists = EntityChecks.Exists(TargetHandle, EntityChecks.ExistsHandler)
        ' When no target is found, the label is not drawn.
        If Not targetExists Then Return

        ' The label is placed at the target's position shifted by LabelOffset, so it moves with
        ' the target.
        TextDrawer.Draw(HashLookup.GetText(20538, HashLookup.GetTextHandler), VectorOps.Add(EntityPosition.GetPosition(TargetHandle, EntityPosition.GetPositionHandler), VectorFactory.Create(VectorFactory.LabelOffset), VectorOps.AddHandler), New Vector2(), New System.Drawing.Color(), True, True, 0.3, 0, True, TextDrawer.DrawHandler)

    End Sub

    ''' <summary>
    ''' LastTargetHandle is created once, on the first call while active, and then reused. The
    ''' refresh action runs on every active call, and the validity check's result is discarded.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub InitializeCachedObject()

        Dim canRun As Boolean

        canRun = ModelLoader.IsActive(ModelLoader.IsActiveHandler)
        If Not canRun Then Return

        If LastTargetHandle Is Nothing Then
            LastTargetHandle = New Global.Game.Animation.ObjectHandle()
        End If
        EntityMarker.Run(LastTargetHandle, EntityMarker.RefreshAction)
        ObjectChecks.Check(LastTargetHandle, ObjectChecks.IsValidCheck)

    End Sub

    ''' <summary>
    ''' Nothing happens unless ModeIndex is above zero.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Friend Sub ProcessTransformations()

        Dim isRandom As Boolean
        Dim historyEmpty As Boolean
        Dim suitChangeFirst As Boolean
        Dim transformation As TTransformationType

        If Not (ModeIndex > 0) Then Return

        isRandom = _currentTransformation = TTransformationType.Fast_suit_change_random
        ' Random mode treats TransformHistory as a queue. When the queue is empty, it is refilled
        ' with both suit-change variants in random order, and the front entry is then taken. For
        ' example, a draw of 0.3 queues Fast_suit_change before fly-up. This call then uses
        ' Fast_suit_change and leaves fly-up queued.
        If isRandom Then
            historyEmpty = GetCount(TransformHistory) = 0
            If historyEmpty Then
                suitChangeFirst = Chance.NextDouble(ChannelHandle, Chance.NextDoubleHandler) < 0.5
                If suitChangeFirst Then
                    TransformHistory.Add(TTransformationType.Fast_suit_change)
                    TransformHistory.Add(TTransformationType.Fast_suit_change_fly_up)
                Else
                    TransformHistory.Add(TTransformationType.Fast_suit_change_fly_up)
                    TransformHistory.Add(TTransformationType.Fast_suit_change)
                End If
            End If
            ' Overwriting _currentTransformation replaces the random marker with a concrete type.
            _currentTransformation = TransformHistory(0)
            RemoveItemAt(TransformHistory, 0)
        End If

        transformation = _currentTransformation
        ' Only None also restarts ModeRunner, using a 100 argument, before its finish action.
        ' Types not listed here do nothing.
        Select Case transformation
            Case TTransformationType.None
                ModeRunner.Start(Me, ModeHandle, False, 100, ModeRunner.StartHandler)
                EntityMarker.Run(Me, EntityMarker.FinishAction)
            Case TTransformationType.Fade_screen
                EntityMarker.Run(Me, EntityMarker.FadeAction)
            Case TTransformationType.Fast_suit_change
                EntityMarker.Run(Me, EntityMarker.SuitChangeAction)
            Case TTransformationType.Fast_suit_change_fly_up
                EntityMarker.Run(Me, EntityMarker.FlyUpAction)
        End Select

    End Sub

End Class
End Namespace
