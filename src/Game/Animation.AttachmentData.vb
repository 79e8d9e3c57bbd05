Imports System.Collections.Generic
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
        ''' <summary>
        ''' A push: Force is applied to the entity (at Bone) every frame for Duration ms. A ped pushed
        ''' with IsOverThreshold set is knocked over for the push and Charge seconds more; when the
        ''' entity hits something during the push it takes Combo damage, once.
        ''' </summary>
        Public Class AttachmentData
            Public ReadOnly Entity As Entity
            Public ReadOnly Force As Vector3
            Public ReadOnly Duration As Integer
            Public ReadOnly Bone As Bone
            Public ReadOnly Tag As String
            Public IsOverThreshold As Boolean
            Public Charge As Double
            Public Combo As Integer
            Private ReadOnly _startedAt As DateTime = GameNow
            Private _knockedOver As Boolean
            Private _hit As Boolean

            Private Shared ReadOnly Active As New List(Of AttachmentData)

            Public Sub New(entity As Entity, force As Vector3, duration As Integer, bone As Bone, tag As String)
                Me.Entity = entity
                Me.Force = force
                Me.Duration = duration
                Me.Bone = bone
                Me.Tag = tag
                If entity Is Nothing OrElse Not entity.Exists() Then Return
                Push()
                Active.Add(Me)
            End Sub

            ''' <summary>Builds the push (the same as New).</summary>
            Public Shared Function Create(entity As Entity, force As Vector3, duration As Integer, bone As Bone, tag As String) As AttachmentData
                Return New AttachmentData(entity, force, duration, bone, tag)
            End Function

            Private Sub Push()
                Dim boneIndex As Integer = 0
                If TypeOf Entity Is Ped Then boneIndex = [Function].Call(Of Integer)(Hash.GET_PED_BONE_INDEX, Entity, CInt(Bone))
                [Function].Call(Hash.APPLY_FORCE_TO_ENTITY, Entity, 1, Force.X, Force.Y, Force.Z, 0.0F, 0.0F, 0.0F, boneIndex, False, True, True, False, True)
            End Sub

            ''' <summary>One frame of the push; False once it is over.</summary>
            Public Function Update() As Boolean
                If Entity Is Nothing OrElse Not Entity.Exists() Then Return False
                Dim elapsed As Double = GameNow.Subtract(_startedAt).TotalMilliseconds
                If elapsed > Duration Then Return False
                If IsOverThreshold AndAlso Not _knockedOver AndAlso TypeOf Entity Is Ped Then
                    _knockedOver = True
                    Dim time As Integer = CInt(Duration + Charge * 1000.0)
                    Ragdoll(CType(Entity, Ped), time, time, TRagdollType.death, True, True, False)
                End If
                Push()
                If Not _hit AndAlso Combo > 0 AndAlso elapsed > 50 AndAlso [Function].Call(Of Boolean)(Hash.HAS_ENTITY_COLLIDED_WITH_ANYTHING, Entity) Then
                    _hit = True
                    Entity.Health -= Combo
                End If
                Return True
            End Function

            Friend Shared Sub UpdateAll()
                For i As Integer = Active.Count - 1 To 0 Step -1
                    If Not Active(i).Update() Then Active.RemoveAt(i)
                Next
            End Sub
        End Class
    End Module
End Namespace
