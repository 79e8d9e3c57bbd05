' Holds per-limb settings and key bindings, loads a few of them from an INI file, and, in the
' nested PedBodyParts class, updates ragdoll state on each call. PedBodyParts keeps a paused flag
' that is read from and written back to its INI context. It also processes a list of
' BoneAttachment records on every update and re-ragdolls a capped list of peds at most once per
' 500 ms. TrySetRagdoll can arm a pending flag for one specific ped handle, and UpdateRagdolls
' acts on it once that ped stops ragdolling. CleanUpStates tears down and empties both lists.
Imports GTA
Imports GTA.Native
Imports System.Windows.Forms

Namespace PedTracking
    Partial Public Class PedSystem
        Partial Public Class LimbState
            ''' <summary>
            ''' These initializers hold until UpdatePeds or UpdateMenu run; only _healthValue,
            ''' _longDelay, _childBone, _damageAmount and CanSever are overwritten from INI in this
            ''' code.
            ''' </summary>
            Private _isEnabled As Boolean = False
            Private _boneName As Object = ""
            Private _lastTime As Double = -1.0R
            Private _elapsed As Double = -1.0R
            Private _isPaused As Boolean = False
            Private _frameCount As Integer = -1
            Private _isEnabled2 As Boolean = False
            Private _isLocked As Boolean = False
            Private _isActive As Boolean = False
            Private _isBlending As Boolean = True
            Private _isArmed As Boolean = False
            Private _isLocked2 As Boolean = False
            Private _layerIndex As Integer = 0
            Private _isDirty As Boolean = False
            Private _isFading As Boolean = False
            Public IsSevered As Boolean = True
            Public IsBleeding As Boolean = False
            Private _boneTag As Object = ""
            Public Caption As Object = ""
            Private _hasChanged As Boolean = False
            Private _isFrozen As Boolean = False
            Private _isCollapsed As Boolean = False
            Private _isGrounded As Boolean = False
            Private _hint As Object = ""
            Private _description As Object = ""
            Private _isHidden As Boolean = False
            Private _parentBone As Object = ""
            Private _childBone As Object = ""
            Private _damageAmount As Integer = 0
            Private _isConfigured As Boolean = False
            Private _healthValue As Integer = 10000
            Private _longDelay As Integer = 10000
            Public EnableLogging As Boolean = True
            Public Durability As Short = 0
            Public CanSever As Boolean = False
            Public CanBleed As Boolean = True
            Private _bonePath As Object = ""
            Private _isAttached As Boolean = False
            Private _isBusy As Boolean = True
            Private _errorCode As Short = -666
            Private _isFinished As Boolean = False
            Public AutoStart As Boolean = True
            ''' <summary>
            ''' Created here, so Effects is never Nothing right after construction.
            ''' </summary>
            Public Effects As List(Of Global.Menu.ScriptHost) = New List(Of Global.Menu.ScriptHost)()
            Public HeaderText As Object = ""
            Public Collider As Object = ""
            ''' <summary>
            ''' Defaults to the digit keys D1 through D5, one per action field.
            ''' </summary>
            Private _severKey As Keys = Keys.D1
            Private _bleedKey As Keys = Keys.D2
            Private _detachKey As Keys = Keys.D3
            Private _resetKey As Keys = Keys.D4
            Private _debugKey As Keys = Keys.D5
            Public ShowDebug As Boolean = False
            Public Message As Object = ""
            Private _maxPeds As Integer = 200
            Private _hasPending As Boolean = False
            Private _forceValue As Integer = 0
            Private _isAttached2 As Boolean = False
            Private _isDisposed As Boolean = False

            Public Sub New()
                Holder06.lmo(Me, Holder06.Holder06Slot16)
                rv.jsq("", True, False, rv.jsp)
                rv.jsq("", True, False, rv.jsp)
            End Sub

            ''' <summary>
            ''' Opens the INI file whose path comes from Holder08 slot 10, then reads four fields
            ''' from the section in slot 11. Each read passes the field's current value in and
            ''' stores the result back into that field.
            ''' </summary>
            Private Sub UpdatePeds()
                Dim ini As Global.IniStorage.IniFile = New Global.IniStorage.IniFile(Holder08.lnl(Me, Holder08.Holder08Slot10), "")
                _healthValue = iy.ijo(ini, Holder11.lpm(Me, Holder11.Holder11Slot05), Holder08.lnl(Me, Holder08.Holder08Slot11), _healthValue, True, iy.ijn)
                _longDelay = iy.ijo(ini, Holder11.lpm(Me, Holder11.Holder11Slot06), Holder08.lnl(Me, Holder08.Holder08Slot11), _longDelay, True, iy.ijn)
                ' _childBone is typed Object, so it is converted with CStr before being passed and
                ' the returned string is stored back.
                _childBone = FileQuery.iba(ini, Holder11.lpm(Me, Holder11.Holder11Slot07), Holder08.lnl(Me, Holder08.Holder08Slot11), CStr(_childBone), True, FileQuery.iaz)
                _damageAmount = iy.ijo(ini, Holder11.lpm(Me, Holder11.Holder11Slot08), Holder08.lnl(Me, Holder08.Holder08Slot11), _damageAmount, True, iy.ijn)
                ' Runs only after all four fields have been refreshed.
                Holder06.lmo(Me, Holder06.Holder06Slot13)
            End Sub

            ''' <summary>
            ''' Reads only CanSever, using the same INI path and section as UpdatePeds, with its
            ''' current value passed in.
            ''' </summary>
            Private Sub UpdateMenu()
                Dim ini As Global.IniStorage.IniFile = New Global.IniStorage.IniFile(Holder08.lnl(Me, Holder08.Holder08Slot10), "")
                CanSever = IniValues.joc(ini, Holder09.log(Me, Holder09.Holder09Slot04), Holder08.lnl(Me, Holder08.Holder08Slot11), CanSever, True, IniValues.job)
            End Sub

            Private Function ReadLabel() As String
                Try
                    Return ""
                Catch ex As Exception
                    Return ""
                End Try
            End Function

            Private Function ReadTitle() As String
                Try
                    Return ""
                Catch ex As Exception
                    Return ""
                End Try
            End Function

            ''' <summary>
            ''' DirectCast throws InvalidCastException for any other type. Because the result is
            ''' typed Object, callers must cast it or use late binding to enumerate.
            ''' </summary>
            Friend Shared Function GetWmiEnumerator(o As Object) As Object
                Return DirectCast(o, System.Management.ManagementObjectCollection).GetEnumerator()
            End Function

            Friend Shared Function GetPropertyEnumerator(o As Object) As Object
                Return DirectCast(o, System.Management.PropertyDataCollection).GetEnumerator()
            End Function

            Partial Public Class PedBodyParts
                ''' <summary>
                ''' Holds the ragdoll state seen on the previous UpdateRagdolls call, so a
                ''' true-to-false transition can be detected.
                ''' </summary>
                Private _isRagdolling As Boolean = False
                Private _isPending As Boolean = False
                Private _pendingStates As List(Of PedState) = New List(Of PedState)()
                Public Records As List(Of BoneAttachment) = New List(Of BoneAttachment)()
                ''' <summary>
                ''' The True default is only the value passed in when the constructor reads the flag
                ''' from the INI.
                ''' </summary>
                Public IsPaused As Boolean = True
                ''' <summary>
                ''' The IniFile given to the constructor. ApplyState writes through it.
                ''' </summary>
                Private _context As Object
                Private _lastCheck As DateTime
                Public LastResult As Object = Nothing
                ''' <summary>
                ''' Trimmed to 20 entries inside UpdateRagdolls' throttled block.
                ''' </summary>
                Private _attachedPeds As List(Of Ped) = New List(Of Ped)()
                Private _pedHandles As List(Of Integer) = New List(Of Integer)()

                Public Sub New(ini As Global.IniStorage.IniFile)
                    _context = ini
                    IsPaused = IniValues.joc(_context, "", "", IsPaused, True, IniValues.job)
                End Sub

                ''' <summary>
                ''' Flips the flag and immediately persists it, so the stored value tracks memory.
                ''' Two calls restore the original state.
                ''' </summary>
                Public Sub ApplyState()
                    IsPaused = Not IsPaused
                    ConfigWriter.lfv(_context, "", "", IsPaused, ConfigWriter.lfu)
                End Sub

                ''' <summary>
                ''' Runs once per call in three stages: pending-ragdoll edge detection, record
                ''' processing, then a throttled pass over the attached peds.
                ''' </summary>
                Public Sub UpdateRagdolls()
                    Dim isRagdolling As Boolean = ActionCheck.jev(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), ActionCheck.jed)
                    ' Fires only when a request is pending, the ped was ragdolling last call and
                    ' is not now. For example, the states True then False trigger it once, and
                    ' _isPending is cleared so it does not repeat.
                    If _isPending AndAlso Not isRagdolling AndAlso _isRagdolling Then
                        _isPending = False
                        HotkeyBinder.ifi(Me, EntityKeys.jcr(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityKeys.jbx), HotkeyBinder.ifh)
                    End If
                    ' Stored after the check so the next call compares against this call's state.
                    _isRagdolling = isRagdolling

                    ' Walks backward so RemoveRecordAt(i) never shifts records not yet visited.
                    ' With three records, removing index 2 leaves indices 0 and 1 unchanged.
                    For i As Integer = CountRecords(Records) - 1 To 0 Step -1
                        Try
                            Holder40.lua(Records(i), Holder40.Holder40Slot01)
                        Catch ex As Exception
                            ' A failing record is dropped only when NativeInput.ibh returns 0 for
                            ' the converted exception. Otherwise it stays and is retried on the
                            ' next call.
                            If NativeInput.ibh(Converter.idx(ex, Converter.idi), "", False, NativeInput.ibg) = 0 Then
                                RemoveRecordAt(Records, i)
                            End If
                        End Try
                    Next

                    Dim currentTime As DateTime = Clock.iat(Clock.ias)
                    Dim elapsed As TimeSpan = TimeMath.iav(currentTime, _lastCheck, TimeMath.iau)
                    ' Limits the ped pass to once every 500 ms or more. The clock is read again
                    ' rather than reusing currentTime.
                    If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 500.0R Then
                        _lastCheck = Clock.iat(Clock.ias)
                        For Each trackedPed As Ped In _attachedPeds
                            ' Exceptions are swallowed per ped, so one bad entry does not stop the
                            ' rest of the loop.
                            Try
                                If EntityChecks.iio(trackedPed, EntityChecks.iie) Then
                                    If ActionCheck.jev(trackedPed, ActionCheck.jee) OrElse EntityKeys.jcr(trackedPed, EntityKeys.jcb) >= 0 Then
                                        ' Applied only to peds that pass the first check and then
                                        ' either the ActionCheck test or have a non-negative
                                        ' EntityKeys value.
                                        PedRagdoll.jge(trackedPed, 2000, 2000, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.jgd)
                                        NativeInvoker.jhd(CType(&HA9A41C1E940FB0E8UL, Hash), New InputArgument() {NativeArgs.ivz(trackedPed, NativeArgs.ivy), ArgValues.jil(1, ArgValues.jik)}, NativeInvoker.jhc)
                                        NativeInvoker.jhd(CType(&H9D64D7405520E3D3UL, Hash), New InputArgument() {NativeArgs.ivz(trackedPed, NativeArgs.ivy), ArgValues.jil(1, ArgValues.jik)}, NativeInvoker.jhc)
                                        NativeInvoker.jhd(CType(&HB8BEC0CA6F0EDB0FUL, Hash), New InputArgument() {NativeArgs.ivz(trackedPed, NativeArgs.ivy)}, NativeInvoker.jhc)
                                        AnimationPlayer2.jea(trackedPed, AnimationPlayer2.jdt)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                        ' Removes from the front until 20 remain. For example, 23 entries lose
                        ' indices 0 three times, which drops the first three added.
                        While CountPeds(_attachedPeds) > 20
                            RemovePedAt(_attachedPeds, 0)
                        End While
                    End If
                End Sub

                ''' <summary>
                ''' Both loops walk backward and swallow per-item exceptions. The lists are then
                ''' cleared regardless, so every entry is discarded even if its teardown failed.
                ''' </summary>
                Public Sub CleanUpStates()
                    For i As Integer = CountTargets(_pendingStates) - 1 To 0 Step -1
                        Try
                            Holder40.lua(_pendingStates(i), Holder40.Holder40Slot02)
                        Catch ex As Exception
                        End Try
                    Next
                    ClearTargets(_pendingStates)
                    For j As Integer = CountRecords(Records) - 1 To 0 Step -1
                        Try
                            Holder27.lsf(Records(j), Holder27.Holder27Slot05)
                        Catch ex As Exception
                        End Try
                    Next
                    ClearRecords(Records)
                End Sub

                ''' <summary>
                ''' Returns True whenever the Holder36 call does not throw. Because that call comes
                ''' first, a throw returns False without touching _isPending.
                ''' </summary>
                Public Function TrySetRagdoll(pedHandle As Integer, minDuration As Integer, maxDuration As Integer) As Boolean
                    Try
                        Holder36.ltn(pedHandle, minDuration, maxDuration, Holder36.Holder36Slot02)
                        ' Only the handle from this lookup arms _isPending. It is the same lookup
                        ' UpdateRagdolls uses when the pending ragdoll ends.
                        If pedHandle = EntityKeys.jcr(ModelLookup.iha(GameWorld.igv(GameWorld.igu), ModelLookup.igw), EntityKeys.jbx) Then
                            _isPending = True
                        End If
                        Return True
                    Catch ex As Exception
                        Return False
                    End Try
                End Function
            End Class
        End Class
    End Class
End Namespace
