' Both functions scan the entities in Holder45 slot 01 and return a list holding the first entity
' that passes EntityChecks Check1 and Check2, ActionCheck Mode1, and a lookup of its KeyKind1 key
' in the owning Crowds' id sets. The two functions differ only in which flag gates which set. Any
' exception on one entity is logged and reported, and the scan moves on.
Imports GTA

Namespace PedTracking
Partial Public Class PedSystem
    Partial Public Class Crowds
        Partial Public Class CrowdController

            Private Function GatherPedsAny() As List(Of Ped)
                Dim peds As New List(Of Ped)
                For Each entity As Entity In Holder45.GetEntities(Holder45.Holder45Slot01)
                    Try
                        ' IsActive gates _loadedIds and IsActive2 gates _knownIds; if _owner is
                        ' not a Crowds, the DirectCast throws and the Catch skips that entity.
                        If (EntityChecks.Matches(entity, EntityChecks.Check1) AndAlso EntityChecks.Matches(entity, EntityChecks.Check2) AndAlso ActionCheck.Passes(entity, ActionCheck.Mode1) AndAlso ((IsActive AndAlso DirectCast(_owner, Crowds)._loadedIds.Contains(EntityKeys.GetKey(entity, EntityKeys.KeyKind1))) OrElse (IsActive2 AndAlso DirectCast(_owner, Crowds)._knownIds.Contains(EntityKeys.GetKey(entity, EntityKeys.KeyKind1))))) Then
                            peds.Add(CType(entity, Ped))
                            ' Stopping at the first match means the list holds zero or one ped, so
                            ' an empty list means nothing qualified.
                            Exit For
                        End If
                    Catch ex As Exception
                        ErrorLogger.Log(ex, ErrorLogger.DefaultLevel)
                        Diagnostics2.Report(Diagnostics2.DefaultCode)
                    End Try
                Next
                Return peds
            End Function

            Friend Function GatherPedsRanked() As List(Of Ped)
                Dim peds As New List(Of Ped)
                For Each entity As Entity In Holder45.GetEntities(Holder45.Holder45Slot01)
                    Try
                        ' The flags swap roles here: IsActive2 gates _loadedIds, while IsActive
                        ' gates both _knownIds and _drawIds.
                        If ((EntityChecks.Matches(entity, EntityChecks.Check1) AndAlso EntityChecks.Matches(entity, EntityChecks.Check2) AndAlso ActionCheck.Passes(entity, ActionCheck.Mode1)) AndAlso ((IsActive2 AndAlso DirectCast(_owner, Crowds)._loadedIds.Contains(EntityKeys.GetKey(entity, EntityKeys.KeyKind1))) OrElse (IsActive AndAlso DirectCast(_owner, Crowds)._knownIds.Contains(EntityKeys.GetKey(entity, EntityKeys.KeyKind1))) OrElse (IsActive AndAlso DirectCast(_owner, Crowds)._drawIds.Contains(EntityKeys.GetKey(entity, EntityKeys.KeyKind1))))) Then
                            peds.Add(CType(entity, Ped))
                            Exit For
                        End If
                    Catch ex As Exception
                        ErrorLogger.Log(ex, ErrorLogger.DefaultLevel)
                        Diagnostics2.Report(Diagnostics2.DefaultCode)
                    End Try
                Next
                Return peds
            End Function
        End Class
    End Class
End Class
End Namespace
