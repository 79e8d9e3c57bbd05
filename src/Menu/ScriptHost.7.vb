Namespace Menu
Partial Public Class ScriptHost
    Partial Public Class Incidents
        Public Target As Object
        Private _cachedValue As Object
        Private Limit As Integer
        Private Offset As Integer
        Private Capacity As Integer
        Public Owner As Object
        Dim Level As Integer

        ''' <summary>
        ''' Any exception yields an empty string rather than propagating; the other Load functions
        ''' follow the same rule.
        ''' </summary>
        Private Function LoadText() As String
            Dim result As String
            Try
                result = HashLookup.iaj(91614, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Private Function LoadName() As String
            Dim result As String
            Try
                result = HashLookup.iaj(91786, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Private Function LoadDescription() As String
            Dim result As String
            Try
                result = BlipFactory.iei(ScriptResolver.kza(Me, ScriptResolver.kys), HashLookup.iaj(91886, HashLookup.iag), BlipFactory.ieh)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Private Function LoadSummary() As String
            Dim result As String
            Try
                result = HashLookup.iaj(91904, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Private Function LoadPath() As String
            Dim result As String
            Try
                ' The first message needs both CanBleed and IsGrounded; either flag alone gives
                ' the second.
                If Me.CanBleed AndAlso Me.IsGrounded Then
                    result = MessageFormatter.ifs(ScriptResolver.kza(Me, ScriptResolver.kys), HashLookup.iaj(91924, HashLookup.iag), DirectCast(Me._effectName, String), MessageFormatter.ifr)
                Else
                    result = MessageFormatter.ifs(ScriptResolver.kza(Me, ScriptResolver.kys), HashLookup.iaj(91960, HashLookup.iag), DirectCast(Me._effectName, String), MessageFormatter.ifr)
                End If
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Private Function LoadHeader() As String
            Dim result As String
            Try
                result = HashLookup.iaj(91996, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Private Function LoadFooter() As String
            Dim result As String
            Try
                result = HashLookup.iaj(92044, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Public Sub Refresh()
            ' Only when both CanBleed and IsGrounded are set does the second message show;
            ' LoadPath tests the same pair in the opposite order.
            If Not Me.CanBleed OrElse Not Me.IsGrounded Then
                MessagePresenter.kzm(Me, MessageFormatter.ifs(ScriptResolver.kza(Me, ScriptResolver.kys), HashLookup.iaj(92084, HashLookup.iag), DirectCast(Me._effectName, String), MessageFormatter.ifr), Nothing, False, MessagePresenter.kzk)
            Else
                MessagePresenter.kzm(Me, MessageFormatter.ifs(ScriptResolver.kza(Me, ScriptResolver.kys), HashLookup.iaj(92118, HashLookup.iag), DirectCast(Me._effectName, String), MessageFormatter.ifr), Nothing, False, MessagePresenter.kzk)
            End If
            ScriptResolver.kza(Me, ScriptResolver.kyt)
            ' A failed parse of _boneKey is swallowed and Level keeps its previous value.
            Try
                Me.Level = IntParser.ihq(DirectCast(Me._boneKey, String), IntParser.ihp)
            Catch ex As Exception
            End Try
        End Sub

        Public Sub UpdateMaxFlag()
            ' Cleared first so the flag stays False if the StatusFlags call throws.
            Me._isConnected = False
            StatusFlags.lgy(Me, StatusFlags.lgt)
            ' True only when Level is exactly 1000 after the StatusFlags call; any other value,
            ' including anything above 1000, leaves it False.
            Me._isConnected = Me.Level = 1000
        End Sub

        Public Sub Sync()
            ' Reset first so IsReady is True only when NativeInput.ibh returns exactly 0.
            Me.IsReady = False
            MessagePresenter.kzm(Me, Holder01.lkr(Me, Holder01.Holder01Slot13), Nothing, False, MessagePresenter.kzk)
            ScriptResolver.kza(Me, ScriptResolver.kyt)
            If NativeInput.ibh(DirectCast(Me._boneKey, String), Holder01.lkr(Me, Holder01.Holder01Slot14), False, NativeInput.ibg) = 0 Then
                Me.IsReady = True
                Me.Owner = Me._boneKey
            Else
                Me.Owner = Me._boneKey
            End If
            ' Owner is _boneKey on both branches above, and is then replaced by the FileFilters
            ' result here.
            Me.Owner = FileFilters.iqk(Me.Owner, HashLookup.iaj(92152, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(92180, HashLookup.iag), DirectCast(Me.Target, String), BlipFactory.ieh), FileFilters.iqj)
        End Sub

        Private Function LoadValue() As Object
            Dim result As Object
            Try
                result = HashLookup.iaj(92202, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Always returns True; failures inside the calls propagate as exceptions, not as False.
        ''' </summary>
        Public Function Initialize() As Boolean
            ActionInvoker.itl(Me, False, False, ActionInvoker.itj)
            OptionReader.irm(Me, TextFormatter.its(ListFormatter.itq(ResourceLookup.ljt(Me, ResourceLookup.ljk), SettingFormatter.kfg(Me, DirectCast(Me._boneName, String), SettingFormatter.kfc), ListFormatter.ito), TextFormatter.itr), OptionReader.irj)
            Return True
        End Function

        Private Function BuildKey(value As String) As String
            Dim result As String = ""
            ' One pass per count from EntityKeys.jcr; a count of zero skips the loop and returns
            ' an empty string. The count minus one is cast to Short, so counts above 32768 throw
            ' OverflowException.
            For i As Short = 0 To CShort(EntityKeys.jcr(value, EntityKeys.jcc) - 1)
                result = MessageFormatter.ifs(result, CharFormat.kbi(CharPicker.joe(Localizer.lhx(Me, Localizer.lhn), ArrayHelper.jlf(PathResolver.jqa(PathResolver.jpz), 0, EntityKeys.jcr(Localizer.lhx(Me, Localizer.lhn), EntityKeys.jcc), ArrayHelper.jle), CharPicker.jod), CharFormat.kbh), CharFormat.kbi(CharPicker.joe(value, i, CharPicker.jod), CharFormat.kbh), MessageFormatter.ifr)
            Next
            Return result
        End Function

        Private Sub InitCounters()
            Dim ini As New IniStorage.IniFile(Localizer.lhx(Me, Localizer.lhg), "")
            ' Each read is handed the field's current value, and all four use the same ini file
            ' and section.
            Me.Offset = IniIntegers.ijo(ini, Holder01.lkr(Me, Holder01.Holder01Slot15), Localizer.lhx(Me, Localizer.lhh), Me.Offset, True, IniIntegers.ijn)
            Me.Capacity = IniIntegers.ijo(ini, Holder01.lkr(Me, Holder01.Holder01Slot16), Localizer.lhx(Me, Localizer.lhh), Me.Capacity, True, IniIntegers.ijn)
            Me._cachedValue = FileQuery.iba(ini, Holder01.lkr(Me, Holder01.Holder01Slot17), Localizer.lhx(Me, Localizer.lhh), DirectCast(Me._cachedValue, String), True, FileQuery.iaz)
            Me.Limit = IniIntegers.ijo(ini, Holder01.lkr(Me, Holder01.Holder01Slot18), Localizer.lhx(Me, Localizer.lhh), Me.Limit, True, IniIntegers.ijn)
            ' Runs only after all four counters have been read.
            StatusFlags.lgy(Me, StatusFlags.lgp)
        End Sub

        Private Sub InitFlags()
            Dim ini As New IniStorage.IniFile(Localizer.lhx(Me, Localizer.lhg), "")
            ' The current CanBleed is handed in, from the same ini file and section as
            ' InitCounters.
            Me.CanBleed = IniValues.joc(ini, Localizer.lhx(Me, Localizer.lht), Localizer.lhx(Me, Localizer.lhh), Me.CanBleed, True, IniValues.job)
        End Sub

        Private Function LoadCaption() As String
            Dim result As String
            Try
                result = HashLookup.iaj(92372, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Private Function LoadNotes() As String
            Dim result As String
            Try
                result = HashLookup.iaj(92398, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Partial Public Class PedEffects
            Dim _isInitialized As Boolean
            Dim _alarmed As Boolean
            Dim _entries As List(Of PedEntry)
            Public Hits As List(Of BodyHit)
            Public Enabled As Boolean
            Dim _owner As Object
            Dim _lastTimestamp As Date
            Public Tag As Object
            Dim _detectedPeds As List(Of GTA.Ped)
            Dim _detectedIds As List(Of Integer)

            Sub New(o As IniStorage.IniFile)
                Diagnostics2.iad(Diagnostics2.hzj)
                Diagnostics2.iad(Diagnostics2.hzk)
                Me._isInitialized = False
                Me._alarmed = False
                Me._entries = New List(Of PedEntry)
                Me.Hits = New List(Of BodyHit)
                ' True is the value handed to the ini read below, rather than the field's initial
                ' False.
                Me.Enabled = True
                Me.Tag = Nothing
                Me._detectedPeds = New List(Of GTA.Ped)
                Me._detectedIds = New List(Of Integer)
                Me._owner = o
                ' The same two keys are written by Flush, so a toggled value is read back here on
                ' the next construction.
                Me.Enabled = IniValues.joc(Me._owner, HashLookup.iaj(8408, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), Me.Enabled, True, IniValues.job)
            End Sub

            Public Sub Flush()
                ' Each call flips the setting and saves it at once; two calls restore the original
                ' value.
                Me.Enabled = Not Me.Enabled
                ConfigWriter.lfv(Me._owner, HashLookup.iaj(8408, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), Me.Enabled, ConfigWriter.lfu)
            End Sub
        End Class
    End Class
End Class
End Namespace
