Imports System.Collections.Generic
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
        ''' <summary>
        ''' Follows an entity that was sent flying by owner. Every Rate seconds UpdateAll checks it:
        ''' when it has hit something while faster than Scale (m/s), IsPending is raised for the
        ''' caller to consume. The record is finished, and leaves the list, when the entity or the
        ''' owner is gone, or the entity is farther than Range from the owner.
        ''' </summary>
        Public Class BlipRecord
            Public ReadOnly Entity As Entity
            Public ReadOnly Owner As Entity
            Public Range As Double = 25.0
            Public Scale As Double = 1.0
            Public Rate As Double = 0.25
            Public IsPending As Boolean
            Public IsFinished As Boolean
            Private _lastCheck As DateTime = DateTime.MinValue

            Public Sub New(entity As Entity, owner As Entity)
                Me.Entity = entity
                Me.Owner = owner
            End Sub

            Public Sub Update()
                If IsFinished Then Return
                If Entity Is Nothing OrElse Not Entity.Exists() OrElse Owner Is Nothing OrElse Not Owner.Exists() Then
                    IsFinished = True
                    Return
                End If
                If Entity.Position.DistanceTo(Owner.Position) > Range Then
                    IsFinished = True
                    Return
                End If
                If GameNow.Subtract(_lastCheck).TotalMilliseconds < Rate * 1000.0 Then Return
                _lastCheck = GameNow
                If [Function].Call(Of Boolean)(Hash.HAS_ENTITY_COLLIDED_WITH_ANYTHING, Entity) AndAlso Entity.Velocity.Length() > Scale Then
                    IsPending = True
                End If
            End Sub

            ''' <summary>Updates every record of the list and drops the finished ones.</summary>
            Public Shared Sub UpdateAll(records As List(Of BlipRecord))
                If records Is Nothing Then Return
                For i As Integer = records.Count - 1 To 0 Step -1
                    Dim record As BlipRecord = records(i)
                    If record Is Nothing Then
                        records.RemoveAt(i)
                        Continue For
                    End If
                    record.Update()
                    If record.IsFinished Then records.RemoveAt(i)
                Next
            End Sub
        End Class
    End Module
End Namespace
