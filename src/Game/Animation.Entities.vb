Imports System.Collections.Generic
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
#Region "Entities"
        ''' <summary>
        ''' Attaches entity to target's bone (ATTACH_ENTITY_TO_ENTITY): rotationOrder is the order the
        ''' rotation is applied in, fixedRot keeps the entity's rotation fixed to the bone's.
        ''' </summary>
        Public Sub AttachEntityToEntity(entity As Entity, target As Entity, rotationOrder As Integer, boneIndex As Integer, offset As Vector3, rotation As Vector3, p9 As Boolean, softPinning As Boolean, collision As Boolean, isPed As Boolean, syncRot As Boolean, fixedRot As Boolean)
            If entity Is Nothing OrElse target Is Nothing OrElse Not entity.Exists() OrElse Not target.Exists() Then Return
            [Function].Call(Hash.ATTACH_ENTITY_TO_ENTITY, entity, target, boneIndex, offset.X, offset.Y, offset.Z, rotation.X, rotation.Y, rotation.Z, p9, softPinning, collision, isPed, rotationOrder, syncRot, fixedRot)
        End Sub

        ''' <summary>
        ''' Attaches entity to target by physics (ATTACH_ENTITY_TO_ENTITY_PHYSICALLY): the link breaks
        ''' under breakForce (0: never).
        ''' </summary>
        Public Sub AttachEntityToEntityPhysically(entity As Entity, target As Entity, bone1 As Integer, bone2 As Integer, offset1 As Vector3, offset2 As Vector3, rotation As Vector3, p8 As Boolean, breakForce As Double, fixedRot As Boolean, teleport As Boolean, collision As Boolean, p13 As Integer)
            If entity Is Nothing OrElse target Is Nothing OrElse Not entity.Exists() OrElse Not target.Exists() Then Return
            Dim force As Single = If(breakForce <= 0, 1000000.0F, CSng(breakForce))
            [Function].Call(Hash.ATTACH_ENTITY_TO_ENTITY_PHYSICALLY, entity, target, bone1, bone2, offset1.X, offset1.Y, offset1.Z, offset2.X, offset2.Y, offset2.Z, rotation.X, rotation.Y, rotation.Z, force, fixedRot, p8, collision, teleport, p13)
        End Sub

        ''' <summary>Deletes the props of model within radius of position, all but except (which may be Nothing).</summary>
        Public Sub DeleteModelsNear(model As Model, position As Vector3, radius As Double, except As Entity)
            For Each prop As Prop In World.GetNearbyProps(position, CSng(radius), model)
                If prop Is Nothing OrElse Not prop.Exists() Then Continue For
                If except IsNot Nothing AndAlso prop.Handle = except.Handle Then Continue For
                prop.Delete()
            Next
        End Sub

        Private ReadOnly StoredWeapons As New Dictionary(Of Integer, List(Of KeyValuePair(Of WeaponHash, Integer)))

        ''' <summary>Keeps the ped's weapons and their ammo under key (a model change drops them).</summary>
        Public Sub StorePedWeapons(ped As Ped, key As Integer)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            Dim kept As New List(Of KeyValuePair(Of WeaponHash, Integer))
            For Each weapon As WeaponHash In [Enum].GetValues(GetType(WeaponHash))
                If weapon = WeaponHash.Unarmed Then Continue For
                If [Function].Call(Of Boolean)(Hash.HAS_PED_GOT_WEAPON, ped, CInt(weapon), False) Then
                    kept.Add(New KeyValuePair(Of WeaponHash, Integer)(weapon, [Function].Call(Of Integer)(Hash.GET_AMMO_IN_PED_WEAPON, ped, CInt(weapon))))
                End If
            Next
            StoredWeapons(key) = kept
        End Sub

        ''' <summary>Gives the ped back the weapons kept under key.</summary>
        Public Sub GivePedWeapons(ped As Ped, key As Integer)
            If ped Is Nothing OrElse Not ped.Exists() OrElse Not StoredWeapons.ContainsKey(key) Then Return
            For Each kept As KeyValuePair(Of WeaponHash, Integer) In StoredWeapons(key)
                [Function].Call(Hash.GIVE_WEAPON_TO_PED, ped, CInt(kept.Key), kept.Value, False, False)
            Next
        End Sub

        Private Class NoCollisionJob
            Public Entity As Entity
            Public Other As Entity
            Public Until As DateTime
        End Class

        Private ReadOnly NoCollisionJobs As New List(Of NoCollisionJob)

        ''' <summary>
        ''' The two entities do not collide with each other for ms milliseconds (the per-frame work
        ''' keeps them apart until then, or until either is gone).
        ''' </summary>
        Public Sub NoCollisionFor(entity As Entity, other As Entity, ms As Integer)
            If entity Is Nothing OrElse other Is Nothing Then Return
            NoCollisionJobs.RemoveAll(Function(j) j.Entity Is entity AndAlso j.Other Is other)
            Dim job As New NoCollisionJob With {.Entity = entity, .Other = other, .Until = GameNow.AddMilliseconds(ms)}
            NoCollisionJobs.Add(job)
            KeepApart(job)
        End Sub

        Private Sub KeepApart(job As NoCollisionJob)
            job.Entity.SetNoCollision(job.Other, True)
            job.Other.SetNoCollision(job.Entity, True)
        End Sub

        Private Sub UpdateNoCollisionJobs()
            For i As Integer = NoCollisionJobs.Count - 1 To 0 Step -1
                Dim job As NoCollisionJob = NoCollisionJobs(i)
                If GameNow >= job.Until OrElse Not job.Entity.Exists() OrElse Not job.Other.Exists() Then
                    NoCollisionJobs.RemoveAt(i)
                Else
                    KeepApart(job)
                End If
            Next
        End Sub

        Private Class PendingDeletion
            Public Entity As Entity
            Public DueAt As DateTime
            Public Delete As Boolean
        End Class

        Private ReadOnly PendingDeletions As New List(Of PendingDeletion)

        ''' <summary>Cleans the entity up ms from now: deletes it when delete is set, else hands it back to the game.</summary>
        Public Sub DeleteAfter(entity As Entity, ms As Integer, delete As Boolean)
            If entity Is Nothing Then Return
            PendingDeletions.RemoveAll(Function(p) p.Entity Is entity)
            PendingDeletions.Add(New PendingDeletion With {.Entity = entity, .DueAt = GameNow.AddMilliseconds(ms), .Delete = delete})
        End Sub

        Private Sub UpdatePendingDeletions()
            For i As Integer = PendingDeletions.Count - 1 To 0 Step -1
                Dim job As PendingDeletion = PendingDeletions(i)
                If Not job.Entity.Exists() Then
                    PendingDeletions.RemoveAt(i)
                ElseIf GameNow >= job.DueAt Then
                    If job.Delete Then
                        job.Entity.Delete()
                    Else
                        job.Entity.MarkAsNoLongerNeeded()
                    End If
                    PendingDeletions.RemoveAt(i)
                End If
            Next
        End Sub

        ''' <summary>
        ''' A point about distance away from the player in a random direction (plus up to spread more);
        ''' onGround puts it on the ground below.
        ''' </summary>
        Public Function RandomPointNearPlayer(distance As Double, spread As Double, onGround As Boolean) As Vector3
            Dim player As Ped = GTA.Game.Player.Character
            Dim centre As Vector3 = If(player IsNot Nothing AndAlso player.Exists(), player.Position, Vector3.Zero)
            Dim point As Vector3 = centre.Around(CSng(distance + Rng.NextDouble() * spread))
            If onGround Then
                Dim ground As Vector3 = GroundPosition(point + New Vector3(0, 0, 50.0F))
                If ground.Z <> 0 Then point = ground
            End If
            Return point
        End Function
#End Region

#Region "Messages"
        ''' <summary>The file the mod's errors are appended to (beside its ini).</summary>
        Public Function LogPath() As String
            If IniPath <> "" Then Return IO.Path.ChangeExtension(IniPath, ".log")
            Return IO.Path.Combine(IO.Directory.GetCurrentDirectory(), "errors.log")
        End Function

        ''' <summary>Appends a time-stamped line to the mod's error log.</summary>
        Public Sub LogError(text As String)
            Try
                IO.File.AppendAllText(LogPath(), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Shows text as a game notification (blinking when blink is set); toLog also appends it to the
        ''' error log. sender and icon, when given, head the text as "sender: text".
        ''' </summary>
        Public Sub Notify(text As String, blink As Boolean, toLog As Boolean, important As Boolean, sender As String, icon As Integer)
            Dim shown As String = If(String.IsNullOrEmpty(sender), text, sender & ": " & text)
            UI.Notify(shown, blink OrElse important)
            If toLog Then LogError(shown)
        End Sub
#End Region
    End Module
End Namespace
