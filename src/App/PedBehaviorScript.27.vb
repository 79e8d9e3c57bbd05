' Holds helpers on the ped context: a weight that depends on whether the ped is grounded, a check
' for a ped among the tracked entries, and a one-time record of an entity's handle. They share the
' `_trackedEntries`, `_trackedHandles` and `_lastScan` state.
Imports GTA
Imports GTA.Math
Imports System.Windows.Forms
Imports GTA.Native
Imports System.Media
Imports NAudio.Wave

Namespace App

    Partial Public Class PedBehaviorScript
        Inherits Script


        Partial Friend Class PedContext

            Private Function ComputeWeight() As Double
                ' Grounded gives 5 × JumpScale × GravityScale (scales 1 and 2 give 10); otherwise
                ' 1 × TurnScale × BrakeScale.
                If IsGrounded Then
                    Return 5.0 * JumpScale * GravityScale
                Else
                    Return 1.0 * TurnScale * BrakeScale
                End If
            End Function

            Private Function IsPedTracked(o As Ped) As Object
                ' Compares each entry's key with the default comparer mode and stops at the first
                ' match; the Boolean comes back boxed as Object.
                For Each s In _trackedEntries
                    If EntityComparer.AreEqual(s.Key, o, EntityComparer.DefaultMode) Then
                        Return True
                    End If

                Next
                Return False
            End Function

            Private Sub TrackEntity2(o As Entity)
                If EntityChecks.Exists(o, EntityChecks.DefaultCheck) Then
                    ' Skips handles already present, so `_lastScan` moves only when a new handle
                    ' is added.
                    If Not _trackedHandles.Contains(EntityKeys.GetHandle(o, EntityKeys.HandleKind)) Then
                        _trackedHandles.Add(EntityKeys.GetHandle(o, EntityKeys.HandleKind))
                        _lastScan = Clock.GetNow(Clock.Source)
                    End If
                End If

            End Sub

        End Class
    End Class

End Namespace
