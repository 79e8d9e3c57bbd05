' Holds the state of an overlay object and its helpers. The constructor sets the defaults and
' reads the counters from an ini file. A small HTTP request and reply exchange runs on a
' background task, and a set of text loaders each fall back to the empty string on any exception.
' SendRequest stores a pending task in _reply, and ReadReply later writes that task's text into
' _boneKey, which Refresh and Sync then read. Refresh can change Level from that text,
' UpdateMaxFlag turns Level into _isConnected, and a nested PedEffects keeps an Enabled switch
' that it reads from and writes back to the ini.
Namespace Menu
Partial Public Class ScriptHost
    Partial Public Class Incidents
        Public Target As Object
        ''' <summary>
        ''' Starts as "" and is then replaced from the ini by InitCounters, which passes the current
        ''' value as the fallback.
        ''' </summary>
        Private _cachedValue As Object
        ''' <summary>
        ''' Limit keeps the Integer default of 0, while Offset and Capacity start at 10000.
        ''' InitCounters then reads all three from the ini, and each read falls back to the field's
        ''' current value.
        ''' </summary>
        Private Limit As Integer
        Private Offset As Integer
        Private Capacity As Integer
        Public Owner As Object
        ''' <summary>
        ''' Starts at 200, so UpdateMaxFlag yields False until Refresh stores exactly 1000 here.
        ''' </summary>
        Dim Level As Integer
        ''' <summary>Set when the head countdown of the overlay runs out; the next due trigger takes it and does nothing.</summary>
        Private gps As Boolean
        ''' <summary>The pending reply of the last request (SendRequest); ReadReply takes it.</summary>
        Private _reply As System.Threading.Tasks.Task(Of String)

        ''' <summary>
        ''' The overlay as a new mod session starts it (initial values as its twin, the former
        ''' PedTracking LimbState, gives them): not registered yet (a fade start of -1 keeps the
        ''' overlay on until a reply says otherwise), due to ask at its first check (IsDead), to show
        ''' at its first tick (_isBleeding) and to send its notice once (_isClimbing, no random offset
        ''' picked: -666); no name, key or reply yet, hot keys 1 to 5, and its counters read from its
        ''' ini. The mod sets the title (_logPath), the product (_effectName) and the amount
        ''' (_bleedRate) after creating it.
        ''' </summary>
        Public Sub New()
            Diagnostics2.iad(Diagnostics2.hzj)
            Diagnostics2.iad(Diagnostics2.hzk)
            _boneName = ""
            _boneKey = ""
            _rawValue = ""
            _logPath = ""
            _effectName = ""
            _cachedValue = ""
            Target = ""
            Owner = ""
            IsDead = True
            _fadeStart = -1.0R
            _fadeTime = -1.0R
            _boneCount = -1
            _isBleeding = True
            _isClimbing = True
            _jitterOffset = -666
            Level = 200
            Offset = 10000
            Capacity = 10000
            CanBleed = False
            IsGrounded = True
            IsCritical = True
            IsAlive = True
            Menus = New List(Of ScriptHost)
            _fireKey = System.Windows.Forms.Keys.D1
            _aimKey = System.Windows.Forms.Keys.D2
            _reloadKey = System.Windows.Forms.Keys.D3
            _crouchKey = System.Windows.Forms.Keys.D4
            _jumpKey = System.Windows.Forms.Keys.D5
            ' Must run after the defaults above, because each ini read in InitCounters uses the
            ' field's current value as its fallback.
            InitCounters()
        End Sub

        ''' <summary>
        ''' Sends a request of the registration exchange (address, optional text to post). The
        ''' mod's requests go to loopback only, carrying the address as the path; nothing answers
        ''' there, so the reply stays empty, which the callers take as a refusal. With wait set it
        ''' waits for the answer (15 s at most).
        ''' </summary>
        Friend Sub SendRequest(address As String, data As Object, wait As Boolean)
            Dim url As String = "http://127.0.0.1/" & Uri.EscapeDataString(If(address, ""))
            ' A Nothing data makes Fetch do a plain download; any other value goes through CStr,
            ' which throws on the caller's thread if it cannot convert.
            Dim body As String = If(data Is Nothing, Nothing, CStr(data))
            ' Each call replaces _reply, so the reply of an earlier request that was never read is
            ' dropped, although its task keeps running.
            _reply = System.Threading.Tasks.Task.Run(Function() Fetch(url, body))
            If wait Then
                ' The Boolean from Wait is ignored. After 15 s the method returns with the task
                ' still pending, and ReadReply then waits up to another 15 s.
                _reply.Wait(15000)
            End If
        End Sub

        Private Shared Function Fetch(url As String, body As String) As String
            ' Every exception, including connection failures and HTTP error statuses, becomes "".
            ' The task therefore never faults, and reading its Result cannot throw.
            Try
                Using client As New System.Net.WebClient()
                    If body Is Nothing Then
                        Return client.DownloadString(url)
                    End If
                    ' UploadString sends the body with POST, the WebClient default.
                    Return client.UploadString(url, body)
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Waits for the reply of the last request (15 s at most) and keeps it in _boneKey. A reply
        ''' that never comes is the empty text.
        ''' </summary>
        Friend Function ReadReply() As Object
            Dim text As String = ""
            ' Result is read only from a task that finished within the wait. If no request was
            ' sent or the wait times out, "" overwrites _boneKey.
            If _reply IsNot Nothing AndAlso _reply.Wait(15000) Then
                text = _reply.Result
            End If
            _boneKey = text
            Return _boneKey
        End Function

        ''' <summary>
        ''' Splits a reply "first;second" at its first ';'. Without one, second is empty.
        ''' </summary>
        Friend Sub SplitReply(text As String, ByRef first As String, ByRef second As String)
            ' For "ab;c;d" this gives first "ab" and second "c;d". For Nothing it gives "" and "".
            Dim at As Integer = If(text, "").IndexOf(";"c)
            If at < 0 Then
                first = If(text, "")
                second = ""
            Else
                first = text.Substring(0, at)
                second = text.Substring(at + 1)
            End If
        End Sub

        ''' <summary>
        ''' Like the other Load functions, this returns "" whenever the lookup throws, so callers
        ''' never see an exception from it.
        ''' </summary>
        Friend Function LoadText() As String
            Dim result As String
            Try
                result = HashLookup.iaj(91614, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Friend Function LoadName() As String
            Dim result As String
            Try
                result = HashLookup.iaj(91786, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Friend Function LoadDescription() As String
            Dim result As String
            Try
                result = BlipFactory.iei(ScriptResolver.kza(Me, ScriptResolver.kys), HashLookup.iaj(91886, HashLookup.iag), BlipFactory.ieh)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Friend Function LoadSummary() As String
            Dim result As String
            Try
                result = HashLookup.iaj(91904, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Friend Function LoadPath() As String
            Dim result As String
            Try
                ' The branch taken depends on both CanBleed and IsGrounded. A _effectName that is
                ' not a String makes DirectCast throw, and the result becomes "".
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

        Friend Function LoadHeader() As String
            Dim result As String
            Try
                result = HashLookup.iaj(91996, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Friend Function LoadFooter() As String
            Dim result As String
            Try
                result = HashLookup.iaj(92044, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Public Sub Refresh()
            ' This test is the negation of the one in LoadPath. With the constructor defaults
            ' (CanBleed False, IsGrounded True) it takes the first branch.
            If Not Me.CanBleed OrElse Not Me.IsGrounded Then
                MessagePresenter.kzm(Me, MessageFormatter.ifs(ScriptResolver.kza(Me, ScriptResolver.kys), HashLookup.iaj(92084, HashLookup.iag), DirectCast(Me._effectName, String), MessageFormatter.ifr), Nothing, False, MessagePresenter.kzk)
            Else
                MessagePresenter.kzm(Me, MessageFormatter.ifs(ScriptResolver.kza(Me, ScriptResolver.kys), HashLookup.iaj(92118, HashLookup.iag), DirectCast(Me._effectName, String), MessageFormatter.ifr), Nothing, False, MessagePresenter.kzk)
            End If
            ScriptResolver.kza(Me, ScriptResolver.kyt)
            Try
                ' If this call throws, the exception is swallowed and Level keeps its prior value,
                ' which is 200 right after construction.
                Me.Level = IntParser.ihq(DirectCast(Me._boneKey, String), IntParser.ihp)
            Catch ex As Exception
            End Try
        End Sub

        Public Sub UpdateMaxFlag()
            ' _isConnected is False while StatusFlags.lgy runs. Afterwards it is True only if
            ' Level equals exactly 1000; for example 999 or 1001 leave it False.
            Me._isConnected = False
            StatusFlags.lgy(Me, StatusFlags.lgt)
            Me._isConnected = Me.Level = 1000
        End Sub

        Public Sub Sync()
            ' IsReady is cleared first and set again only when NativeInput.ibh returns 0.
            Me.IsReady = False
            MessagePresenter.kzm(Me, Holder01.lkr(Me, Holder01.Holder01Slot13), Nothing, False, MessagePresenter.kzk)
            ScriptResolver.kza(Me, ScriptResolver.kyt)
            If NativeInput.ibh(DirectCast(Me._boneKey, String), Holder01.lkr(Me, Holder01.Holder01Slot14), False, NativeInput.ibg) = 0 Then
                Me.IsReady = True
                ' Owner takes _boneKey on both branches, so only IsReady depends on the
                ' comparison.
                Me.Owner = Me._boneKey
            Else
                Me.Owner = Me._boneKey
            End If
            ' Owner is then rewritten from itself and text built with Target. A Target that is not
            ' a String makes DirectCast throw here.
            Me.Owner = FileFilters.iqk(Me.Owner, HashLookup.iaj(92152, HashLookup.iag), BlipFactory.iei(HashLookup.iaj(92180, HashLookup.iag), DirectCast(Me.Target, String), BlipFactory.ieh), FileFilters.iqj)
        End Sub

        Friend Function LoadValue() As Object
            Dim result As Object
            Try
                result = HashLookup.iaj(92202, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Public Function Initialize() As Boolean
            ' Initialize does not check the outcome of these calls and returns True whenever they
            ' complete without throwing.
            ActionInvoker.itl(Me, False, False, ActionInvoker.itj)
            OptionReader.irm(Me, TextFormatter.its(ListFormatter.itq(ResourceLookup.ljt(Me, ResourceLookup.ljk), SettingFormatter.kfg(Me, DirectCast(Me._boneName, String), SettingFormatter.kfc), ListFormatter.ito), TextFormatter.itr), OptionReader.irj)
            Return True
        End Function

        Friend Function BuildKey(value As String) As String
            Dim result As String = ""
            ' The bound is EntityKeys.jcr(value) - 1 converted to Short. A result of 0 gives the
            ' range 0 To -1, which runs no passes and returns "". A result above 32768 makes
            ' CShort overflow.
            For i As Short = 0 To CShort(EntityKeys.jcr(value, EntityKeys.jcc) - 1)
                ' Each pass appends two parts to result. One part is computed from Localizer text
                ' with an index from ArrayHelper, and the other is taken from value at position i.
                result = MessageFormatter.ifs(result, CharFormat.kbi(CharPicker.joe(Localizer.lhx(Me, Localizer.lhn), ArrayHelper.jlf(PathResolver.jqa(PathResolver.jpz), 0, EntityKeys.jcr(Localizer.lhx(Me, Localizer.lhn), EntityKeys.jcc), ArrayHelper.jle), CharPicker.jod), CharFormat.kbh), CharFormat.kbi(CharPicker.joe(value, i, CharPicker.jod), CharFormat.kbh), MessageFormatter.ifr)
            Next
            Return result
        End Function

        Friend Sub InitCounters()
            ' The ini file path comes from Localizer.lhx. All four reads below use the same
            ' section (lhh) and differ only in their key.
            Dim ini As New IniStorage.IniFile(Localizer.lhx(Me, Localizer.lhg), "")
            Me.Offset = IniIntegers.ijo(ini, Holder01.lkr(Me, Holder01.Holder01Slot15), Localizer.lhx(Me, Localizer.lhh), Me.Offset, True, IniIntegers.ijn)
            Me.Capacity = IniIntegers.ijo(ini, Holder01.lkr(Me, Holder01.Holder01Slot16), Localizer.lhx(Me, Localizer.lhh), Me.Capacity, True, IniIntegers.ijn)
            Me._cachedValue = FileQuery.iba(ini, Holder01.lkr(Me, Holder01.Holder01Slot17), Localizer.lhx(Me, Localizer.lhh), DirectCast(Me._cachedValue, String), True, FileQuery.iaz)
            Me.Limit = IniIntegers.ijo(ini, Holder01.lkr(Me, Holder01.Holder01Slot18), Localizer.lhx(Me, Localizer.lhh), Me.Limit, True, IniIntegers.ijn)
            StatusFlags.lgy(Me, StatusFlags.lgp)
        End Sub

        Friend Sub InitFlags()
            Dim ini As New IniStorage.IniFile(Localizer.lhx(Me, Localizer.lhg), "")
            ' The constructor never calls InitFlags, so CanBleed stays False until something else
            ' calls it.
            Me.CanBleed = IniValues.joc(ini, Localizer.lhx(Me, Localizer.lht), Localizer.lhx(Me, Localizer.lhh), Me.CanBleed, True, IniValues.job)
        End Sub

        Friend Function LoadCaption() As String
            Dim result As String
            Try
                result = HashLookup.iaj(92372, HashLookup.iag)
            Catch ex As Exception
                result = ""
            End Try
            Return result
        End Function

        Friend Function LoadNotes() As String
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
                Me.Enabled = True
                Me.Tag = Nothing
                Me._detectedPeds = New List(Of GTA.Ped)
                Me._detectedIds = New List(Of Integer)
                Me._owner = o
                ' Enabled falls back to True when the ini has no value. Flush writes to this same
                ' section and key.
                Me.Enabled = IniValues.joc(Me._owner, HashLookup.iaj(8408, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), Me.Enabled, True, IniValues.job)
            End Sub

            Public Sub Flush()
                ' Flush toggles the value rather than saving it. Two calls in a row restore the
                ' original value both in memory and in the ini.
                Me.Enabled = Not Me.Enabled
                ConfigWriter.lfv(Me._owner, HashLookup.iaj(8408, HashLookup.iag), HashLookup.iaj(1266, HashLookup.iag), Me.Enabled, ConfigWriter.lfu)
            End Sub
        End Class
    End Class
End Class
End Namespace
