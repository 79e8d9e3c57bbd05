Imports System.Collections.Generic
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace Game
    Partial Module Animation
        ''' <summary>
        ''' The entities (mostly vehicles) that a ped has struck or is carrying, with their handles in
        ''' flc. Update follows each one: once it is neither carried nor held any more and hits
        ''' something at speed it takes the crash (an explosion when explode is set, else damage where
        ''' it hit); an entity leaves the list when it is gone, has come to rest, or after ten seconds.
        ''' </summary>
        Public Class dv
            ''' <summary>The handles of the entities being followed.</summary>
            Public flc As New List(Of Integer)
            Private ReadOnly _entries As New List(Of Entry)

            Private Class Entry
                Public Entity As Entity
                Public Owner As Ped
                Public Carried As Boolean
                Public Explode As Boolean
                Public OnImpact As Object
                Public Since As DateTime
                Public RestingSince As DateTime = DateTime.MaxValue
            End Class

            ''' <summary>Starts following entity, struck or carried by owner.</summary>
            Public Sub Register(entity As Entity, owner As Ped, carried As Boolean, explode As Boolean, onImpact As Object)
                If entity Is Nothing OrElse Not entity.Exists() Then Return
                For Each e As Entry In _entries
                    If e.Entity.Handle = entity.Handle Then
                        e.Owner = owner
                        e.Carried = carried
                        e.Explode = explode
                        e.OnImpact = onImpact
                        e.Since = GameNow
                        Return
                    End If
                Next
                _entries.Add(New Entry With {.Entity = entity, .Owner = owner, .Carried = carried, .Explode = explode, .OnImpact = onImpact, .Since = GameNow})
                flc.Add(entity.Handle)
            End Sub

            Public Sub Update()
                For i As Integer = _entries.Count - 1 To 0 Step -1
                    Dim e As Entry = _entries(i)
                    Dim done As Boolean = Not e.Entity.Exists() OrElse GameNow.Subtract(e.Since).TotalSeconds > 10
                    If Not done Then
                        Dim held As Boolean = e.Carried AndAlso e.Owner IsNot Nothing AndAlso e.Owner.Exists() AndAlso [Function].Call(Of Boolean)(Hash.IS_ENTITY_ATTACHED_TO_ENTITY, e.Owner, e.Entity)
                        If held Then
                            e.Since = GameNow
                        ElseIf e.Entity.Velocity.Length() > 5.0F AndAlso [Function].Call(Of Boolean)(Hash.HAS_ENTITY_COLLIDED_WITH_ANYTHING, e.Entity) Then
                            If e.Explode Then
                                AddExplosion(e.Entity.Position, TExplosionType.Bike, 1.0, 0.5, True, False, e.Owner)
                            ElseIf TypeOf e.Entity Is Vehicle Then
                                [Function].Call(Hash.SET_VEHICLE_DAMAGE, e.Entity, 0.0F, 0.0F, 0.0F, 200.0F, 200.0F, True)
                            End If
                            If TypeOf e.OnImpact Is Action(Of Entity) Then CType(e.OnImpact, Action(Of Entity))(e.Entity)
                            done = True
                        ElseIf e.Entity.Velocity.Length() < 0.5F Then
                            If e.RestingSince = DateTime.MaxValue Then e.RestingSince = GameNow
                            done = GameNow.Subtract(e.RestingSince).TotalMilliseconds > 1000
                        Else
                            e.RestingSince = DateTime.MaxValue
                        End If
                    End If
                    If done Then
                        flc.Remove(e.Entity.Handle)
                        _entries.RemoveAt(i)
                    End If
                Next
            End Sub
        End Class
    End Module
End Namespace
