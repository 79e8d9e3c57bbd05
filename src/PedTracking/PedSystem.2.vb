' Adds two teardown routines to PedSystem. ExecuteDeferred forwards a deferred call through
' EventHub and turns any failure into a CommandHead event. ReleaseTargets drops the cached and
' public target references before releasing the pending owner. Neither routine lets an exception
' escape to its caller. The conditional LimbState block holds bone checks that report through
' MessagePresenter, plus a durability label formatter.
Imports System.Windows.Forms
Imports Menu

Namespace PedTracking
Partial Public Class PedSystem

    ''' <summary>
    ''' Raised with no arguments only when the deferred EventHub call throws, so handlers learn that
    ''' it failed but not why.
    ''' </summary>
    Public Event CommandHead As PlaybackCommand

    Public Sub ExecuteDeferred()

        Try
            EventHub.Invoke(Me, EventHub.DeferredSlot)

        Catch ex As Exception
            ' The exception object is dropped here; listeners get only the signal.
            RaiseEvent CommandHead()
        End Try

    End Sub

    ''' <summary>
    ''' References are cleared before _pendingOwner is released. The whole block swallows errors,
    ''' but a failing Release still clears _pendingOwner and runs the shutdown script.
    ''' </summary>
    Private Sub ReleaseTargets()

        Try
            _cachedTarget = Nothing
            CurrentTarget = Nothing
            ActiveTarget = Nothing
            LastTarget = Nothing

            Try
                ObjectReleaser.Release(_pendingOwner, ObjectReleaser.ReleaseSlot)
            Finally
                _pendingOwner = Nothing

                ' Placed in Finally so the shutdown script runs even when Release throws; if Run
                ' itself throws, the outer empty Catch absorbs it.
                ScriptHelpers.Run(ScriptHelpers.ShutdownSlot)
            End Try

        Catch ex As Exception

        End Try

    End Sub

    ' Twin of Menu.ScriptHost.Incidents (one copy is built, the Menu one): left out of the build.
#If LIMBSTATE_TWIN Then
    Partial Public Class LimbState
        Private _lastUpdate As DateTime
        Private _severTime As DateTime
        Public HasWound As Boolean
        Private _lastSeen As DateTime
        Private _detachTime As DateTime
        Private _bleedTime As DateTime
        Private _bleedRate As Integer

        ''' <summary>
        ''' Auto lets the runtime choose string marshalling; the entry point must exist in the named
        ''' native library, or the call fails at run time.
        ''' </summary>
        Public Declare Auto Sub AddBoneDraw Lib "DismembermentASI.asi" (ByVal handle As Integer, ByVal boneA As Integer, ByVal boneB As Integer)

        Public Declare Auto Sub RemoveBoneDraw Lib "DismembermentASI.asi" (ByVal handle As Integer)

        Private Function TryApplyDismemberment() As Boolean
            ActionInvoker.Invoke(Me, False, False, ActionInvoker.PrepareSlot)

            Dim blocked As Boolean
            ' Blocked when severing is off, or when severing is on but bleeding is off; e.g.
            ' CanSever True and CanBleed False gives blocked True. The two message branches differ
            ' only in their lookup key.
            If CanSever Then
                blocked = Not CanBleed
            Else
                blocked = True
            End If

            If blocked Then
                MessagePresenter.Show(Me, MessageFormatter.Join(Holder01.Read(Me, Holder01.Holder01Slot19), HashLookup.Lookup(81302, HashLookup.TableSlot), SettingFormatter.Format(Me, _boneName, SettingFormatter.FormatSlot), MessageFormatter.JoinSlot), Nothing, False, MessagePresenter.ShowSlot)
            Else
                MessagePresenter.Show(Me, MessageFormatter.Join(Holder01.Read(Me, Holder01.Holder01Slot19), HashLookup.Lookup(81330, HashLookup.TableSlot), SettingFormatter.Format(Me, _boneName, SettingFormatter.FormatSlot), MessageFormatter.JoinSlot), Nothing, False, MessagePresenter.ShowSlot)
            End If

            Holder01.Read(Me, Holder01.Holder01Slot20)
            ' Overwrites _boneTag, which BuildBoneLabel later combines into its label.
            _boneTag = _parentBone

            Dim matched As Boolean = OptionReader.Matches(Converter.ToText(_parentBone, Converter.TextSlot), HashLookup.Lookup(81348, HashLookup.TableSlot), OptionReader.MatchSlot)
            ' Returns True when the parent bone's text does not match the looked-up option, and
            ' False when it does.
            If Not matched Then
                Return True
            End If
            Return False
        End Function

        Private Function BuildBoneLabel() As String
            Return Converter.ToText(PathHelper.Resolve(BlipFactory.Combine(_boneTag, HashLookup.Lookup(81420, HashLookup.TableSlot), BlipFactory.CombineSlot), PathHelper.ResolveSlot), Converter.LabelSlot)
        End Function

        Public Function ReadBoneName() As String
            Dim result As String = Nothing
            Try
                result = BlipFactory.Combine(_bonePath, HashLookup.Lookup(81446, HashLookup.TableSlot), BlipFactory.CombineSlot)
            Catch ex As Exception
                ' Falls back to a second suffix if the first combine throws; an exception from
                ' this retry is not caught.
                result = BlipFactory.Combine(_bonePath, HashLookup.Lookup(81462, HashLookup.TableSlot), BlipFactory.CombineSlot)
            End Try
            Return result
        End Function

        Public Function CheckSevered() As Boolean
            ' Uses the same query as ComputeDetached with the first two flags swapped; a True
            ' result also runs Holder06 slot 03 before returning.
            Dim severed As Boolean = BoolHelper.ToBool(StateQuery.Query(Me, False, True, True, StateQuery.QuerySlot), BoolHelper.BoolSlot)
            If severed Then
                Holder06.Run(Me, Holder06.Holder06Slot03)
            End If
            Return severed
        End Function

        Public Function ComputeDetached() As Boolean
            Dim detached As Boolean = BoolHelper.ToBool(StateQuery.Query(Me, True, False, True, StateQuery.QuerySlot), BoolHelper.BoolSlot)
            If detached Then
                Holder06.Run(Me, Holder06.Holder06Slot03)
            End If
            Return detached
        End Function

        Private Function FormatDurability() As String
            Dim value As Integer = 0
            ' _maxPeds wins when positive, otherwise Durability; values from 1 to 200 are raised
            ' to 500. E.g. 150 becomes 500 and evaluates 5.0, while 350 evaluates 3.5 because /
            ' divides as Double. Non-positive inputs return an empty string.
            If _maxPeds > 0 Then
                value = _maxPeds
            ElseIf Durability > 0 Then
                value = Durability
            End If

            If value > 0 Then
                If value <= 200 Then
                    value = 500
                End If
                Return BlipFactory.Combine(MathNatives.Evaluate(value / 100, MathNatives.EvaluateSlot), HashLookup.Lookup(70862, HashLookup.TableSlot), BlipFactory.CombineSlot)
            End If

            Return ""
        End Function

    End Class
#End If

End Class
End Namespace
