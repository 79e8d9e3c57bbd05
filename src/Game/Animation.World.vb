Imports System.Drawing
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
#Region "Vehicles and peds"
        ''' <summary>
        ''' Dents the vehicle where position is (SET_VEHICLE_DAMAGE with damage × scale over radius)
        ''' and takes engineDamage off its engine and damage × bodyFraction off its body.
        ''' </summary>
        Public Sub DamageVehicle(vehicle As Vehicle, position As Vector3, damage As Double, radius As Double, engineDamage As Double, scale As Double, bodyFraction As Double)
            If vehicle Is Nothing OrElse Not vehicle.Exists() Then Return
            Dim offset As Vector3 = vehicle.GetOffsetFromWorldCoords(position)
            [Function].Call(Hash.SET_VEHICLE_DAMAGE, vehicle, offset.X, offset.Y, offset.Z, CSng(damage * scale), CSng(radius), True)
            If engineDamage <> 0 Then vehicle.EngineHealth -= CSng(engineDamage)
            If bodyFraction <> 0 Then vehicle.BodyHealth -= CSng(damage * bodyFraction)
        End Sub

        ''' <summary>Takes the given amounts off a vehicle's engine, body and petrol tank health.</summary>
        Public Sub ReduceVehicleHealth(entity As Entity, engine As Integer, body As Integer, petrolTank As Integer)
            If entity Is Nothing OrElse Not entity.Exists() OrElse Not TypeOf entity Is Vehicle Then Return
            Dim vehicle As Vehicle = CType(entity, Vehicle)
            vehicle.EngineHealth -= engine
            vehicle.BodyHealth -= body
            vehicle.PetrolTankHealth -= petrolTank
        End Sub

        ''' <summary>Sets a component of the ped's outfit (SET_PED_COMPONENT_VARIATION).</summary>
        Public Sub SetPedComponentVariation(ped As Ped, component As pedDrawableID, drawable As Integer, texture As Integer, palette As Integer)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            [Function].Call(Hash.SET_PED_COMPONENT_VARIATION, ped, CInt(component), drawable, texture, palette)
        End Sub

        ''' <summary>Puts a named damage pack (blood, cuts) on the ped (APPLY_PED_DAMAGE_PACK).</summary>
        Public Sub ApplyDamagePack(ped As Ped, pack As String, damage As Double, multiplier As Double)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            [Function].Call(Hash.APPLY_PED_DAMAGE_PACK, ped, pack, CSng(damage), CSng(multiplier))
        End Sub

        ''' <summary>Makes the ped say a line of ambient speech; volume 1 is normal, above 1 shouted.</summary>
        Public Sub PlaySpeech(ped As Ped, speech As String, volume As Double)
            If ped Is Nothing OrElse Not ped.Exists() Then Return
            [Function].Call(Hash._PLAY_AMBIENT_SPEECH1, ped, speech, If(volume > 1.0, "SPEECH_PARAMS_SHOUTED", "SPEECH_PARAMS_FORCE"))
        End Sub

        ''' <summary>The nearest road node to position (GET_CLOSEST_VEHICLE_NODE), or position when there is none.</summary>
        Public Function GetNearestStreetNode(position As Vector3, type As streetType, p3 As Double, p4 As Double) As Vector3
            Dim node As New OutputArgument()
            If [Function].Call(Of Boolean)(Hash.GET_CLOSEST_VEHICLE_NODE, position.X, position.Y, position.Z, node, CInt(type), CSng(p3), CSng(p4)) Then
                Return node.GetResult(Of Vector3)()
            End If
            Return position
        End Function
#End Region

#Region "Camera, screen and sound ids"
        ''' <summary>The direction the gameplay camera looks in; flat drops the up part, reverse turns it round.</summary>
        Public Function CameraDirection(flat As Boolean, reverse As Boolean) As Vector3
            Dim direction As Vector3 = GameplayCamera.Direction
            If flat Then direction = New Vector3(direction.X, direction.Y, 0.0F).Normalized
            If reverse Then direction = -direction
            Return direction
        End Function

        ''' <summary>Sets a screen filter (timecycle modifier) with its strength.</summary>
        Public Sub SetTimecycleModifier(name As String, strength As Double)
            [Function].Call(Hash.SET_TIMECYCLE_MODIFIER, name)
            [Function].Call(Hash.SET_TIMECYCLE_MODIFIER_STRENGTH, CSng(strength))
        End Sub

        ''' <summary>Stops the gameplay camera's shaking, at once when instant is set.</summary>
        Public Sub StopGameplayCamShaking(instant As Boolean)
            [Function].Call(Hash.STOP_GAMEPLAY_CAM_SHAKING, instant)
        End Sub

        ''' <summary>Gets a free sound id from the game (GET_SOUND_ID).</summary>
        Public Sub GetSoundId(ByRef soundId As Integer)
            soundId = [Function].Call(Of Integer)(Hash.GET_SOUND_ID)
        End Sub

        ''' <summary>
        ''' Draws text at a world position (shifted by screenOffset, 0..1 of the screen) when the point is
        ''' on screen.
        ''' </summary>
        Public Sub DrawText3D(text As String, position As Vector3, screenOffset As Vector2, color As Color, centre As Boolean, outline As Boolean, scale As Double, font As Integer, dropShadow As Boolean)
            Dim point As Point = UI.WorldToScreen(position)
            If point.X = 0 AndAlso point.Y = 0 Then Return
            Dim at As New Point(point.X + CInt(screenOffset.X * UI.WIDTH), point.Y + CInt(screenOffset.Y * UI.HEIGHT))
            Dim label As New UIText(text, at, CSng(scale), color, CType(font, GTA.Font), centre)
            label.Outline = outline
            label.Shadow = dropShadow
            label.Draw()
        End Sub
#End Region
    End Module
End Namespace
