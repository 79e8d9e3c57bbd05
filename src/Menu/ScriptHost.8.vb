' PedEffects keeps three lists: reaction entries, body hits and detected peds. The Add and Try
' methods fill these lists, and ProcessNearbyPeds is the per-call worker. On each call
' ProcessNearbyPeds watches the player check for a drop while alarmed, runs every hit, and at most
' every 500 units of the elapsed total ragdolls the detected peds that still exist. ReleaseEvents
' runs a final step on every entry and hit, then empties both lists.
Imports GTA

Namespace Menu
Partial Public Class ScriptHost

    Partial Public Class Incidents

        Partial Public Class PedEffects

            Public Sub ProcessNearbyPeds()
                ' _isInitialized holds this value from the previous call, so the two together show
                ' a change in the player check.
                Dim playerState As Boolean = ActionCheck.Check(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerGetter), ModelLookup.CharacterGetter), ActionCheck.PlayerCheck)
                Dim released As Boolean
                ' Release fires only on a true-to-false change while alarmed. For example, with
                ' _alarmed True, a previous value of True and a current value of False, released
                ' is True. With a current value of True, or _alarmed False, released is False.
                If _alarmed Then
                    If Not playerState Then
                        released = _isInitialized
                    Else
                        released = False
                    End If
                Else
                    released = False
                End If
                If released Then
                    ' Clearing _alarmed makes the rebind happen once per alarm. TryStartReaction
                    ' must set it again for another release.
                    _alarmed = False
                    HotkeyBinder.Bind(Me, EntityKeys.GetValue(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerGetter), ModelLookup.CharacterGetter), EntityKeys.HandleGetter), HotkeyBinder.BindCall)
                End If
                ' This must run after the release test, or the previous value would be lost before
                ' it is compared.
                _isInitialized = playerState

                ' The loop runs backwards so that RemoveHitAt(k) does not shift hits that are
                ' still unvisited.
                For k As Integer = Hits.Count - 1 To 0 Step -1
                    Try
                        Holder27.Run(Hits(k), Holder27.Holder27Slot18)
                    Catch ex As Exception
                        ' A hit is dropped only when the exception text matches the looked-up
                        ' string. Any other exception is swallowed and the hit stays.
                        If Converter.ToText(ex, Converter.TextGetter) = HashLookup.GetText(26404, HashLookup.Table) Then
                            RemoveHitAt(Hits, k)
                        End If
                    End Try
                Next

                Dim now As DateTime = Clock.GetTime(Clock.NowGetter)
                Dim elapsed As TimeSpan = TimeMath.Subtract(now, _lastTimestamp, TimeMath.SubtractCall)
                ' This throttles the ragdoll pass. The timestamp moves only when the pass runs, so
                ' calls in between change nothing here.
                If TimeSpanMath.GetTotal(elapsed, TimeSpanMath.TotalGetter) > 500.0 Then
                    _lastTimestamp = Clock.GetTime(Clock.NowGetter)
                    For Each ped As Ped In _detectedPeds
                        Try
                            ' Each ped is checked and handled on its own, and its exceptions are
                            ' ignored, so one bad ped does not stop the others.
                            Dim exists As Boolean = EntityChecks.Check(ped, EntityChecks.ExistsCheck)
                            If exists Then
                                ' A ped is affected if either the action check passes or its value
                                ' is zero or more.
                                Dim affected As Boolean = ActionCheck.Check(ped, ActionCheck.PedCheck) OrElse EntityKeys.GetValue(ped, EntityKeys.ValueGetter) >= 0
                                If affected Then
                                    PedRagdoll.Apply(ped, 2000, 2000, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.ApplyCall)
                                    Native.Function.Call(CType(12223926206249021672UL, Native.Hash), ped, 1)
                                    Native.Function.Call(CType(11341426432931849171UL, Native.Hash), ped, 1)
                                    Native.Function.Call(CType(13312289524232936207UL, Native.Hash), ped)
                                    AnimationPlayer2.Apply(ped, AnimationPlayer2.ApplyCall)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                    ' Trimming removes from index 0, the oldest additions, because AddPedToGroup
                    ' appends. For example, 23 peds become 20 after three removals. Trimming
                    ' happens only inside the throttled block.
                    While GetPedCount(_detectedPeds) > 20
                        RemovePedAt(_detectedPeds, 0)
                    End While
                End If
            End Sub

            Public Sub ReleaseEvents()
                ' Exceptions are ignored so every entry gets its final step before the list is
                ' cleared.
                For i As Integer = _entries.Count - 1 To 0 Step -1
                    Try
                        Holder27.Run(_entries(i), Holder27.Holder27Slot19)
                    Catch ex As Exception
                    End Try
                Next
                ClearTargets(_entries)
                ' The hit loop also runs backwards and swallows failures, so ClearHits always
                ' runs.
                For j As Integer = GetHitCount(Hits) - 1 To 0 Step -1
                    Try
                        Holder27.Run(Hits(j), Holder27.Holder27Slot20)
                    Catch ex As Exception
                    End Try
                Next
                ClearHits(Hits)
            End Sub

            ''' <summary>
            ''' The result is False only when a step throws. When x equals the player's handle, this
            ''' arms the release that ProcessNearbyPeds detects.
            ''' </summary>
            Public Function TryStartReaction(x As Integer, y As Integer, z As Integer) As Boolean
                Dim safe As Boolean
                Try
                    Holder36.Run(x, y, z, Holder36.Holder36Slot01)
                    Dim isPlayer As Boolean = (x = EntityKeys.GetValue(ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerGetter), ModelLookup.CharacterGetter), EntityKeys.HandleGetter))
                    If isPlayer Then
                        _alarmed = True
                    End If
                    safe = True
                Catch ex As Exception
                    safe = False
                End Try
                Return safe
            End Function

            ''' <summary>
            ''' The only work done is waiting for duration. Any exception from the wait is
            ''' swallowed.
            ''' </summary>
            Public Sub SetPedFlag(duration As Integer)
                Try
                    Delays.Wait(duration, Delays.WaitCall)
                Catch ex As Exception
                End Try
            End Sub

            ''' <summary>
            ''' The result needs a value strictly below y and a passing object check. With the
            ''' default of 150, a value of 150 gives False.
            ''' </summary>
            Friend Function IsWithinRange(x As Ped, Optional y As Integer = 150) As Boolean
                Dim result As Boolean
                If EntityKeys.GetValue(x, EntityKeys.ValueGetter) < y Then
                    result = ObjectChecks.Check(x, ObjectChecks.CheckCall)
                Else
                    result = False
                End If
                Return result
            End Function

            Public Function CheckPedState() As Boolean
                Dim safe As Boolean
                Try
                    ' An exception counts as False, the same as a failed path check.
                    safe = PathChecks.Check(HashLookup.GetText(98110, HashLookup.Table), PathChecks.CheckCall)
                Catch ex As Exception
                    safe = False
                End Try
                Return safe
            End Function

            Public Function TryAddReaction(x As Ped, Optional y As Ped = Nothing, Optional z As Boolean = False, Optional range As Integer = 150, Optional support As Boolean = True, Optional safe As Boolean = False) As Boolean
                ' Tag is reset first, so every early False leaves Tag as Nothing.
                Tag = Nothing
                If Not Enabled Then
                    Return False
                End If
                If Not Holder04.Run(Me, Holder04.Holder04Slot19) Then
                    Return False
                End If
                If Not Holder37.Run(Me, x, range, Holder37.Holder37Slot01) Then
                    Return False
                End If
                Dim target As Ped = x
                If Not EntityChecks.Check(target, EntityChecks.ExistsCheck) Then
                    Return False
                End If
                ' An existing entry is reused unless z is True, in which case a second entry for
                ' the same ped is added. y and safe apply only to a new entry.
                Dim gby As PedEntry = FindTargetForPed(target)
                Dim createNew As Boolean
                If gby IsNot Nothing Then
                    createNew = z
                Else
                    createNew = True
                End If
                If createNew Then
                    gby = New PedEntry(target, Me)
                    gby.SecondaryPed = y
                    gby.IsActive = safe
                    _entries.Add(gby)
                End If
                ' Tag is set from whichever entry was chosen, whether it was reused or new.
                Tag = Holder38.Run(gby, support, Holder38.Holder38Slot01)
                Return True
            End Function

            Public Function AddPelvisShock(x As Ped) As Boolean
                ' A ped that passes the filter is rejected. Unlike the hit methods, no native call
                ' or bone attach happens here.
                Dim injuredby As Boolean = EntityFilter.Check(Me, x, EntityFilter.FilterCall)
                If injuredby Then
                    Return False
                End If
                Dim newNode As New PedEntry(x, Me)
                newNode.BodyPart = TBodyPart.pelvis
                _entries.Add(newNode)
                Return True
            End Function

            Public Function AddBodyHit(x As Ped) As Boolean
                Dim injuredBy As Boolean = EntityFilter.Check(Me, x, EntityFilter.FilterCall)
                If injuredBy Then
                    Return False
                End If
                Native.Function.Call(CType(14810779206492172038UL, Native.Hash), x)
                BoneLinks.Attach(Me, EntityKeys.GetValue(x, EntityKeys.HandleGetter), 31086, 56604, BoneLinks.AttachCall)
                Dim newNode As New BodyHit(x, Me)
                ' KeepUpright is set only here. AddPedToGroup creates its BodyHit without it.
                newNode.KeepUpright = True
                Hits.Add(newNode)
                Return True
            End Function

            Public Function AddPedToGroup(x As Ped, y As Boolean) As Boolean
                Dim injuredBy As Boolean = EntityFilter.Check(Me, x, EntityFilter.FilterCall)
                If injuredBy Then
                    Return False
                End If
                Native.Function.Call(CType(14810779206492172038UL, Native.Hash), x)
                BoneLinks.Attach(Me, EntityKeys.GetValue(x, EntityKeys.HandleGetter), 31086, 56604, BoneLinks.AttachCall)
                Dim newInjury As New BodyHit(x, Me)
                Hits.Add(newInjury)
                ' Only peds added with y True get the periodic ragdoll pass in ProcessNearbyPeds.
                If y Then
                    _detectedPeds.Add(x)
                End If
                Return True
            End Function
        End Class

    End Class

End Class
End Namespace
