' Finds a target entity for a crowd controller. CollectNearbyEntities refreshes a cached _entities
' list when more than 1000 has passed since _lastUpdate, as TimeSpanMath measures it. It then
' walks that cache every call and returns the first candidate that passes the requested checks and
' whose controller is absent or active. ScanEntities rebuilds ScannedEntities from a fresh
' nearby-ped search, and SortByDistance orders it. The shared helpers cast untyped lists to
' concrete List types for callers.
Imports NIBSHDotNet
Imports GTA
Imports GTA.Math
Imports GTA.Native
Imports GTA.Control
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Management
Imports NAudio
Imports NAudio.Wave
Imports NAudio.CoreAudioApi

Namespace PedTracking
Partial Public Class PedSystem
    Enum PlayState
        Stopped
        Paused
        Running
        Init
    End Enum
    Public Delegate Sub PlaybackCommand()
    Partial Public Class Crowds

        ''' <summary>
        ''' Values start at 1, so zero names no member.
        ''' </summary>
        Enum TTeamType
            ally = 1
            enemy = 2
            killer = 3
        End Enum

        Partial Public Class CrowdController
            Friend Function CollectNearbyEntities(center As Vector3, radius As Double, useSecondCheck As Boolean, useThirdCheck As Boolean) As Entity
                If TimeSpanMath.Invoke(TimeMath.Invoke(Clock.Invoke(Clock.Slot), _lastUpdate, TimeMath.Slot), TimeSpanMath.Slot) > 1000 Then
                    _lastUpdate = Clock.Invoke(Clock.Slot)
                    ClearEntities(_entities)

                    Dim peds As Ped() = NearbyPedFinder.Invoke(center, CSng(radius), NearbyPedFinder.Slot)

                    For Each ped As Entity In peds
                        ' If any check throws, that ped is skipped silently and the scan
                        ' continues.
                        Try
                            If EntityChecks.Invoke(ped, EntityChecks.FirstCheck) AndAlso Not EntityComparer.Invoke(ped, CType(Subject, Entity), EntityComparer.Slot) AndAlso Not EntityFilter.Invoke(ped, CType(Subject, Entity), EntityFilter.Slot) AndAlso ActionCheck.Invoke(ped, ActionCheck.Slot) Then
                                _entities.Add(ped)
                            End If
                        Catch ex As Exception
                        End Try
                    Next

                    ' Called with the same arguments SortByDistance takes, with True asking for
                    ' nearest first.
                    Holder46.Invoke(_entities, EntityPosition.Invoke(Subject, EntityPosition.Slot), True, Holder46.Holder46Slot01)
                End If

                ' Runs on every call, using the cached list even when no refresh happened.
                For Each candidate As Entity In _entities
                    If (useSecondCheck AndAlso EntityChecks.Invoke(candidate, EntityChecks.SecondCheck)) OrElse (useThirdCheck AndAlso EntityChecks.Invoke(candidate, EntityChecks.ThirdCheck)) Then
                        Dim controller As CrowdController = Nothing
                        ' SecondCheck is evaluated again regardless of useSecondCheck. A candidate
                        ' that qualified through ThirdCheck still goes through the controller
                        ' lookup if it also passes SecondCheck.
                        If EntityChecks.Invoke(candidate, EntityChecks.SecondCheck) Then
                            If Holder10.Invoke(_owner, Holder10.Holder10Slot20) AndAlso EntityComparer.Invoke(candidate, ModelLookup.Invoke(GameWorld.Invoke(GameWorld.Slot), ModelLookup.Slot), EntityComparer.Slot) Then
                                Continue For
                            End If
                            controller = CrowdLookup.Invoke(_owner, CType(candidate, Ped), CrowdLookup.Slot)
                        End If
                        ' A candidate with no controller is accepted at once. One with a
                        ' controller needs IsActive or IsActive2.
                        If controller Is Nothing OrElse controller.IsActive OrElse controller.IsActive2 Then
                            Return candidate
                        End If
                    End If
                Next

                ' No candidate in the cache qualified.
                Return Nothing
            End Function

            Friend Shared Function HasNoCurrent() As Boolean
                Return Current2 Is Nothing
            End Function

            Friend Shared Function GetCurrent() As CrowdController
                Return CType(Current2, CrowdController)
            End Function

            ''' <summary>
            ''' These casts throw InvalidCastException if o is not exactly the named List type.
            ''' </summary>
            Friend Shared Sub ClearPedList(o As Object)
                CType(o, List(Of Ped)).Clear()
            End Sub

            Friend Shared Function CountPeds(o As Object) As Integer
                Return CType(o, List(Of Ped)).Count
            End Function

            Friend Shared Sub RemovePedAt(o As Object, index As Integer)
                ' Throws ArgumentOutOfRangeException when index is negative or not less than
                ' Count.
                CType(o, List(Of Ped)).RemoveAt(index)
            End Sub

            Friend Shared Function CountControllers(o As Object) As Integer
                Return CType(o, List(Of CrowdController)).Count
            End Function

            Friend Shared Function CountEntities(o As Object) As Integer
                Return CType(o, List(Of Entity)).Count
            End Function

            Friend Shared Sub RemoveEntityAt(o As Object, index As Integer)
                CType(o, List(Of Entity)).RemoveAt(index)
            End Sub

            Friend Shared Sub ClearEntities(o As Object)
                CType(o, List(Of Entity)).Clear()
            End Sub

            Private _lastUpdate As Date

            Friend Shared Current2 As Object

            ''' <summary>The entities the last ScanEntities found, nearest first (Holder45 reads them).</summary>
            Friend Shared ScannedEntities As New List(Of Entity)

            ''' <summary>
            ''' Rebuilds ScannedEntities (PedScan): the peds (withPeds; the crowd reads every entry as a Ped,
            ''' so no vehicles: what flag4 chose is not known) within radius of center, nearest first, at most maxCount of them when maxCount is
            ''' positive. A modelHash other than -1 keeps that model only; skipCenter leaves center out.
            ''' </summary>
            Friend Shared Sub ScanEntities(center As Ped, radius As Integer, withPeds As Boolean, flag4 As Boolean, maxCount As Integer, modelHash As Integer, skipCenter As Boolean)
                ' Each call builds a new list, so a reader holding the previous ScannedEntities
                ' reference keeps the old contents.
                Dim found As New List(Of Entity)
                ' A missing or non-existent center leaves ScannedEntities empty.
                If center IsNot Nothing AndAlso center.Exists() Then
                    If withPeds Then found.AddRange(World.GetNearbyPeds(center.Position, CSng(radius)))
                    ' A modelHash of -1 keeps every model. skipCenter matches by Handle, not by
                    ' reference.
                    found.RemoveAll(Function(e) e Is Nothing OrElse (skipCenter AndAlso e.Handle = center.Handle) OrElse (modelHash <> -1 AndAlso e.Model.Hash <> modelHash))
                    SortByDistance(found, center.Position, True)
                    ' With 12 peds found and maxCount 5, RemoveRange(5, 7) keeps the 5 nearest. A
                    ' maxCount of 0 or less keeps all.
                    If maxCount > 0 AndAlso found.Count > maxCount Then found.RemoveRange(maxCount, found.Count - maxCount)
                End If
                ScannedEntities = found
            End Sub

            ''' <summary>Sorts list by distance to point (Holder46, Holder48): nearest first, or farthest first.</summary>
            Friend Shared Sub SortByDistance(Of T As Entity)(list As List(Of T), point As Vector3, nearestFirst As Boolean)
                ' Multiplying the comparison by -1 reverses the order. For example, squared
                ' distances 4 and 9 compare as -1, which becomes 1, so the farther entity comes
                ' first.
                Dim sign As Integer = If(nearestFirst, 1, -1)
                ' Squared distance gives the same order as distance without a square root.
                ' List.Sort does not keep the order of equal distances.
                list.Sort(Function(a, b) sign * a.Position.DistanceToSquared(point).CompareTo(b.Position.DistanceToSquared(point)))
            End Sub
        End Class

    End Class

End Class
End Namespace
