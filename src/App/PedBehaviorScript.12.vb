' Drives a per-frame key-input editor for the active entry's movement configuration while a ped is
' locked, drawing a help overlay of the current values. Flag pairs on the script choose which
' scalar and which vector the arrow and numpad keys edit. Backspace and Space act on release: the
' method notices the key was held on an earlier call and is now up. It must therefore be called
' repeatedly, and it reads and writes ActiveEntry.Config in place.
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        <MethodImpl(MethodImplOptions.NoInlining)>
        Friend Sub ProcessKeyInput()
            ' Nothing is drawn or edited unless the ped is locked; the early exit leaves every
            ' flag and config value untouched.
            If Not IsPedLocked Then Return

            ' With no active entry, or when the lookup check on the current world fails, the
            ' animation is applied with False and input handling stops for this call, so nothing
            ' below ever sees a Nothing ActiveEntry.
            If ActiveEntry Is Nothing OrElse Not ActionCheck.Check(ModelLookup.Find(GameWorld.Current(GameWorld.CurrentHandler), ModelLookup.FindHandler), ActionCheck.CheckHandler) Then
                AnimationControl.Apply(Me, False, AnimationControl.ScriptHandler)
                Return
            End If

            ' Keeps at least one flag of each pair set, Armed/Invincible and Crouched/InVehicle,
            ' so the branches below that pick a field always find one to act on.
            If Not IsPedArmed AndAlso Not IsPedInvincible Then IsPedArmed = True
            If Not IsPedCrouched AndAlso Not IsPedInVehicle Then IsPedCrouched = True

            ' Backspace works on release: while held it only sets IsPedFleeing, and the prompt
            ' runs on the first later call where the key is up, so one press gives one prompt.
            If KeyStates.IsDown(Keys.Back, KeyStates.IsDownHandler) Then
                IsPedFleeing = True
            ElseIf IsPedFleeing Then
                IsPedFleeing = False
                Delays.Wait(100, Delays.WaitHandler)
                ' Only a confirmed prompt marks the entry's config and shows the 2000-duration
                ' message; either way the animation is applied with True and the method returns
                ' before any editing.
                If BoolHelper.ToBoolean(Logger.Prompt(HashLookup.GetText(21196, HashLookup.Source), LookupHashThree, True, HashLookup.GetText(19844, HashLookup.Source), True, 0.3, 0, 80, HashLookup.GetText(19852, HashLookup.Source), 0, Logger.PromptHandler), BoolHelper.ToBooleanHandler) Then
                    EntityMarker.Mark(ActiveEntry.Config, EntityMarker.MarkHandler)
                    HelpMessages.Show(HashLookup.GetText(21226, HashLookup.Source), 2000, False, HelpMessages.ShowHandler)
                End If
                AnimationControl.Apply(Me, True, AnimationControl.ScriptHandler)
                Return
            End If

            ' Space uses the same release pattern. On release it flips IsPedArmed and
            ' IsPedCrouched and sets each partner flag to the opposite, so after a toggle exactly
            ' one flag of each pair is true. The return skips overlay drawing for that call.
            If KeyStates.IsDown(Keys.Space, KeyStates.IsDownHandler) Then
                IsPedDead = True
            ElseIf IsPedDead Then
                IsPedDead = False
                IsPedArmed = Not IsPedArmed
                IsPedInvincible = Not IsPedArmed
                IsPedCrouched = Not IsPedCrouched
                IsPedInVehicle = Not IsPedCrouched
                Return
            End If

            Dim overlay As Global.Game.Animation.OverlayLayout = New Global.Game.Animation.OverlayLayout(0.762, 0.746)

            ' The header line has four variants, picked by IsPedVisible and IsPedArmed; the value
            ' line below uses the same two flags.
            If Not IsPedVisible Then
                If IsPedArmed Then
                    overlay.Lines.Add(BlipFactory.Join(LookupHashThree, HashLookup.GetText(21262, HashLookup.Source), BlipFactory.JoinHandler))
                Else
                    overlay.Lines.Add(BlipFactory.Join(LookupHashThree, HashLookup.GetText(21318, HashLookup.Source), BlipFactory.JoinHandler))
                End If
            Else
                If IsPedArmed Then
                    overlay.Lines.Add(BlipFactory.Join(LookupHashThree, HashLookup.GetText(21376, HashLookup.Source), BlipFactory.JoinHandler))
                Else
                    overlay.Lines.Add(BlipFactory.Join(LookupHashThree, HashLookup.GetText(21430, HashLookup.Source), BlipFactory.JoinHandler))
                End If
            End If

            overlay.Lines.Add("")
            overlay.Lines.Add(HashLookup.GetText(21486, HashLookup.Source))
            overlay.Lines.Add(HashLookup.GetText(21572, HashLookup.Source))
            overlay.Lines.Add(HashLookup.GetText(21652, HashLookup.Source))
            overlay.Lines.Add(HashLookup.GetText(21706, HashLookup.Source))

            ' Shows the scalar the arrow keys edit. Not visible uses ForwardSpeed if armed, else
            ' VerticalSpeed. Visible uses Throttle if armed, else Elevation.
            If Not IsPedVisible Then
                If IsPedArmed Then
                    overlay.Lines.Add(MessageFormatter.Join3(HashLookup.GetText(21766, HashLookup.Source), MathNatives.Format(ActiveEntry.Config.ForwardSpeed, MathNatives.FormatHandler), HashLookup.GetText(21822, HashLookup.Source), MessageFormatter.Join3Handler))
                Else
                    overlay.Lines.Add(MessageFormatter.Join3(HashLookup.GetText(21766, HashLookup.Source), MathNatives.Format(ActiveEntry.Config.VerticalSpeed, MathNatives.FormatHandler), HashLookup.GetText(21822, HashLookup.Source), MessageFormatter.Join3Handler))
                End If
            Else
                If IsPedArmed Then
                    overlay.Lines.Add(MessageFormatter.Join3(HashLookup.GetText(21766, HashLookup.Source), MathNatives.Format(ActiveEntry.Config.Throttle, MathNatives.FormatHandler), HashLookup.GetText(21822, HashLookup.Source), MessageFormatter.Join3Handler))
                Else
                    overlay.Lines.Add(MessageFormatter.Join3(HashLookup.GetText(21766, HashLookup.Source), MathNatives.Format(ActiveEntry.Config.Elevation, MathNatives.FormatHandler), HashLookup.GetText(21822, HashLookup.Source), MessageFormatter.Join3Handler))
                End If
            End If

            overlay.Lines.Add(HashLookup.GetText(21828, HashLookup.Source))
            overlay.Lines.Add(HashLookup.GetText(21922, HashLookup.Source))
            overlay.Lines.Add(HashLookup.GetText(21988, HashLookup.Source))
            AnimationControl.Apply(overlay, False, AnimationControl.OverlayHandler)

            ' Ctrl+D, once confirmed, copies each of the ten edited fields from its counterpart
            ' field, then sets SettingsChanged and stamps ChangedAt. Holding Ctrl also selects the
            ' fine step below for this same call.
            If KeyStates.IsDown(Keys.ControlKey, KeyStates.IsDownHandler) AndAlso KeyStates.IsDown(Keys.D, KeyStates.IsDownHandler) Then
                If BoolHelper.ToBoolean(Logger.Prompt(HashLookup.GetText(22038, HashLookup.Source), LookupHashOne, True, HashLookup.GetText(19844, HashLookup.Source), True, 0.3, 0, 80, HashLookup.GetText(19852, HashLookup.Source), 0, Logger.PromptHandler), BoolHelper.ToBooleanHandler) Then
                    ActiveEntry.Config.ForwardSpeed = ActiveEntry.Config.LateralSpeed
                    ActiveEntry.Config.VerticalSpeed = ActiveEntry.Config.Acceleration
                    ActiveEntry.Config.Throttle = ActiveEntry.Config.Turbulence
                    ActiveEntry.Config.Elevation = ActiveEntry.Config.Bob
                    ActiveEntry.Config.ThrustDirection = ActiveEntry.Config.HeadingVector
                    ActiveEntry.Config.Velocity = ActiveEntry.Config.AimPoint
                    ActiveEntry.Config.TargetPosition = ActiveEntry.Config.StartPosition
                    ActiveEntry.Config.LandingPoint = ActiveEntry.Config.Anchor
                    ActiveEntry.Config.Heading = ActiveEntry.Config.Drift
                    ActiveEntry.Config.TiltAngle = ActiveEntry.Config.BankAngle
                    ActiveEntry.SettingsChanged = True
                    ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                End If
            End If

            Dim speedFactor As Double = 1.0
            Dim offset As Vector3 = New Vector3()

            ' Ctrl wins over Shift when both are held. Factors: Ctrl 0.1, Shift 5.0, neither 1.0.
            If KeyStates.IsDown(Keys.ControlKey, KeyStates.IsDownHandler) Then
                speedFactor = 0.1
            ElseIf KeyStates.IsDown(Keys.ShiftKey, KeyStates.IsDownHandler) Then
                speedFactor = 5.0
            End If

            ' Vector and angle step. Shift gives 0.001 × 5 = 0.005 per call; Ctrl gives 0.0001.
            ' Arrow-key scalars use 0.01 × factor instead, e.g. 0.05 with Shift.
            Dim stepSize As Double = 0.001 * speedFactor

            ' Loads the vector being edited into offset. It stays the zero vector only if neither
            ' flag of the Armed/Invincible pair is set.
            If Not IsPedVisible Then
                If IsPedArmed Then
                    offset = ActiveEntry.Config.ThrustDirection
                ElseIf IsPedInvincible Then
                    offset = ActiveEntry.Config.Velocity
                End If
            Else
                If IsPedArmed Then
                    offset = ActiveEntry.Config.TargetPosition
                ElseIf IsPedInvincible Then
                    offset = ActiveEntry.Config.LandingPoint
                End If
            End If

            ' Each axis has a decrease/increase key pair: 4/7 for X, 5/8 for Y, 6/9 for Z. The
            ' decrease key is tested first and wins when both are held. CSng narrows the Double
            ' step to the Single components of Vector3.
            If KeyStates.IsDown(Keys.NumPad4, KeyStates.IsDownHandler) Then
                offset.X = CSng(offset.X - stepSize)
            ElseIf KeyStates.IsDown(Keys.NumPad7, KeyStates.IsDownHandler) Then
                offset.X = CSng(offset.X + stepSize)
            End If

            If KeyStates.IsDown(Keys.NumPad5, KeyStates.IsDownHandler) Then
                offset.Y = CSng(offset.Y - stepSize)
            ElseIf KeyStates.IsDown(Keys.NumPad8, KeyStates.IsDownHandler) Then
                offset.Y = CSng(offset.Y + stepSize)
            End If

            If KeyStates.IsDown(Keys.NumPad6, KeyStates.IsDownHandler) Then
                offset.Z = CSng(offset.Z - stepSize)
            ElseIf KeyStates.IsDown(Keys.NumPad9, KeyStates.IsDownHandler) Then
                offset.Z = CSng(offset.Z + stepSize)
            End If

            If Not IsPedVisible Then
                If KeyStates.IsDown(Keys.Left, KeyStates.IsDownHandler) Then
                    ' Only the arrow-key scalar edits set SettingsChanged and ChangedAt. The
                    ' vector write-back and the NumPad1/3 angle edits below do not.
                    If IsPedArmed Then
                        ActiveEntry.Config.ForwardSpeed = ActiveEntry.Config.ForwardSpeed - 0.01 * speedFactor
                        ActiveEntry.SettingsChanged = True
                        ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                    ElseIf IsPedInvincible Then
                        ActiveEntry.Config.VerticalSpeed = ActiveEntry.Config.VerticalSpeed - 0.01 * speedFactor
                        ActiveEntry.SettingsChanged = True
                        ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                    End If
                ElseIf KeyStates.IsDown(Keys.Right, KeyStates.IsDownHandler) Then
                    If IsPedArmed Then
                        ActiveEntry.Config.ForwardSpeed = ActiveEntry.Config.ForwardSpeed + 0.01 * speedFactor
                        ActiveEntry.SettingsChanged = True
                        ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                    ElseIf IsPedInvincible Then
                        ActiveEntry.Config.VerticalSpeed = ActiveEntry.Config.VerticalSpeed + 0.01 * speedFactor
                        ActiveEntry.SettingsChanged = True
                        ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                    End If
                End If

                ' offset is written back on every call, even with no numpad key down. Without this
                ' write the numpad edits to the local copy would be lost.
                If IsPedArmed Then
                    ActiveEntry.Config.ThrustDirection = offset
                ElseIf IsPedInvincible Then
                    ActiveEntry.Config.Velocity = offset
                End If

                ' NumPad1/3 nudge Heading by stepSize, with the decrease key taking priority.
                If KeyStates.IsDown(Keys.NumPad1, KeyStates.IsDownHandler) Then
                    ActiveEntry.Config.Heading = ActiveEntry.Config.Heading - stepSize
                ElseIf KeyStates.IsDown(Keys.NumPad3, KeyStates.IsDownHandler) Then
                    ActiveEntry.Config.Heading = ActiveEntry.Config.Heading + stepSize
                End If
            Else
                If KeyStates.IsDown(Keys.Left, KeyStates.IsDownHandler) Then
                    ' In the visible branch, the scalar is picked by IsPedCrouched/IsPedInVehicle,
                    ' while the overlay value line above is picked by IsPedArmed.
                    If IsPedCrouched Then
                        ActiveEntry.Config.Throttle = ActiveEntry.Config.Throttle - 0.01 * speedFactor
                        ActiveEntry.SettingsChanged = True
                        ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                    ElseIf IsPedInVehicle Then
                        ActiveEntry.Config.Elevation = ActiveEntry.Config.Elevation - 0.01 * speedFactor
                        ActiveEntry.SettingsChanged = True
                        ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                    End If
                ElseIf KeyStates.IsDown(Keys.Right, KeyStates.IsDownHandler) Then
                    If IsPedCrouched Then
                        ActiveEntry.Config.Throttle = ActiveEntry.Config.Throttle + 0.01 * speedFactor
                        ActiveEntry.SettingsChanged = True
                        ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                    ElseIf IsPedInVehicle Then
                        ActiveEntry.Config.Elevation = ActiveEntry.Config.Elevation + 0.01 * speedFactor
                        ActiveEntry.SettingsChanged = True
                        ActiveEntry.ChangedAt = Clock.Now(Clock.NowHandler)
                    End If
                End If

                ' This write-back target is chosen by IsPedCrouched/IsPedInVehicle. The vector
                ' loaded into offset earlier was chosen by IsPedArmed/IsPedInvincible.
                If IsPedCrouched Then
                    ActiveEntry.Config.TargetPosition = offset
                ElseIf IsPedInVehicle Then
                    ActiveEntry.Config.LandingPoint = offset
                End If

                ' In this branch NumPad1/3 edit TiltAngle rather than Heading, with the same step
                ' and priority.
                If KeyStates.IsDown(Keys.NumPad1, KeyStates.IsDownHandler) Then
                    ActiveEntry.Config.TiltAngle = ActiveEntry.Config.TiltAngle - stepSize
                ElseIf KeyStates.IsDown(Keys.NumPad3, KeyStates.IsDownHandler) Then
                    ActiveEntry.Config.TiltAngle = ActiveEntry.Config.TiltAngle + stepSize
                End If
            End If

            ' Shows the label joined with the current offset for a short 100 duration, so the text
            ' stays visible only while this method keeps being called.
            HelpMessages.Show(BlipFactory.Join(HashLookup.GetText(22106, HashLookup.Source), offset.ToString(), BlipFactory.JoinHandler), 100, False, HelpMessages.ShowHandler)
            HotkeyBinder.Bind(GameWorld.Current(GameWorld.CurrentHandler), 0, HotkeyBinder.BindHandler)
            ' Distance3 is set back to 1.0 at the end of every call that reaches this point.
            ActiveEntry.Distance3 = 1.0
        End Sub

    End Class
End Namespace
