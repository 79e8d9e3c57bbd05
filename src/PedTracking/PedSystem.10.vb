' Fills three integer ID lists of Crowds (_loadedIds, _knownIds, _drawIds) from text files in a
' folder derived from _rootFolder, and declares CrowdController, whose IsRecentHit checks a
' one-second window. LoadIdLists makes three passes with the same steps, one per list. Each pass
' fetches the files matching its own pattern string, reads text from each file, splits it on
' semicolons and adds every integer that parses and is not yet in the list. The passes share one
' reader variable, which is cleared between passes, and they run in a fixed order: loaded, known,
' then draw. Errors are swallowed at file, pass and method level, so the method never throws and a
' failure only leaves a list shorter.
Namespace PedTracking
    Partial Public Class PedSystem
        Partial Public Class Crowds
            ''' <summary>
            ''' Held as Object but cast with DirectCast to String, so any other runtime type raises
            ''' an InvalidCastException that the outermost handler of LoadIdLists swallows, and then
            ''' no list is filled.
            ''' </summary>
            Private _rootFolder As Object

            ''' <summary>
            ''' Adds to the lists without clearing them first, so a repeat call only appends IDs not
            ''' already present; it returns nothing and reports no failure to its caller.
            ''' </summary>
            Private Sub LoadIdLists()
                Dim reader As System.IO.StreamReader = Nothing
                Dim line As String = ""
                Dim loadedId As Integer
                Dim knownId As Integer
                Dim drawId As Integer
                Try
                    ' If building the folder fails, control jumps straight to the outermost empty
                    ' handler and all three passes are skipped.
                    Dim folder As New System.IO.DirectoryInfo(PathHelper.Resolve(DirectCast(_rootFolder, String), PathHelper.ResolveSlot))

                    Try
                        ' The files for the first pass come from Holder14.Fetch with this pass's
                        ' pattern string; if the fetch fails, the handler below runs and the pass
                        ' adds nothing.
                        Dim loadedFiles As System.IO.FileInfo() = Holder14.Fetch(folder, HashLookup.GetString(95298, HashLookup.Table), Holder14.Holder14Slot01)
                        For i As Integer = 0 To loadedFiles.Length - 1
                            Try
                                ' Each file has its own Try, so a file that cannot be opened or
                                ' read is skipped and the loop goes on to the next file, while IDs
                                ' added earlier stay.
                                reader = New System.IO.StreamReader(Converter.Apply(loadedFiles(i), Converter.FileSlot))
                                line = Converter.Apply(reader, Converter.ReaderSlot)
                                ' The reader is released as soon as the text is read and before
                                ' parsing, so the file is not held open while the parts are
                                ' handled; only the text from this single read is parsed. Because
                                ' reader keeps its reference, the handlers below may release it a
                                ' second time, each inside its own empty Try.
                                EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                                ' Example: the text "12;7;x;12" gives the parts "12", "7", "x" and
                                ' "12"; if 12 and 7 parse and x does not, the list gains 12 and 7
                                ' once each.
                                Dim parts As String() = StringTools.Split(line, New Char() {";"c}, StringTools.SplitSlot)
                                For j As Integer = 0 To parts.Length - 1
                                    Dim part As String = parts(j)
                                    If IntParser2.TryParse(Converter.Apply(part, Converter.TextSlot), loadedId, IntParser2.ParseSlot) Then
                                        ' The Contains check keeps each ID at most once across all
                                        ' parts and all files of this pass, and also against IDs
                                        ' left from an earlier call.
                                        If Not _loadedIds.Contains(loadedId) Then
                                            _loadedIds.Add(loadedId)
                                        End If
                                    End If
                                Next
                            Catch ex As Exception
                                If reader IsNot Nothing Then
                                    Try
                                        EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                        EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                                    Catch ex2 As Exception
                                    End Try
                                End If
                            End Try
                        Next
                        ' After the last file, this raise sends control into the handler below,
                        ' which is the same path a failing fetch takes, so the pass always ends in
                        ' that handler.
                        Throw New Exception(HashLookup.GetString(95314, HashLookup.Table))
                    Catch ex As Exception
                        ' Releases whatever reader was last assigned in this pass, and ignores any
                        ' error from the release.
                        If reader IsNot Nothing Then
                            Try
                                EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                            Catch ex2 As Exception
                            End Try
                        End If
                    End Try
                    ' Clearing reader here stops the next pass's handlers from releasing a reader
                    ' that belongs to this pass.
                    reader = Nothing

                    Try
                        ' The second pass repeats the first pass's steps with its own pattern
                        ' string and fills _knownIds instead.
                        Dim knownFiles As System.IO.FileInfo() = Holder14.Fetch(folder, HashLookup.GetString(95328, HashLookup.Table), Holder14.Holder14Slot01)
                        For i As Integer = 0 To knownFiles.Length - 1
                            Try
                                reader = New System.IO.StreamReader(Converter.Apply(knownFiles(i), Converter.FileSlot))
                                line = Converter.Apply(reader, Converter.ReaderSlot)
                                EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                                Dim parts As String() = StringTools.Split(line, New Char() {";"c}, StringTools.SplitSlot)
                                For j As Integer = 0 To parts.Length - 1
                                    Dim part As String = parts(j)
                                    If IntParser2.TryParse(Converter.Apply(part, Converter.TextSlot), knownId, IntParser2.ParseSlot) Then
                                        If Not _knownIds.Contains(knownId) Then
                                            _knownIds.Add(knownId)
                                        End If
                                    End If
                                Next
                            Catch ex As Exception
                                If reader IsNot Nothing Then
                                    Try
                                        EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                        EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                                    Catch ex2 As Exception
                                    End Try
                                End If
                            End Try
                        Next
                        Throw New Exception(HashLookup.GetString(95346, HashLookup.Table))
                    Catch ex As Exception
                        If reader IsNot Nothing Then
                            Try
                                EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                            Catch ex2 As Exception
                            End Try
                        End If
                    End Try
                    ' Cleared again for the same reason as after the first pass, before the third
                    ' pass begins.
                    reader = Nothing

                    Try
                        ' The third pass fills _drawIds, and it runs even when both earlier passes
                        ' found no files or failed.
                        Dim drawFiles As System.IO.FileInfo() = Holder14.Fetch(folder, HashLookup.GetString(95360, HashLookup.Table), Holder14.Holder14Slot01)
                        For i As Integer = 0 To drawFiles.Length - 1
                            Try
                                reader = New System.IO.StreamReader(Converter.Apply(drawFiles(i), Converter.FileSlot))
                                line = Converter.Apply(reader, Converter.ReaderSlot)
                                EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                                Dim parts As String() = StringTools.Split(line, New Char() {";"c}, StringTools.SplitSlot)
                                For j As Integer = 0 To parts.Length - 1
                                    Dim part As String = parts(j)
                                    If IntParser2.TryParse(Converter.Apply(part, Converter.TextSlot), drawId, IntParser2.ParseSlot) Then
                                        If Not _drawIds.Contains(drawId) Then
                                            _drawIds.Add(drawId)
                                        End If
                                    End If
                                Next
                            Catch ex As Exception
                                If reader IsNot Nothing Then
                                    Try
                                        EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                        EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                                    Catch ex2 As Exception
                                    End Try
                                End If
                            End Try
                        Next
                        Throw New Exception(HashLookup.GetString(95380, HashLookup.Table))
                    Catch ex As Exception
                        If reader IsNot Nothing Then
                            Try
                                EntityCleanup.Release(reader, EntityCleanup.CloseSlot)
                                EntityCleanup.Release(reader, EntityCleanup.DisposeSlot)
                            Catch ex2 As Exception
                            End Try
                        End If
                    End Try
                Catch ex As Exception
                End Try
            End Sub

            Partial Public Class CrowdController
                Private _owner As Object
                Public Subject As Object
                Private _startedAt As DateTime
                Private _updatedAt As DateTime
                Public Candidate As Object
                Public Current As Object
                Private _isFading As Boolean
                Private _lastHit As DateTime
                Public Anchor As Object
                Public Entities As List(Of GTA.Entity)
                Public IsActive As Boolean
                Public IsActive2 As Boolean
                Private _checkedAt As DateTime
                Private _trackedEntities As List(Of GTA.Entity)
                Public IsStarted As Boolean
                Public Pedestrians As List(Of GTA.Ped)
                Public TimeScale As Double
                Public SizeScale As Double
                Public ReachScale As Double
                Public RangeScale As Double
                Public IsLocked As Boolean
                Public _spawnTime As DateTime
                Private _tag As Object
                Private _isPending As Boolean

                ''' <summary>
                ''' Returns a boxed Boolean. It is True when less than 1000 ms (as TimeSpanMath
                ''' reports the elapsed time) have passed since _lastCheckedTime. For example, a hit at
                ''' 12.300 s and a read at 13.100 s gives 800 ms, so True; a read at 13.400 s gives
                ''' 1100 ms, so False.
                ''' </summary>
                Friend Function IsRecentHit() As Object
                    Dim result As Object = Nothing
                    Dim elapsed As TimeSpan
                    Dim now As DateTime
                    now = Clock.Read(Clock.Source)
                    elapsed = TimeMath.Subtract(now, _lastCheckedTime, TimeMath.SubtractSlot)
                    ' The comparison is strict, so exactly 1000 ms gives False; if the reported
                    ' total is negative, as when the stored time lies after now, the result is
                    ' True.
                    result = TimeSpanMath.GetTotal(elapsed, TimeSpanMath.MillisecondsSlot) < 1000.0R
                    Return result
                End Function
            End Class
        End Class
    End Class
End Namespace
