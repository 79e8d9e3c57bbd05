' Two lookups for a crowd controller. One picks a ped to pair with a given ped. The other reports
' whether a peer controller in the same mode already holds an entity as its candidate. FindPed
' sorts a snapshot of entities into a kept pool and an accepted pool. It then tries targeting,
' then player-level suitability, then the accepted pool, in that order. Both methods read the
' owning Crowds instance through _owner: its id lists and its member controllers. Per-entity
' exceptions are logged and reported, and the scan then moves on to the next entity.
Imports System.Runtime.CompilerServices
Imports GTA
Imports GTA.Math
Imports GTA.Native

Namespace PedTracking
    Partial Public Class PedSystem
        Partial Public Class Crowds
            Partial Public Class CrowdController
#Region "Target, Ped Finding, Target Validity"

                ''' <summary>
                ''' Returns the first ped that passes the ordered fallbacks below, or Nothing.
                ''' Entities that are excluded by id or that fail the existence or action checks are
                ''' never returned.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Private Function FindPed(ByVal o As Ped) As Ped
                    Dim s As Ped
                    Dim entities As List(Of Entity)
                    Dim accepted As List(Of Entity)
                    Dim excludedIds As List(Of Integer)
                    Dim lastIndex As Integer

                    entities = New List(Of Entity)
                    accepted = New List(Of Entity)
                    ' Works on a copy of the holder's entities, so removing items below does not
                    ' alter the holder's own collection.
                    entities.AddRange(CType(Holder45.GetAll(Holder45.Holder45Slot01), IEnumerable(Of Entity)))
                    lastIndex = CountEntities(entities) - 1

                    ' The loop runs backwards so that removing the current index never shifts
                    ' entries that have not been visited yet. As a result, accepted gets entities
                    ' in reverse of their snapshot order. For example, snapshot A,B,C, all
                    ' accepted, yields C,B,A.
                    For index As Integer = lastIndex To 0 Step -1
                        Try
                            Dim current As Entity = entities(index)
                            Dim eligible As Boolean = EntityChecks.Test(current, EntityChecks.ExistsCheck) AndAlso ActionCheck.Test(current, ActionCheck.DefaultKey)
                            If eligible Then
                                ' Peds that fail the object check are dropped from every later
                                ' pass.
                                Dim discard As Boolean = EntityChecks.Test(current, EntityChecks.PedCheck) AndAlso Not ObjectChecks.Test(CType(current, Ped), ObjectChecks.DefaultKey)
                                If discard Then
                                    entities.RemoveAt(index)
                                Else
                                    ' Filter-accepted entities leave the main list. They are only
                                    ' offered in the final fallback, after both other passes.
                                    Dim isAccepted As Boolean = EntityFilter.Accept(Me, current, EntityFilter.DefaultKey)
                                    If isAccepted Then
                                        RemoveEntityAt(entities, index)
                                        accepted.Add(current)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ErrorLogger.Log(ex, ErrorLogger.DefaultKey)
                            Diagnostics2.Report(Diagnostics2.DefaultKey)
                        End Try
                    Next

                    ' The exclusion list depends on mode. IsActive takes precedence and uses the
                    ' owner's loaded ids. Otherwise IsActive2 uses its known ids. With neither
                    ' mode set, nothing is excluded.
                    excludedIds = New List(Of Integer)
                    If IsActive Then
                        excludedIds.AddRange(CType(CType(_owner, Crowds)._loadedIds, IEnumerable(Of Integer)))
                    ElseIf IsActive2 Then
                        excludedIds.AddRange(CType(CType(_owner, Crowds)._knownIds, IEnumerable(Of Integer)))
                    End If

                    For Each current As Entity In entities
                        Try
                            Dim eligible As Boolean = EntityChecks.Test(current, EntityChecks.ExistsCheck) AndAlso Not excludedIds.Contains(EntityKeys.GetValue(current, EntityKeys.HandleKey)) AndAlso ActionCheck.Test(current, ActionCheck.DefaultKey)
                            If eligible Then
                                ' An entity qualifies if o can target it, or if it is a ped that
                                ' can see o. The first qualifying entity in list order wins.
                                Dim targetable As Boolean = Targeting.CanTarget(o, current, 1, Targeting.DefaultKey) OrElse (EntityChecks.Test(current, EntityChecks.PedCheck) AndAlso Visibility.CanSee(CType(current, Ped), o, Visibility.DefaultKey))
                                If targetable Then
                                    s = CType(current, Ped)
                                    Return s
                                End If
                            End If
                        Catch ex As Exception
                            ErrorLogger.Log(ex, ErrorLogger.DefaultKey)
                            Diagnostics2.Report(Diagnostics2.DefaultKey)
                        End Try
                    Next

                    ' This second fallback runs only in the IsActive mode.
                    If IsActive Then
                        For Each current As Entity In entities
                            Try
                                Dim eligible As Boolean = EntityChecks.Test(current, EntityChecks.ExistsCheck) AndAlso Not excludedIds.Contains(EntityKeys.GetValue(current, EntityKeys.HandleKey)) AndAlso ActionCheck.Test(current, ActionCheck.DefaultKey)
                                If eligible Then
                                    ' It requires the player's level value to be above zero. At
                                    ' zero or below, this pass can return nothing.
                                    Dim suitable As Boolean = EntityChecks.Test(current, EntityChecks.PedCheck) AndAlso EntityKeys.GetValue(GameWorld.GetPlayer(GameWorld.DefaultKey), EntityKeys.LevelKey) > 0 AndAlso EntityChecks.Test(current, EntityChecks.ExtraCheck)
                                    If suitable Then
                                        s = CType(current, Ped)
                                        Return s
                                    End If
                                End If
                            Catch ex As Exception
                                ErrorLogger.Log(ex, ErrorLogger.DefaultKey)
                                Diagnostics2.Report(Diagnostics2.DefaultKey)
                            End Try
                        Next
                    End If

                    ' This last resort reuses the same existence, exclusion and action checks. It
                    ' has no Try, so an exception here propagates to the caller.
                    For Each current As Entity In accepted
                        Dim eligible As Boolean = EntityChecks.Test(current, EntityChecks.ExistsCheck) AndAlso Not excludedIds.Contains(EntityKeys.GetValue(current, EntityKeys.HandleKey)) AndAlso ActionCheck.Test(current, ActionCheck.DefaultKey)
                        If eligible Then
                            s = CType(current, Ped)
                            Return s
                        End If
                    Next

                    ' Reached when no pass found a candidate.
                    s = Nothing
                    Return s
                End Function

                ''' <summary>
                ''' Returns True when another controller in the same mode has o as its candidate and
                ''' o's range value is under 500.
                ''' </summary>
                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Function IsWithinRange(ByVal o As Entity) As Boolean
                    Dim s As Boolean
                    Dim controllers As List(Of CrowdController)

                    controllers = New List(Of CrowdController)
                    For Each other As CrowdController In CType(_owner, Crowds)._members
                        Dim sameMode As Boolean
                        ' A controller counts as same mode when both share IsActive or both share
                        ' IsActive2. For example, a controller with only IsActive never matches
                        ' one with only IsActive2.
                        If (IsActive AndAlso other.IsActive) OrElse (IsActive2 AndAlso other.IsActive2) Then
                            sameMode = True
                        ElseIf IsActive OrElse IsActive2 Then
                            sameMode = False
                        Else
                            ' A controller with neither flag is grouped only with others that also
                            ' have neither flag.
                            sameMode = Not other.IsActive AndAlso Not other.IsActive2
                        End If
                        If sameMode Then
                            controllers.Add(other)
                        End If
                    Next

                    For Each other As CrowdController In controllers
                        Try
                            ' Skips itself, so its own candidate never counts as a conflict.
                            Dim different As Boolean = other IsNot Me
                            If different Then
                                ' Range 499 with a matching candidate returns True. Range 500 or
                                ' more is not counted, even when the candidates match.
                                Dim near As Boolean = EntityComparer.Compare(CType(other.Candidate, Entity), o, EntityComparer.DefaultKey) AndAlso EntityKeys.GetValue(o, EntityKeys.RangeKey) < 500
                                If near Then
                                    s = True
                                    Return s
                                End If
                            End If
                        Catch ex As Exception
                            ErrorLogger.Log(ex, ErrorLogger.DefaultKey)
                            Diagnostics2.Report(Diagnostics2.DefaultKey)
                        End Try
                    Next

                    ' No peer matched, or every comparison threw and was logged.
                    s = False
                    Return s
                End Function
#End Region
            End Class
        End Class
    End Class
End Namespace
