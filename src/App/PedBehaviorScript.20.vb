' Drives one step of a moving effect for a ped record, so it is meant to be called repeatedly.
' While IsPending is set, each call waits for Actor to exist. Once it does, the call attaches
' Actor at Origin, derives a unit Offset from the target's facing, creates two coloured effects
' and stamps LastCheck. Later calls advance Origin and probe for collisions. Every way the
' sequence ends goes through the catch block, which releases the actor, removes the effects and
' rethrows.
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports System.Media
Imports GTA.Native.Function


Namespace App
Partial Public Class PedBehaviorScript
	Inherits Script


	Partial Friend Class PedRecord



        Public Sub RunSequence()
			Try
				Dim s = IsPending

				If s Then

					' The flag holds whether Actor exists, so until it does each call only checks
					' the request status.
					Dim dead As Boolean = Entity.Exists(Actor)

					If dead Then
						IsPending = False
						Actor.FreezePosition = False
						Actor.AttachTo(Global.Game.Animation.EffectAnchor, 0, Global.Game.Animation.EffectAnchor.GetOffsetFromWorldCoords(Origin), Vector3.Zero)

						Dim by As Vector3 = NativeLerp.Rotate((DirectCast(Target, Entity).GetOffsetInWorldCoords(Vector3.RelativeFront) - DirectCast(Target, Entity).GetOffsetInWorldCoords(Vector3.Zero)).Normalized, 0) + New Vector3(-2.8F, 0F, 3F)
						Offset = Vector3.Normalize(by)

						[Handles].Add(ya.klo(Actor, "", "", Vector3.Zero, Vector3.Zero, 0.0001, 5, False, 1500, GTA.Game.Player.Character, -1, -1, True, ya.kln))
						[Handles].Add(ya.klo(Actor, "", "", Vector3.Zero, Vector3.Zero, 0.35, 0.5, False, 1500, GTA.Game.Player.Character, -1, -1, True, ya.kln))

						ParticleRenderer.SetColour([Handles](0), 50, 255, 50)
						ParticleRenderer.SetColour([Handles](1), 50, 200, 50)

						LastCheck = DateTime.Now
					Else
						' Any status other than Pending or Success ends the sequence through the
						' catch block.
						Dim failed As Boolean = DirectCast(PendingRequest, Global.Game.Animation.EntityHolder).Status <> Global.Game.Animation.EntityHolder.TStatus.Pending AndAlso DirectCast(PendingRequest, Global.Game.Animation.EntityHolder).Status <> Global.Game.Animation.EntityHolder.TStatus.Success

						If failed Then
							PendingRequest = Nothing
							Throw New Exception("")
						End If
					End If

					Return
				End If

				Dim current As DateTime = DateTime.Now
				Dim span As TimeSpan = current.Subtract(LastCheck)
				Dim o As Double = span.TotalMilliseconds

				' LastCheck is only set when the actor is first attached, so movement lasts at
				' most 1000 ms in total.
				Dim active As Boolean = o < 1000
				If Not active Then Throw New Exception("")

				' Offset is a unit vector, so each call moves Origin 2 units; ten calls move it 20
				' units.
				Origin = Origin + Offset * 2.0F
				Actor.AttachTo(Global.Game.Animation.EffectAnchor, 0, Global.Game.Animation.EffectAnchor.GetOffsetFromWorldCoords(Origin), Vector3.Zero)

				' Hits within 1 unit of the target's position are ignored, and a 0.2-radius
				' capsule at Origin is the fallback probe.
				Dim ct = World.Raycast(Origin, Origin + Offset * 0.3F, IntersectOptions.Everything, DirectCast(Target, Entity))

				Dim add As New List(Of Vector3)

				Dim hitPoint As Vector3
				Dim found As Boolean = False
				If ct.DitHitAnything Then
					hitPoint = ct.HitCoords
					found = hitPoint.DistanceTo(DirectCast(Target, Entity).Position) > 1.0F
				End If

				If found Then
					add.Add(ct.HitCoords)
				Else
					ct = World.RaycastCapsule(Origin, Origin, 0.2F, IntersectOptions.Everything, DirectCast(Target, Entity))

					Dim found2 As Boolean = False
					If ct.DitHitAnything Then
						hitPoint = ct.HitCoords
						found2 = hitPoint.DistanceTo(DirectCast(Target, Entity).Position) > 1.0F
					End If

					If found2 Then add.Add(ct.HitCoords)
				End If

				For Each i As Vector3 In add
					ApplySweep(i, True, False)
				Next

				' After any sweep, throwing ends the sequence.
				If GetPointCount(add) > 0 Then Throw New Exception("")

			Catch ex As Exception

				' The pending request goes back to ObjectRecords before the actor is unfrozen and
				' reattached, and the rethrow tells the caller that the sequence has ended.
				If Entity.Exists(Actor) Then
					If PendingRequest IsNot Nothing Then ObjectRecords.Add(DirectCast(PendingRequest, Global.Game.Animation.EntityHolder))
					Actor.FreezePosition = False
					Actor.AttachTo(Global.Game.Animation.EffectAnchor, 0)
				End If

				For Each handle As Integer In [Handles]
					If handle <> -1 Then Global.Game.Animation.RemoveEffect(handle)
				Next

				Throw New Exception(ex.Message)
			End Try

        End Sub

	End Class


End Class
End Namespace
