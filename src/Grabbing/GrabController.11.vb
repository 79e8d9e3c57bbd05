' Drives the upper-body grab animation for the selected hold style and tears grab animations down.
' EvaluateGrab is polled to build a RagdollData for the chosen TGrabAnim value, set its speed and
' report True once the visibility test passes. StopGrabEffect, StopHandEffects and ResetGrab pass
' each live handle to AnimControl.Apply and then clear its field. _animHandle is tied to the model
' from ModelLookup, while _grabAnimTask and _bodyEffect are tied to the target from TargetLookup.
' ResetGrab clears all three, but only while _animStage is above zero.
Namespace Grabbing
Partial Public Class GrabController

    Partial Public Class GrabAnimator

        ''' <summary>
        ''' These values are compared against what GrabSelection.Get returns in EvaluateGrab; any
        ''' other value makes EvaluateGrab return False.
        ''' </summary>
        Enum TGrabAnim
            oneHand = 1
            twoHands = 2
            oneHandOnRightSide = 3
        End Enum

#Region "GrabAnim"

        ''' <summary>
        ''' Returns False on the call that creates a handle and on any call where the visibility
        ''' test fails, so callers poll it until it reports True.
        ''' </summary>
        Friend Function EvaluateGrab() As Boolean
            ' While a grab is active, any existing handle is passed to AnimControl.Apply with 2.0
            ' and True is returned without touching the carrying state.
            If IsGrabActive Then
                If _animHandle IsNot Nothing Then
                    AnimControl.Apply(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), 2.0, AnimControl.Primary)
                End If
                Return True
            End If

            Dim toggle As Boolean
            ' Toggle ends up True exactly when "selection equals CurrentAnim" agrees with
            ' _isCarrying. For example, selection 2 with CurrentAnim 1 and not carrying gives
            ' True, and selection 1 with CurrentAnim 1 and not carrying gives False.
            If GrabSelection.Get(Me, GrabSelection.Field) = CurrentAnim OrElse _isCarrying Then
                toggle = GrabSelection.Get(Me, GrabSelection.Field) = CurrentAnim AndAlso _isCarrying
            Else
                toggle = True
            End If

            If toggle Then
                ' Flipping the flag also drops the current handle, so the branch below builds a
                ' fresh one and this call returns False.
                _isCarrying = Not _isCarrying
                If _animHandle IsNot Nothing Then
                    AnimControl.Apply(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), 1.0, AnimControl.Primary)
                    _animHandle = Nothing
                End If
            End If

            If GrabSelection.Get(Me, GrabSelection.Field) = TGrabAnim.oneHand Then
                ' Creation returns at once, so speed and phase are only set on later calls.
                If _animHandle Is Nothing Then
                    _animHandle = New Game.Animation.RagdollData(ModelLookup.Get(Me, ModelLookup.Field), HashLookup.Get(15772, HashLookup.Table), HashLookup.Get(81180, HashLookup.Table),
                        Game.Animation.animFlags.UpperBodyOnly Or Game.Animation.animFlags.AllowRotation, 1.0, 0.533240556716919, "", 1.0, 0.001)
                    Return False
                End If

                ' The DirectCast relies on _animHandle holding a RagdollData, which holds as long
                ' as only these branches assign it.
                DirectCast(_animHandle, Game.Animation.RagdollData).Speed = 2.0
                If Visibility.Test(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), Visibility.Field) Then
                    AnimPhase.Apply(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), 0.5225757455825806, 0.533240556716919, 0.001, 0.01, AnimPhase.Primary)
                    Return True
                End If
                Return False

            ElseIf GrabSelection.Get(Me, GrabSelection.Field) = TGrabAnim.twoHands Then
                If _animHandle Is Nothing Then
                    _animHandle = New Game.Animation.RagdollData(ModelLookup.Get(Me, ModelLookup.Field), HashLookup.Get(15904, HashLookup.Table), HashLookup.Get(81220, HashLookup.Table),
                        Game.Animation.animFlags.UpperBodyOnly Or Game.Animation.animFlags.AllowRotation, 1.0, 0.065100355297327, "", 1.0, 0.001)
                    Return False
                End If

                DirectCast(_animHandle, Game.Animation.RagdollData).Speed = 2.0
                If Visibility.Test(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), Visibility.Field) Then
                    ' Both phase arguments are the same value here, whereas the one-hand branch
                    ' passes two different values.
                    AnimPhase.Apply(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), 0.065100355297327, 0.065100355297327, 0.0, 0.01, AnimPhase.Primary)
                    Return True
                End If
                Return False

            ElseIf GrabSelection.Get(Me, GrabSelection.Field) = TGrabAnim.oneHandOnRightSide Then
                If _animHandle Is Nothing Then
                    _animHandle = New Game.Animation.RagdollData(ModelLookup.Get(Me, ModelLookup.Field), HashLookup.Get(15872, HashLookup.Table), HashLookup.Get(81256, HashLookup.Table),
                        Game.Animation.animFlags.UpperBodyOnly Or Game.Animation.animFlags.AllowRotation, 1.0, 0.0, "", 1.0, 0.001)
                    Return False
                End If

                DirectCast(_animHandle, Game.Animation.RagdollData).Speed = 2.0
                If Visibility.Test(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), Visibility.Field) Then
                    ' The right-side style passes 0.1 to AnimControl on Secondary instead of
                    ' calling AnimPhase, and falls through to Return False when visibility fails.
                    AnimControl.Apply(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), 0.1, AnimControl.Secondary)
                    Return True
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' The factor scales the 1.5 passed to AnimControl.Apply, so the default gives 1.5 and a
        ''' factor of 2 gives 3.0. The field is cleared even when it is already Nothing.
        ''' </summary>
        Public Sub StopGrabEffect(Optional ByVal factor As Double = 1)
            If _animHandle IsNot Nothing Then
                AnimControl.Apply(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), 1.5 * factor, AnimControl.Primary)
            End If
            _animHandle = Nothing
        End Sub

        ''' <summary>
        ''' Works like StopGrabEffect, but for the two target-side handles, each applied to the
        ''' target from TargetLookup.
        ''' </summary>
        Public Sub StopHandEffects(Optional ByVal factor As Double = 1)
            If _grabAnimTask IsNot Nothing Then
                AnimControl.Apply(_grabAnimTask, TargetLookup.Get(Me, TargetLookup.Field), 1.5 * factor, AnimControl.Primary)
            End If
            _grabAnimTask = Nothing

            If _bodyEffect IsNot Nothing Then
                AnimControl.Apply(_bodyEffect, TargetLookup.Get(Me, TargetLookup.Field), 1.5 * factor, AnimControl.Primary)
            End If
            _bodyEffect = Nothing
        End Sub

        Public Sub ResetGrab()
            ' This guard makes repeated calls do nothing once _animStage is zero.
            If _animStage > 0 Then
                _animStage = 0
                _isReady = False

                If _animHandle IsNot Nothing Then
                    AnimControl.Apply(_animHandle, ModelLookup.Get(Me, ModelLookup.Field), 2.0, AnimControl.Primary)
                End If
                _animHandle = Nothing

                If _grabAnimTask IsNot Nothing Then
                    AnimControl.Apply(_grabAnimTask, TargetLookup.Get(Me, TargetLookup.Field), 2.0, AnimControl.Primary)
                End If
                _grabAnimTask = Nothing

                If _bodyEffect IsNot Nothing Then
                    AnimControl.Apply(_bodyEffect, TargetLookup.Get(Me, TargetLookup.Field), 2.0, AnimControl.Primary)
                End If
                _bodyEffect = Nothing

                ' Cleanup and the ragdoll call run only when both checks on the target pass, after
                ' all three handles have been cleared.
                If EntityChecks.Test(TargetLookup.Get(Me, TargetLookup.Field), EntityChecks.Field) Then
                    If PedQuery.Test(TargetLookup.Get(Me, TargetLookup.Field), PedQuery.Field) Then
                        EntityCleanup.Run(TargetLookup.Get(Me, TargetLookup.Field), EntityCleanup.Field)
                        PedRagdoll.Apply(TargetLookup.Get(Me, TargetLookup.Field), 1000, 1000, Game.Animation.TRagdollType.Unchanged, True, True, False, PedRagdoll.Field)
                    End If
                End If
            End If
        End Sub

#End Region

    End Class

End Class
End Namespace
