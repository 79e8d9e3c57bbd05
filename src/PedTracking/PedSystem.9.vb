' Keeps a list of typed settings (Variables of Element), edits them from a menu, and tracks peds
' grouped into sides. Each Element holds a name, a section and a type tag; the tag decides whether
' the setting lives in _value or in _position, and which reader, writer or editor handles it.
' ProcessKeyInput turns a menu selection on the host into an edit of the selected row's Element,
' writes the new text back into that row and passes the element to MessageSender; save passes
' every element the same way. LoadValue and StoreValue move one element between memory and
' storage, and ResolveHandle picks the file. Crowds keeps one CrowdController per ped handle, sets
' its side flags when the ped joins, files the ped's id in that side's list, and drops controllers
' whose ped is gone or dead.
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA.Math

Namespace PedTracking
    Partial Public Class PedSystem
#Region "Classes"
        Partial Public Class Entity2

            ''' <summary>
            ''' Walks Variables in list order and copies X and Y of the first element whose name
            ''' compares equal (NativeInput.Compare returns 0). With matchNameOnly False, the
            ''' element must also be the Payload of the host's current variable row, so a name match
            ''' alone is not enough. result is ByRef and is assigned only on a hit, so when nothing
            ''' matches the caller's value comes back unchanged.
            ''' </summary>
            Public Sub FindVector2(ByRef result As Vector2, name As String, Optional ByVal matchNameOnly As Boolean = True)
                For Each n In Variables
                    ' A loop-local Dim without an initializer keeps its value between iterations
                    ' in VB, but every branch below assigns it, so nothing carries over.
                    Dim stringOK As Boolean
                    If NativeInput.Compare(DirectCast(n._name, String), name, False, NativeInput.CompareSlot) = 0 Then
                        If (matchNameOnly) Then
                            stringOK = True
                        Else
                            stringOK = (HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Payload Is n)
                        End If
                    Else
                        stringOK = False
                    End If
                    If (stringOK) Then
                        ' Z is dropped. Vector settings always keep a Vector3 in _position, even
                        ' for a vector2Var.
                        result = New Vector2(n._position.X, n._position.Y)
                        Exit For
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Same search as FindVector2, but copies the whole _position. For a vector2Var, Z is
            ''' whatever _position holds, which is 0 if it was last set through Value with a
            ''' Vector2.
            ''' </summary>
            Public Sub FindVector3(ByRef result As Vector3, name As String, Optional ByVal matchNameOnly As Boolean = True)
                For Each n In Variables
                    Dim stringOK As Boolean
                    If NativeInput.Compare(DirectCast(n._name, String), name, False, NativeInput.CompareSlot) = 0 Then
                        If (matchNameOnly) Then
                            stringOK = True
                        Else
                            stringOK = (HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Payload Is n)
                        End If
                    Else
                        stringOK = False
                    End If
                    If (stringOK) Then
                        result = n._position
                        Exit For
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Returns False only when MenuInput.Process does not report selectItem for this key.
            ''' Every selected row returns True, whether or not anything was edited. The row's
            ''' caption picks one of three cases: it matches the first looked-up caption (prompt,
            ''' then the early return); it differs from the second looked-up caption (edit the row's
            ''' Element); or it equals the second caption (nothing happens).
            ''' </summary>
            Public Function ProcessKeyInput(key As Keys) As Boolean
                Dim isSelected As Boolean = (MenuInput.Process(_host, key, MenuInput.ProcessSlot) = Menu.ScriptHost.menuResult.selectItem)
                If Not (isSelected) Then
                    Return False
                End If

                Dim isAddItem As Boolean = (NativeInput.Compare(DirectCast(HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Caption, String), HashLookup.Lookup(48662, HashLookup.LookupSlot), False, NativeInput.CompareSlot) = 0)
                If (isAddItem) Then
                    ' The prompt uses the row's current Value as its default text and accepts up
                    ' to 100 characters. The entered text goes to FileWriterHelper.Write, and then
                    ' the row's Value is replaced with the result of Holder11 slot 9.
                    FileWriterHelper.Write(_host, TextInput.Edit(_host, "", HashLookup.Lookup(48556, HashLookup.LookupSlot), DirectCast(HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Value, String), 100, TextInput.EditSlot), FileWriterHelper.WriteSlot)
                    HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Value = Holder11.Invoke(_host, Holder11.Holder11Slot09)
                    Holder06.Invoke(_host, Holder06.Holder06Slot18)
                    Return True
                End If

                ' The test is <> 0. Elements are edited under every caption except this looked-up
                ' one, and a row carrying that caption only uses up the key press.
                Dim isElementItem As Boolean = (NativeInput.Compare(DirectCast(HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Caption, String), HashLookup.Lookup(1670, HashLookup.LookupSlot), False, NativeInput.CompareSlot) <> 0)
                If (isElementItem) Then
                    ' DirectCast lets Nothing through, which hasElement then skips. A Payload of
                    ' any other non-Element type throws InvalidCastException here.
                    Dim element As Element = DirectCast(HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Payload, Element)
                    Dim hasElement As Boolean = element IsNot Nothing
                    If (hasElement) Then
                        ' A read-only element is neither changed nor sent, yet the method still
                        ' returns True.
                        Dim isEditable As Boolean = Not element._isReadOnly
                        If (isEditable) Then
                            ' Type dispatch. booleanVar flips with no prompt. toggle, the enum's 0
                            ' value, has no branch, so a toggle element is only re-shown and
                            ' re-sent below.
                            If element._type = PedSystem.Entity2.TVarType.booleanVar Then
                                element._value = Not DirectCast(element._value, Boolean)
                            ElseIf element._type = PedSystem.Entity2.TVarType.integerVar Then
                                ' The current value is passed both as the starting number and,
                                ' formatted as text, as the default input. Input is limited to 50
                                ' characters.
                                element._value = IntegerEditor.Edit(_host, IntegerConverter.Convert(element._value, IntegerConverter.ConvertSlot), HashLookup.Lookup(94818, HashLookup.LookupSlot), TextFormatter.Format(element._value, TextFormatter.FormatSlot), 50, IntegerEditor.EditSlot)
                            ElseIf element._type = PedSystem.Entity2.TVarType.keyVar Then
                                element._value = KeyPicker.Pick(CType(IntegerConverter.Convert(element._value, IntegerConverter.ConvertSlot), Keys), "", "", False, Nothing, KeyPicker.PickSlot)
                                ' Of all the edit branches, only the key branch stamps the host's
                                ' CreatedAt with Clock.Now.
                                DirectCast(_host, Menu.ScriptHost).CreatedAt = Clock.Now(Clock.NowSlot)
                            ElseIf element._type = PedSystem.Entity2.TVarType.doubleVar Then
                                element._value = NumberEditor.Edit(_host, DoubleConverter.Convert(element._value, DoubleConverter.ConvertSlot), HashLookup.Lookup(94818, HashLookup.LookupSlot), TextFormatter.Format(element._value, TextFormatter.FormatSlot), 50, NumberEditor.EditSlot)
                            ElseIf element._type = PedSystem.Entity2.TVarType.stringVar OrElse element._type = PedSystem.Entity2.TVarType.stringVarNoEmpty Then
                                ' Both string types show the current text as the default input.
                                ' Only stringVarNoEmpty also passes it as the first argument,
                                ' where stringVar passes "".
                                If element._type = PedSystem.Entity2.TVarType.stringVar Then
                                    element._value = TextInput.Edit(_host, "", HashLookup.Lookup(94818, HashLookup.LookupSlot), TextFormatter.Format(element._value, TextFormatter.FormatSlot), 200, TextInput.EditSlot)
                                Else
                                    element._value = TextInput.Edit(_host, TextFormatter.Format(element._value, TextFormatter.FormatSlot), HashLookup.Lookup(94818, HashLookup.LookupSlot), TextFormatter.Format(element._value, TextFormatter.FormatSlot), 200, TextInput.EditSlot)
                                End If
                            ElseIf element._type = PedSystem.Entity2.TVarType.vector2Var Then
                                ' Each axis gets its own prompt, limited to 10 characters, and the
                                ' result is narrowed to Single by CSng. For a vector2Var, Z is
                                ' left as it was.
                                element._position.X = CSng(NumberEditor.Edit(_host, element._position.X, HashLookup.Lookup(94852, HashLookup.LookupSlot), FloatText.Format(element._position.X, FloatText.FormatSlot), 10, NumberEditor.EditSlot))
                                element._position.Y = CSng(NumberEditor.Edit(_host, element._position.Y, HashLookup.Lookup(94890, HashLookup.LookupSlot), FloatText.Format(element._position.Y, FloatText.FormatSlot), 10, NumberEditor.EditSlot))
                            ElseIf element._type = PedSystem.Entity2.TVarType.vector3Var Then
                                element._position.X = CSng(NumberEditor.Edit(_host, element._position.X, HashLookup.Lookup(94852, HashLookup.LookupSlot), FloatText.Format(element._position.X, FloatText.FormatSlot), 10, NumberEditor.EditSlot))
                                element._position.Y = CSng(NumberEditor.Edit(_host, element._position.Y, HashLookup.Lookup(94890, HashLookup.LookupSlot), FloatText.Format(element._position.Y, FloatText.FormatSlot), 10, NumberEditor.EditSlot))
                                element._position.Z = CSng(NumberEditor.Edit(_host, element._position.Z, HashLookup.Lookup(94928, HashLookup.LookupSlot), FloatText.Format(element._position.Z, FloatText.FormatSlot), 10, NumberEditor.EditSlot))
                            End If

                            ' Refreshes the row's shown Value after the edit. A vector2Var shows
                            ' only X and Y through Vector2.ToString; all scalar types go through
                            ' Converter.Convert.
                            If element._type = PedSystem.Entity2.TVarType.vector2Var Then
                                HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Value = New Vector2(element._position.X, element._position.Y).ToString()
                            ElseIf element._type = PedSystem.Entity2.TVarType.vector3Var Then
                                HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Value = element._position.ToString()
                            Else
                                HostAccess.GetVariables(_host, HostAccess.GetVariablesSlot).Value = Converter.Convert(element._value, Converter.ConvertSlot)
                            End If
                            ' This runs for every editable element, including a toggle whose value
                            ' did not change.
                            MessageSender.Send(element, MessageSender.SendSlot)
                        End If
                    End If
                End If
                Return True
            End Function

            Public Function GetHost() As Menu.ScriptHost
                ' DirectCast throws if _host holds anything other than a Menu.ScriptHost.
                Dim host As Menu.ScriptHost = DirectCast(_host, Menu.ScriptHost)
                Return host
            End Function

            ''' <summary>
            ''' The first variable named name (EntityNatives). An empty category or display name
            ''' matches any; Nothing when none matches.
            ''' </summary>
            Public Function FindVariable(name As String, category As String, displayName As String) As Element
                ' Compares with VB's = on CStr of each field, not with NativeInput.Compare as the
                ' FindVector methods do. The first element in list order wins.
                For Each n In Variables
                    If CStr(n._name) = name AndAlso (String.IsNullOrEmpty(category) OrElse CStr(n._section) = category) AndAlso (String.IsNullOrEmpty(displayName) OrElse CStr(n._lookupName) = displayName) Then
                        Return n
                    End If
                Next
                Return Nothing
            End Function

            ''' <summary>
            ''' Waits for the next key pressed (KeyPicker): shows title and text as help and returns
            ''' that key; Escape keeps current and Delete clears it (Keys.None). It gives up after
            ''' timeoutMs (10 s when not given), keeping current. Keys held when it starts are
            ''' waited out first.
            ''' </summary>
            Public Shared Function PickKey(current As Keys, title As String, text As String, keepHelp As Boolean, timeoutMs As Object) As Keys
                ' Nothing, 0 or any negative timeout falls back to 10000 ms. For example, 2500
                ' ends the wait after 2.5 s. A timeoutMs that is not numeric makes CInt throw.
                Dim limit As Integer = If(timeoutMs Is Nothing OrElse CInt(timeoutMs) <= 0, 10000, CInt(timeoutMs))
                Dim started As DateTime = DateTime.Now
                ' Keys.None and values carrying Keys.Modifiers bits are skipped in both loops, so
                ' only plain key codes are ever tested or returned.
                Dim allKeys As Keys() = DirectCast([Enum].GetValues(GetType(Keys)), Keys())
                Dim held As New List(Of Keys)
                ' This snapshot of keys already down stops the press that opened the picker from
                ' being returned at once.
                For Each k As Keys In allKeys
                    If k <> Keys.None AndAlso (k And Keys.Modifiers) = 0 AndAlso GTA.Game.IsKeyPressed(k) Then held.Add(k)
                Next
                Do While DateTime.Now.Subtract(started).TotalMilliseconds < limit
                    ' The help text is shown again on every pass of the loop.
                    GTA.UI.ShowHelpMessage(title & text, 1, keepHelp)
                    ' Wait(0) yields one game frame so key states can change. Without it the loop
                    ' would spin inside a single tick until the timeout.
                    GTA.Script.Wait(0)
                    For Each k As Keys In allKeys
                        If k = Keys.None OrElse (k And Keys.Modifiers) <> 0 Then Continue For
                        Dim down As Boolean = GTA.Game.IsKeyPressed(k)
                        ' A key held at start is ignored until it is released. After that, a new
                        ' press of it counts like any other.
                        If held.Contains(k) Then
                            If Not down Then held.Remove(k)
                        ElseIf down Then
                            ' If several keys go down in the same frame, the first one in Keys
                            ' enum order decides the result, and Escape or Delete only apply when
                            ' reached first.
                            If k = Keys.Escape Then Return current
                            If k = Keys.Delete Then Return Keys.None
                            Return k
                        End If
                    Next
                Loop
                Return current
            End Function

            Public Sub save()
                ' Sends every element in list order, with no check for changes.
                For Each n In Variables
                    MessageSender.Send(n, MessageSender.SendSlot)
                Next
            End Sub

            ''' <summary>
            ''' One setting. Scalar types use _value. Both vector types use _position, and a
            ''' vector2Var leaves Z unused. _parentStore is the owning Entity2, which ResolveHandle
            ''' falls back on.
            ''' </summary>
            Public Class Element
                Private _parentStore As Object
                Public _secondaryValue As Object
                Public _value As Object
                Public _position As Vector3
                Public _type As PedSystem.Entity2.TVarType
                Public _section As Object
                Public _name As Object
                Public _tag As Object
                Public _isReadOnly As Boolean
                Public _isEnabled As Boolean
                Public _extraData As Object
                Public _lookupName As Object
                ''' <summary>
                ''' A file created lazily for this element by ResolveHandle and reused after that.
                ''' </summary>
                Private _handle As Object

                ''' <summary>
                ''' Only the parent is stored. _type starts as toggle (0), _value as Nothing and
                ''' _position as the zero vector.
                ''' </summary>
                Public Sub New(parent As Entity2)
                    _parentStore = parent
                End Sub

                ''' <summary>The value as the table holds it: _position for vectors (X and Y for a vector2Var), _value otherwise.</summary>
                Public Property Value As Object
                    Get
                        If _type = PedSystem.Entity2.TVarType.vector2Var Then Return New Vector2(_position.X, _position.Y)
                        If _type = PedSystem.Entity2.TVarType.vector3Var Then Return _position
                        Return _value
                    End Get
                    Set(v As Object)
                        If _type = PedSystem.Entity2.TVarType.vector3Var OrElse _type = PedSystem.Entity2.TVarType.vector2Var Then
                            ' A Vector2 becomes a Vector3 with Z = 0, even for a vector3Var. Any
                            ' other value goes through CType to Vector3, which throws if it cannot
                            ' be converted.
                            _position = If(TypeOf v Is Vector2, New Vector3(DirectCast(v, Vector2).X, DirectCast(v, Vector2).Y, 0.0F), CType(v, Vector3))
                        Else
                            _value = v
                        End If
                    End Set
                End Property

                ''' <summary>The same value under the name the App's files use.</summary>
                Public Property hpg As Object
                    Get
                        Return Value
                    End Get
                    Set(v As Object)
                        Value = v
                    End Set
                End Property

                ''' <summary>
                ''' An element whose _lookupName compares unequal to "" gets its own IniFile on
                ''' first use. Otherwise the parent's Context, cast to IniFile, is used. _handle is
                ''' never cleared, so changing _lookupName after the first call does not switch
                ''' files. _lookupName must be a String or Nothing, or the DirectCast throws.
                ''' </summary>
                Friend Function ResolveHandle() As IniStorage.IniFile
                    Dim needsHandle As Boolean = (NativeInput.Compare(DirectCast(_lookupName, String), "", False, NativeInput.CompareSlot) <> 0) AndAlso (_handle Is Nothing)
                    If (needsHandle) Then
                        _handle = New IniStorage.IniFile(DirectCast(_lookupName, String), "")
                    End If
                    Dim hasNoHandle As Boolean = _handle Is Nothing
                    If (hasNoHandle) Then
                        Return DirectCast(DirectCast(_parentStore, Entity2).Context, IniStorage.IniFile)
                    Else
                        Return DirectCast(_handle, IniStorage.IniFile)
                    End If
                End Function

                ''' <summary>
                ''' Each branch passes the current value as the default for a missing entry, so an
                ''' absent key leaves the in-memory value as it was. The source is whatever Holder42
                ''' slot 1 returns for this element. Both vector types read a full Vector3 into
                ''' _position. toggle has no branch, so nothing is read for it.
                ''' </summary>
                Public Sub LoadValue()
                    If _type = PedSystem.Entity2.TVarType.integerVar Then
                        _value = IntReader.Read(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), IntegerConverter.Convert(_value, IntegerConverter.ConvertSlot), True, IntReader.ReadSlot)
                    ElseIf _type = PedSystem.Entity2.TVarType.keyVar Then
                        _value = IniReader.Read(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), CType(IntegerConverter.Convert(_value, IntegerConverter.ConvertSlot), Keys), True, IniReader.ReadSlot)
                    ElseIf _type = PedSystem.Entity2.TVarType.doubleVar Then
                        _value = DoubleReader.Read(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), DoubleConverter.Convert(_value, DoubleConverter.ConvertSlot), True, DoubleReader.ReadSlot)
                    ElseIf _type = PedSystem.Entity2.TVarType.stringVar OrElse _type = PedSystem.Entity2.TVarType.stringVarNoEmpty Then
                        _value = FileQuery.Read(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), TextFormatter.Format(_value, TextFormatter.FormatSlot), True, FileQuery.ReadSlot)
                    ElseIf _type = PedSystem.Entity2.TVarType.vector3Var Then
                        _position = VectorReader.Read(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), _position, True, VectorReader.ReadSlot)
                    ElseIf _type = PedSystem.Entity2.TVarType.vector2Var Then
                        _position = VectorReader.Read(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), _position, True, VectorReader.ReadSlot)
                    ElseIf _type = PedSystem.Entity2.TVarType.booleanVar Then
                        _value = IniValues.Read(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), BoolHelper.Convert(_value, BoolHelper.ConvertSlot), True, IniValues.ReadSlot)
                    End If
                End Sub

                Public Sub StoreValue()
                    ' These five types are written as formatted text through IniWriter. Vectors
                    ' and booleans have their own writers, and toggle is not written.
                    Dim isTextual As Boolean = (_type = PedSystem.Entity2.TVarType.integerVar OrElse _type = PedSystem.Entity2.TVarType.doubleVar OrElse _type = PedSystem.Entity2.TVarType.stringVar OrElse _type = PedSystem.Entity2.TVarType.stringVarNoEmpty OrElse _type = PedSystem.Entity2.TVarType.keyVar)
                    If (isTextual) Then
                        ' A keyVar set to Keys.None, as left by PickKey after Delete, is written
                        ' as a looked-up text instead of the formatted enum value.
                        Dim isEmptyKey As Boolean = (_type = PedSystem.Entity2.TVarType.keyVar AndAlso DirectCast(_value, Keys) = Keys.None)
                        If (isEmptyKey) Then
                            IniWriter.Write(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), HashLookup.Lookup(2220, HashLookup.LookupSlot), IniWriter.WriteSlot)
                        Else
                            IniWriter.Write(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), TextFormatter.Format(_value, TextFormatter.FormatSlot), IniWriter.WriteSlot)
                        End If
                    ElseIf _type = PedSystem.Entity2.TVarType.vector3Var Then
                        VectorNatives.Write(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), _position, VectorNatives.WriteSlot)
                    ElseIf _type = PedSystem.Entity2.TVarType.vector2Var Then
                        VectorNatives.Write(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), _position, VectorNatives.WriteSlot)
                    ElseIf _type = PedSystem.Entity2.TVarType.booleanVar Then
                        ConfigWriter.Write(Holder42.Invoke(Me, Holder42.Holder42Slot01), DirectCast(_name, String), DirectCast(_section, String), BoolHelper.Convert(_value, BoolHelper.ConvertSlot), ConfigWriter.WriteSlot)
                    End If
                End Sub
            End Class

            ''' <summary>
            ''' The numeric values are what TVarType fields hold. toggle (0) is also the type of
            ''' every new Element until it is set.
            ''' </summary>
            Public Enum TVarType As Integer
                [toggle] = 0
                [integerVar] = 1
                [doubleVar] = 2
                [stringVar] = 3
                [vector3Var] = 4
                [vector2Var] = 5
                [booleanVar] = 6
                [keyVar] = 7
                [stringVarNoEmpty] = 8
            End Enum
        End Class

        Partial Public Class Crowds
            Private _teamIds As List(Of Integer)
            Public _isActive As Boolean
            Private _teamType As TTeamType
            Private _playerIds As List(Of Integer)
            Private _leader As Object
            Private _target As Object
            Private _startedAt As Date
            Private _isPaused As Boolean
            Private _isFinished As Boolean
            Private _isRunning As Boolean
            Private _isReady As Boolean
            Private _members As List(Of CrowdController)
            Private _redIds As List(Of Integer)
            Private _blueIds As List(Of Integer)
            Private _neutralIds As List(Of Integer)
            Private _bannedIds As List(Of Integer)
            Private _pickIds As List(Of Integer)
            Private _scoreIds As List(Of Integer)
            ''' <summary>
            ''' Join files ally ids in _loadedIds, enemy ids in _knownIds, and ids of any other team
            ''' in _drawIds.
            ''' </summary>
            Public _loadedIds As List(Of Integer)
            Public _knownIds As List(Of Integer)
            Public _drawIds As List(Of Integer)
            ''' <summary>
            ''' Returned by SparesPlayerFromEnemies.
            ''' </summary>
            Private _isSpectating As Boolean
            Private _endedAt As Date
            Private _updatedAt As Date
            Private _isDirty As Boolean
            Private _context As Object
            ''' <summary>
            ''' Returned by SparesPlayerFromKillers.
            ''' </summary>
            Public _sequence As Long

            ''' <summary>
            ''' Creates the crowd with empty member and id lists, then adds the ids found in the id
            ''' files of rootFolder (LoadIdLists).
            ''' </summary>
            Public Sub New(Optional rootFolder As String = "")
                ' The member list and the three side lists are created before LoadIdLists runs,
                ' because it adds ids to them.
                _teamIds = New List(Of Integer)
                _members = New List(Of CrowdController)
                _loadedIds = New List(Of Integer)
                _knownIds = New List(Of Integer)
                _drawIds = New List(Of Integer)
                _rootFolder = rootFolder
                LoadIdLists()
            End Sub

            ''' <summary>The member controller whose Subject is ped, or Nothing (CrowdLookup).</summary>
            Public Function FindController(ped As GTA.Ped) As CrowdController
                ' A Nothing ped returns Nothing instead of failing on ped.Handle.
                If ped Is Nothing Then Return Nothing
                For Each member As CrowdController In _members
                    ' Members match by game handle, not by object reference, so a new GTA.Ped
                    ' wrapper for the same entity finds the existing controller. Members whose
                    ' Subject is not a GTA.Entity are passed over.
                    If TypeOf member.Subject Is GTA.Entity AndAlso DirectCast(member.Subject, GTA.Entity).Handle = ped.Handle Then
                        Return member
                    End If
                Next
                Return Nothing
            End Function

            ''' <summary>
            ''' Registers the player's character (CrowdRegistry): its controller picks targets around
            ''' the player (IsActive), never the player's own side.
            ''' </summary>
            Public Function Register(ped As GTA.Ped) As CrowdController
                ' Same as Join with TTeamType.ally.
                Return Join(ped, TTeamType.ally)
            End Function

            ''' <summary>
            ''' Adds ped to the crowd on the given side and returns its controller (GroupAssigner). An
            ''' ally (IsActive) fights the peds of the enemy and killer lists around the player; an
            ''' enemy (IsActive2) fights the allies and, last, the player; a killer takes any ped near
            ''' it. The ped's id joins its side's list (allies, enemies, killers), so the others know
            ''' it; a ped already in the crowd keeps its controller.
            ''' </summary>
            Public Function Join(ped As GTA.Ped, team As TTeamType) As CrowdController
                ' Reusing the found controller keeps one controller per handle. Joining again only
                ' resets its side flags.
                Dim member As CrowdController = FindController(ped)
                If member Is Nothing Then
                    member = New CrowdController(Me, ped)
                    _members.Add(member)
                End If
                ' ally gives IsActive True and IsActive2 False, and enemy the reverse. Any other
                ' team, such as killer, clears both flags.
                member.IsActive = (team = TTeamType.ally)
                member.IsActive2 = (team = TTeamType.enemy)
                ' The idle and 30-second limits of the target pick count from here.
                member.Update()
                Dim id As Integer = EntityKeys.Read(ped, EntityKeys.Handle)
                ' Only the new side's list is touched here. An id already filed under another side
                ' stays in that list.
                Dim ids As List(Of Integer) = If(team = TTeamType.ally, _loadedIds, If(team = TTeamType.enemy, _knownIds, _drawIds))
                ' The Contains check keeps duplicate ids out of a side list when the same ped
                ' joins twice.
                If Not ids.Contains(id) Then
                    ids.Add(id)
                End If
                Return member
            End Function

            ''' <summary>
            ''' Per-tick upkeep (the script's tick): drops the controllers whose ped no longer exists
            ''' or has died.
            ''' </summary>
            Public Sub UpdateMembers()
                ' Runs backwards so RemoveAt never shifts an entry not yet visited. With three
                ' members, removing index 2 leaves indexes 0 and 1 where they were.
                For index As Integer = _members.Count - 1 To 0 Step -1
                    Dim subject As GTA.Ped = TryCast(_members(index).Subject, GTA.Ped)
                    ' TryCast yields Nothing for a Subject that is not a Ped, so such members are
                    ' dropped too. OrElse short-circuits, so IsDead is only read on a ped that
                    ' still exists.
                    If subject Is Nothing OrElse Not subject.Exists() OrElse subject.IsDead Then
                        _members.RemoveAt(index)
                    End If
                Next
            End Sub

            ''' <summary>True leaves the player out of the enemies' (IsActive2) picks (Holder10 slot 19).</summary>
            Public Function SparesPlayerFromEnemies() As Boolean
                Return _isSpectating
            End Function

            ''' <summary>True leaves the player out of the killers' picks, members in neither mode (Holder10 slot 20).</summary>
            Public Function SparesPlayerFromKillers() As Boolean
                Return _isPaused
            End Function
        End Class
#End Region
    End Class
End Namespace
