' Keeps per-instance records of peds that were hit and of tracked ped pairs, and answers lookups
' against them. RegisterHit adds each target's entity key to _detectedIds once, creates a BodyHit,
' appends it to Hits and can also fill _detectedPeds. The lookup methods scan _entries (PedEntry
' pairs) or Hits in list order and return the first match found with EntityComparer.imp. Shared
' helpers take lists typed as Object and cast them back to their concrete list type. Each PedEntry
' keeps its owning PedEffects so that WriteRecord can set that owner's _alarmed flag.
Imports GTA

Namespace Menu
    Partial Public Class ScriptHost
        Partial Public Class Incidents
            Partial Public Class PedEffects
                ''' <summary>
                ''' Holds the shared PedEffects as Object; GetInstance casts it back, and
                ''' HasNoInstance reports whether it is still Nothing.
                ''' </summary>
                Friend Shared Instance As Object

                ''' <summary>
                ''' Returns Nothing, with no state changed, when Enabled is off, when the Holder04
                ''' check returns False, or when the target's key is already in _detectedIds. This
                ''' means a ped yields at most one BodyHit for as long as its key stays in that set.
                ''' </summary>
                Public Function RegisterHit(ByVal target As Ped, ByVal trackPeds As Boolean) As BodyHit
                    If Enabled = False Then
                        Return Nothing
                    End If
                    Dim blocked As Boolean = Not Holder04.llq(Me, Holder04.Holder04Slot19)
                    If blocked = True Then
                        Return Nothing
                    End If
                    Dim known As Boolean = _detectedIds.Contains(EntityKeys.jcr(target, EntityKeys.jbx))
                    If known = True Then
                        Return Nothing
                    End If
                    ' The key is recorded before the BodyHit is built, so a later call for the
                    ' same ped returns Nothing even if this call fails after this point.
                    _detectedIds.Add(EntityKeys.jcr(target, EntityKeys.jbx))
                    Dim hit As BodyHit = New BodyHit(target, Me)
                    Hits.Add(hit)
                    ' Adds two items to _detectedPeds for each registered hit: the target, then
                    ' the hit's Host.
                    If trackPeds = True Then
                        _detectedPeds.Add(target)
                        _detectedPeds.Add(CType(hit.Host, Ped))
                    End If
                    Return hit
                End Function

                ''' <summary>
                ''' True only for entities that pass the iio check with iig and then appear as
                ''' PrimaryPed or SecondaryPed in some entry; any other entity gives False.
                ''' </summary>
                Public Function HasTarget(ByVal entity As Entity) As Boolean
                    If EntityChecks.iio(entity, EntityChecks.iig) = True Then
                        If FindTargetForPed(CType(entity, Ped)) IsNot Nothing Then Return True
                    End If
                    Return False
                End Function

                ''' <summary>
                ''' FindTrackedEntry matches on SecondaryPed alone, so the result is the comparison
                ''' on the first entry whose SecondaryPed matches; False when no entry matches.
                ''' </summary>
                Public Function IsTracked(ByVal target As Ped) As Boolean
                    Dim entry As PedEntry = FindTrackedEntry(target)
                    If entry Is Nothing = False Then
                        Return EntityComparer.imp(CType(entry.SecondaryPed, Entity), target, EntityComparer.iml)
                    End If
                    Return False
                End Function

                ''' <summary>
                ''' Checks PrimaryPed before SecondaryPed within each entry and returns the first
                ''' entry in _entries order that matches either one.
                ''' </summary>
                Private Function FindTargetForPed(ByVal target As Ped) As PedEntry
                    For Each rng_Ped As PedEntry In _entries
                        If EntityComparer.imp(CType(rng_Ped.PrimaryPed, Entity), target, EntityComparer.iml) OrElse EntityComparer.imp(CType(rng_Ped.SecondaryPed, Entity), target, EntityComparer.iml) Then
                            Return rng_Ped
                        End If
                    Next
                    Return Nothing
                End Function

                Private Function FindTrackedEntry(ByVal target As Ped) As PedEntry
                    For Each rng_Ped As PedEntry In _entries
                        If EntityComparer.imp(CType(rng_Ped.SecondaryPed, Entity), target, EntityComparer.iml) = True Then
                            Return rng_Ped
                        End If
                    Next
                    Return Nothing
                End Function

                ''' <summary>
                ''' True only when the entity passes the ped check and Holder39.ltv finds a BodyHit
                ''' for it; the hit's fields are not compared.
                ''' </summary>
                Public Function HasHit(ByVal entity As Entity) As Boolean
                    If EntityChecks.iio(entity, EntityChecks.iig) = True Then
                        If Holder39.ltv(Me, CType(entity, Ped), Holder39.Holder39Slot01) IsNot Nothing = True Then
                            Return True
                        End If
                    End If
                    Return False
                End Function

                ''' <summary>
                ''' For a ped with a BodyHit, returns True if the hit's Attachee is the entity and
                ''' otherwise returns the Host comparison. For an entity that fails the check, or a
                ''' ped with no hit, rng_aaa stays Nothing and the result is False.
                ''' </summary>
                Public Function MatchesAnyHit(ByVal entity As Entity) As Boolean
                    Dim isPed As Boolean = EntityChecks.iio(entity, EntityChecks.iig)
                    Dim rng_aaa As BodyHit = Nothing
                    If isPed = True Then
                        rng_aaa = Holder39.ltv(Me, CType(entity, Ped), Holder39.Holder39Slot01)
                        If rng_aaa IsNot Nothing = True Then
                            If EntityComparer.imp(CType(rng_aaa.Attachee, Entity), entity, EntityComparer.iml) = True Then
                                Return True
                            End If
                        End If
                    End If
                    Dim rng As Boolean
                    If rng_aaa Is Nothing = False Then
                        rng = EntityComparer.imp(CType(rng_aaa.Host, Entity), entity, EntityComparer.iml)
                    Else
                        rng = False
                    End If
                    Return rng
                End Function

                ''' <summary>
                ''' Matches on Anchor or Host and returns the first such hit in Hits order, or
                ''' Nothing.
                ''' </summary>
                Friend Function FindHit(ByVal target As Ped) As BodyHit
                    For Each hit As BodyHit In Hits
                        If EntityComparer.imp(CType(hit.Anchor, Entity), target, EntityComparer.iml) OrElse EntityComparer.imp(CType(hit.Host, Entity), target, EntityComparer.iml) Then
                            Return hit
                        End If
                    Next
                    Return Nothing
                End Function

                Friend Shared Function HasNoInstance() As Boolean
                    Return Instance Is Nothing
                End Function

                Friend Shared Function GetInstance() As PedEffects
                    Return CType(Instance, PedEffects)
                End Function

                ''' <summary>
                ''' Each helper casts its Object argument to one fixed list type, so passing a list
                ''' of a different type throws InvalidCastException. The RemoveAt helpers also throw
                ''' for an index outside 0 to Count - 1.
                ''' </summary>
                Friend Shared Sub RemoveHitAt(ByVal list As Object, ByVal index As Integer)
                    CType(list, List(Of BodyHit)).RemoveAt(index)
                End Sub

                Friend Shared Sub RemovePedAt(ByVal list As Object, ByVal index As Integer)
                    CType(list, List(Of Ped)).RemoveAt(index)
                End Sub

                Friend Shared Function GetPedCount(ByVal list As Object) As Integer
                    Return CType(list, List(Of Ped)).Count
                End Function

                Friend Shared Sub ClearTargets(ByVal list As Object)
                    CType(list, List(Of PedEntry)).Clear()
                End Sub

                Friend Shared Function GetHitCount(ByVal list As Object) As Integer
                    Return CType(list, List(Of BodyHit)).Count
                End Function

                Friend Shared Sub ClearHits(ByVal list As Object)
                    CType(list, List(Of BodyHit)).Clear()
                End Sub

                Partial Friend Class PedEntry
                    ''' <summary>
                    ''' Set by the constructor. SecondaryPed starts as Nothing and is the field that
                    ''' IsTracked and FindTrackedEntry compare against.
                    ''' </summary>
                    Public PrimaryPed As Object
                    Public BodyPart As PedEffects.TBodyPart
                    ''' <summary>
                    ''' The owning PedEffects, kept as Object; WriteRecord casts it back in order to
                    ''' set _alarmed.
                    ''' </summary>
                    Private _group As Object
                    Public SecondaryPed As Object
                    Public IsActive As Boolean
                    Private Shared _pendingTask As Object

                    ''' <summary>
                    ''' Starts every entry as inactive, with no secondary ped and BodyPart set to
                    ''' fullBody.
                    ''' </summary>
                    Public Sub New(ByVal p As Ped, ByVal owner As PedEffects)
                        Diagnostics2.iad(Diagnostics2.hzj)
                        Diagnostics2.iad(Diagnostics2.hzk)
                        SecondaryPed = Nothing
                        IsActive = False
                        PrimaryPed = p
                        BodyPart = PedEffects.TBodyPart.fullBody
                        _group = owner
                    End Sub

                    ''' <summary>
                    ''' MessageSender.icf is called only when PrimaryPed passes the iie check and is
                    ''' not the entity returned by the GameWorld/ModelLookup chain. Exceptions are
                    ''' logged and swallowed, so callers never see a failure.
                    ''' </summary>
                    Public Sub remove()
                        Try
                            Dim release As Boolean = False
                            If EntityChecks.iio(CType(PrimaryPed, Entity), EntityChecks.iie) Then
                                release = Not EntityComparer.imp(CType(PrimaryPed, Entity), ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityComparer.iml)
                            End If
                            If release = True Then
                                MessageSender.icf(PrimaryPed, MessageSender.ibv)
                            End If
                        Catch ex As Exception
                            ErrorLogger.iit(ex, ErrorLogger.iis)
                            Diagnostics2.iad(Diagnostics2.hzn)
                        End Try
                    End Sub

                    ''' <summary>
                    ''' Returns True when Holder36.ltn and the handle comparison complete without an
                    ''' exception. _alarmed is set only when the handle equals the key of the
                    ''' GameWorld/ModelLookup entity, and only after ltn has returned. Any
                    ''' exception, including a failed cast of _group, is logged and gives False.
                    ''' </summary>
                    Friend Function WriteRecord(ByVal entityHandle As Integer, ByVal param2 As Integer, ByVal param3 As Integer) As Boolean
                        Dim result As Boolean
                        Try
                            Holder36.ltn(entityHandle, param2, param3, Holder36.Holder36Slot01)
                            Dim isPlayer As Boolean = entityHandle = EntityKeys.jcr(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityKeys.jbx)
                            If isPlayer = True Then
                                CType(_group, PedEffects)._alarmed = True
                            End If
                            result = True
                        Catch ex As Exception
                            ErrorLogger.iit(ex, ErrorLogger.iis)
                            result = False
                            Diagnostics2.iad(Diagnostics2.hzn)
                        End Try
                        Return result
                    End Function
                End Class
            End Class
        End Class
    End Class
End Namespace
