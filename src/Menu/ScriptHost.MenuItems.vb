' Defines the menu item and menu page data holders nested in ScriptHost, plus a partial Incidents
' class that keeps per-ped dismemberment state. MenuItem stores its display settings and formats
' its text through SettingFormatter at most once, on the first read of Text, when localization was
' requested in its constructor. MenuPage holds an item list and finds items by caption. Incidents
' declares two native bone-drawing calls and builds message, key and bleed texts from strings
' fetched out of HashLookup.Table by numeric id.
Imports System.Runtime.InteropServices
Imports GTA.Math

Namespace Menu
    Partial Public Class ScriptHost

        ''' <summary>
        ''' All settings are public fields with no validation, so callers can change any of them at
        ''' any time.
        ''' </summary>
        Public Class MenuItem
            Public Caption As Object
            Public Value As Object
            Private _parentMenu As Object = Nothing
            Public DescriptionLines As New List(Of String)
            Public ScrollSpeed As Double = 0.015
            Public ScrollOffset As Double = 0
            Public FadeSpeed As Double = 0.015
            Public DescriptionPosition As TDescriptionPosMode = TDescriptionPosMode.bottom
            Public Offset As Vector2 = New Vector2(0, 0)
            Public Tooltip As Object = ""
            Public Size As Vector2 = New Vector2(1, 1)
            Public Scale As Double = 1
            Public SelectAction As menuResult = menuResult.selectItem
            Public Payload As Object
            Public Handler As Object
            Public Tag As Object
            Public Context As Object
            Public Source As Object
            Public Alpha As Byte = 150
            ''' <summary>
            ''' These three colors are copied from shared values when each item is constructed, so
            ''' later changes to the shared values do not reach existing items.
            ''' </summary>
            Public HighlightColor As Color = ColorFactory.Create(ColorFactory.HighlightTarget)
            Public BorderColor As Color = ScriptHost.SelectionColor
            Public TextColor As Color = ScriptHost.BorderColor
            Public IsSelected As Boolean = False
            Public IsEnabled As Boolean = False
            Public Icon As Object = Nothing
            Public IsChecked As Boolean = False
            Public Position As New Vector2()
            Public Padding As New Vector2()
            ''' <summary>
            ''' Holds the raw text until the first qualifying read of Text, and the formatted text
            ''' after that.
            ''' </summary>
            Private _currentText As Object
            Private _isActive As Boolean = False
            ''' <summary>
            ''' Set once formatting has run, so a later read does not format the already formatted
            ''' text again.
            ''' </summary>
            Private _isDirty As Boolean = False
            Public Description As Object = ""
            Public IsDescribed As Boolean = True

            Public Property Text As String
                Get
                    ' Formatting needs localize to have been True, no earlier formatting, and
                    ' either no parent or a parent whose IsMultiSelect is True. For example, with
                    ' localize True and a parent whose IsMultiSelect is False, the raw text is
                    ' returned on every read.
                    Dim shouldTranslate As Boolean = Not _isDirty AndAlso _isActive AndAlso (_parentMenu Is Nothing OrElse DirectCast(_parentMenu, ScriptHost).IsMultiSelect)
                    If shouldTranslate Then
                        _isDirty = True
                        _currentText = SettingFormatter.Format(Game.Animation.Language, CStr(_currentText), SettingFormatter.TextTarget)
                    End If
                    Return CStr(_currentText)
                End Get
                Set(value As String)
                    ' The setter leaves _isDirty alone, so text assigned after the first formatted
                    ' read is returned unformatted.
                    _currentText = value
                End Set
            End Property

            ''' <summary>
            ''' Formatting is deferred to the Text getter, so assigning Text here only stores the
            ''' raw string.
            ''' </summary>
            Public Sub New(parent As ScriptHost, caption As String, text As String, Optional localize As Boolean = False)
                _parentMenu = parent
                Me.Caption = caption
                _isActive = localize
                Me.Text = text
            End Sub

            Public Function ResolveOwner() As Object
                Return PedPropertyGetter.GetValue(Me, PedPropertyGetter.OwnerTarget)
            End Function

            Public Function GetValueText() As String
                ' CStr(Nothing) gives an empty string, so an unset Value returns Text alone. For
                ' example, Text "Speed: " with Value 3 gives "Speed: 3". Reading Text here can
                ' trigger the one-time formatting.
                If CStr(Value) <> "" Then
                    Return Text & CStr(Value)
                Else
                    Return Text
                End If
            End Function

            ''' <summary>
            ''' Members start at 1, so a zero value of this type matches no named member.
            ''' </summary>
            Public Enum TDescriptionPosMode As Integer
                side = 1
                bottom = 2
                custom = 3
                sideAutosize = 4
                sideAutosizeYFix = 5
            End Enum
        End Class

        Public Class MenuPage
            Public Tag As Object
            Public Items As New List(Of MenuItem)
            Public FilteredItems As New List(Of MenuItem)
            Public Title As Object
            Public SelectedIndex As Integer = 0
            Public Anchor As Object = Nothing
            ''' <summary>
            ''' Taken once when the page is constructed.
            ''' </summary>
            Public CreatedAt As DateTime = Clock.GetTime(Clock.NowTarget)

            Public Sub New(title As String)
                Me.Title = title
            End Sub

            ''' <summary>
            ''' Searches only Items, not FilteredItems. It returns the first item whose caption
            ''' equals name, or Nothing when no caption matches.
            ''' </summary>
            Public Function FindItemByName(name As String) As MenuItem
                Dim found As MenuItem = Nothing
                For Each item As MenuItem In Items
                    If CStr(item.Caption) = name Then
                        found = item
                        Exit For
                    End If
                Next
                Return found
            End Function
        End Class

        Partial Public Class Incidents
            Private _isDismembered As Boolean
            Private _fadeTime As Double
            Private _isBoneDrawn As Boolean
            Private _boneCount As Integer
            Private _isLimbRemoved As Boolean
            Private _isHeadRemoved As Boolean
            Private _isTorsoRemoved As Boolean
            Private _lastHitTime As DateTime
            Private _isBleeding As Boolean
            Private _isBurning As Boolean
            Private _isExploding As Boolean
            Private _isRagdoll As Boolean
            Private _isTracked As Boolean
            Public IsAlive As Boolean
            Private _activeBoneKey As Object
            Public IsVisibleBody As Boolean
            Private _isFrozen As Boolean
            Private _isScripted As Boolean
            Private _isLocked As Boolean
            Private _isReady As Boolean
            Private _spawnTime As DateTime
            Private _weaponName As Object
            Private _modelName As Object
            Private _isInvincible As Boolean
            Private _isFalling As Boolean
            Public IsCritical As Boolean
            Public Menus As List(Of ScriptHost)
            Private _animationName As Object
            Private _lastUpdate As DateTime
            Public Health As Byte
            Private _cooldownEnd As DateTime
            Private _shotCount As Integer
            Private _isPaused As Boolean
            Public Status As TStatus
            Private _fireKey As Keys
            Private _aimKey As Keys
            Private _reloadKey As Keys
            Private _jumpKey As Keys
            Private _crouchKey As Keys
            Private _isInjured As Boolean

            ''' <summary>
            ''' Bodies stay empty because DllImport binds the calls to the native library's exports.
            ''' SetLastError lets a caller read the native error code through
            ''' Marshal.GetLastWin32Error after a call.
            ''' </summary>
            <DllImport("DismembermentASI.asi", EntryPoint:="AddBoneDraw", CharSet:=CharSet.Auto, SetLastError:=True)>
            Public Shared Sub AddBoneDraw(pedHandle As Integer, boneStart As Integer, boneEnd As Integer)
            End Sub

            <DllImport("DismembermentASI.asi", EntryPoint:="RemoveBoneDraw", CharSet:=CharSet.Auto, SetLastError:=True)>
            Public Shared Sub RemoveBoneDraw(pedHandle As Integer)
            End Sub

            ''' <summary>
            ''' Resets through ActionInvoker, then shows one of two notifications: the first when
            ''' the ped cannot bleed or is not grounded, the second otherwise. It then refreshes,
            ''' records the current bone key, and returns False only when that key matches a
            ''' looked-up string.
            ''' </summary>
            Private Function TryDismember() As Boolean
                ActionInvoker.Invoke(Me, False, False, ActionInvoker.ResetTarget)
                If Not CanBleed OrElse Not IsGrounded Then
                    MessagePresenter.Show(Me, ScriptResolver.GetText(Me, ScriptResolver.NameTarget) & HashLookup.GetString(81302, HashLookup.Table) & SettingFormatter.Format(Me, CStr(_boneName), SettingFormatter.BoneTarget), Nothing, False, MessagePresenter.NotifyTarget)
                Else
                    MessagePresenter.Show(Me, ScriptResolver.GetText(Me, ScriptResolver.NameTarget) & HashLookup.GetString(81330, HashLookup.Table) & SettingFormatter.Format(Me, CStr(_boneName), SettingFormatter.BoneTarget), Nothing, False, MessagePresenter.NotifyTarget)
                End If
                ScriptResolver.GetText(Me, ScriptResolver.RefreshTarget)
                ' BuildBoneKey reads _activeBoneKey, so it depends on this method having run
                ' first.
                _activeBoneKey = _boneKey
                If OptionReader.Matches(CStr(_boneKey), HashLookup.GetString(81348, HashLookup.Table), OptionReader.TextTarget) Then
                    Return False
                End If
                Return True
            End Function

            Friend Function BuildBoneKey() As String
                ' Appends a fixed looked-up suffix to the active bone key and resolves the result
                ' through PathHelper.
                Return CStr(PathHelper.Resolve(CStr(_activeBoneKey) & HashLookup.GetString(81420, HashLookup.Table), PathHelper.KeyTarget))
            End Function

            Public Function ReadStatusText() As String
                Dim result As String
                Try
                    ' CStr can throw when _rawValue cannot be converted. In that case the catch
                    ' block retries the same conversion with a different suffix.
                    result = CStr(_rawValue) & HashLookup.GetString(81446, HashLookup.Table)
                Catch ex As Exception
                    result = CStr(_rawValue) & HashLookup.GetString(81462, HashLookup.Table)
                End Try
                Return result
            End Function

            Public Function CanDismember() As Boolean
                ' CanDismember and IsLimbAttached differ only in the first two flags passed to
                ' LimbQuery. Both mark the status flags only when the query returns True.
                Dim result As Boolean = CBool(LimbQuery.Query(Me, False, True, True, LimbQuery.StateTarget))
                If result Then
                    StatusFlags.Apply(Me, StatusFlags.MarkTarget)
                End If
                Return result
            End Function

            Public Function IsLimbAttached() As Boolean
                Dim result As Boolean = CBool(LimbQuery.Query(Me, True, False, True, LimbQuery.StateTarget))
                If result Then
                    StatusFlags.Apply(Me, StatusFlags.MarkTarget)
                End If
                Return result
            End Function

            Friend Function GetBleedPercentText() As String
                Dim amount As Integer = 0
                ' Level takes priority over _bleedRate. When both are zero or negative, the result
                ' is an empty string.
                If Level > 0 Then
                    amount = Level
                ElseIf _bleedRate > 0 Then
                    amount = _bleedRate
                End If
                If amount > 0 Then
                    ' Any amount from 1 to 200 is raised to 500, so the displayed figure is never
                    ' below 5. For example, Level 150 gives "5" and Level 350 gives "3.5", each
                    ' followed by the looked-up suffix.
                    If amount <= 200 Then
                        amount = 500
                    End If
                    Return CStr(amount / 100) & HashLookup.GetString(70862, HashLookup.Table)
                Else
                    Return ""
                End If
            End Function
        End Class

    End Class
End Namespace
