' Defines part of a ped-tracking class: an Entity2 menu table that registers named variables and
' shows them as menu items, plus, only when the LIMBSTATE_TWIN symbol is defined, a BoneAttachment
' class and a TBodyPart enum. BoneAttachment has two methods with an order between them.
' ApplyAttachments clears the active flag, links and attaches the entities, and sets IsActive at
' the end. RunTasks is then called again and again to keep the parent's animation state in line,
' and to time out the attachment once _isActive is set. Entity2 keeps its variables in a list,
' remembers the newest one, and builds a menu item under its own ScriptHost when asked.
Namespace PedTracking
    Partial Public Class PedSystem
        ' Twin of Menu.ScriptHost.Incidents (one copy is built, the Menu one): left out of the build.
#If LIMBSTATE_TWIN Then
        Partial Public Class LimbState
            Partial Public Class PedBodyParts

                Partial Public Class BoneAttachment

                    ''' <summary>
                    ''' Returns at once when the parent is gone, so every later step can assume
                    ''' ParentEntity exists. After the animation and native steps, the expiry check
                    ''' and the carry handling run in that order; the carry branch runs last and
                    ''' leaves through the throw.
                    ''' </summary>
                    Public Sub RunTasks()
                        Dim parentExists As Boolean = EntityChecks.Exists(DirectCast(ParentEntity, GTA.Entity), EntityChecks.ExistsTarget)
                        If Not parentExists Then Return

                        ' ChildEntity is preferred, and TargetEntity is used only when no child
                        ' exists, so at most one of them gets its animation disabled and is bound
                        ' with 0.
                        If EntityChecks.Exists(DirectCast(ChildEntity, GTA.Entity), EntityChecks.ExistsTarget) Then
                            If ObjectChecks.Check(ChildEntity, ObjectChecks.CheckTarget) Then
                                AnimationControl.SetEnabled(ChildEntity, False, AnimationControl.SetEnabledFirst)
                            End If
                            HotkeyBinder.Bind(ChildEntity, 0, HotkeyBinder.BindSecond)
                        ElseIf EntityChecks.Exists(DirectCast(TargetEntity, GTA.Entity), EntityChecks.ExistsTarget) Then
                            If ObjectChecks.Check(TargetEntity, ObjectChecks.CheckTarget) Then
                                AnimationControl.SetEnabled(TargetEntity, False, AnimationControl.SetEnabledFirst)
                            End If
                            HotkeyBinder.Bind(TargetEntity, 0, HotkeyBinder.BindSecond)
                        End If

                        ' The parent's animation is enabled here only when the same check that
                        ' disables the child or target fails for it.
                        If Not ObjectChecks.Check(ParentEntity, ObjectChecks.CheckTarget) Then
                            AnimationControl.SetEnabled(ParentEntity, True, AnimationControl.SetEnabledFirst)
                        End If

                        PedTasks2.Run(DirectCast(ParentEntity, GTA.Ped), PedTasks2.RunFirst)

                        ' Three outcomes follow. If the clip is already playing, two values are
                        ' set on it (0.5, then 0.0) and it is re-applied only while the parent is
                        ' busy. If it is not playing but the parent is busy, it is started with
                        ' holdLastFrame. Otherwise two natives are run on the parent, it is bound
                        ' with 1000, and an animation is applied to its found bone.
                        Dim animPlaying As Boolean = EntityCheck.IsPlaying(DirectCast(ParentEntity, GTA.Entity), HashLookup.GetText(16068, HashLookup.GetTextTarget), HashLookup.GetText(53524, HashLookup.GetTextTarget), 1.0, EntityCheck.IsPlayingTarget)

                        If animPlaying Then
                            EntityAnimator.SetValue(DirectCast(ParentEntity, GTA.Entity), HashLookup.GetText(16068, HashLookup.GetTextTarget), HashLookup.GetText(53524, HashLookup.GetTextTarget), 0.5, EntityAnimator.SetValueFirst)
                            EntityAnimator.SetValue(DirectCast(ParentEntity, GTA.Entity), HashLookup.GetText(16068, HashLookup.GetTextTarget), HashLookup.GetText(53524, HashLookup.GetTextTarget), 0.0, EntityAnimator.SetValueSecond)

                            Dim parentBusy As Boolean = ActionCheck.IsBusy(ParentEntity, ActionCheck.IsBusyTarget)
                            If parentBusy Then
                                AnimationPlayer2.Apply(ParentEntity, AnimationPlayer2.ApplyFirst)
                            End If
                        ElseIf ActionCheck.IsBusy(ParentEntity, ActionCheck.IsBusyTarget) Then
                            PedAnimator.Play(DirectCast(ParentEntity, GTA.Ped), HashLookup.GetText(16068, HashLookup.GetTextTarget), HashLookup.GetText(53524, HashLookup.GetTextTarget), 20.0, Game.Animation.animFlags.holdLastFrame, False, 1.0, 0.5, True, "", -8.0, -1, False, PedAnimator.PlayTarget)
                        Else
                            NativeInvoker.Invoke(CType(&H71BC8E838B9C6035UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ToArgument(DirectCast(ParentEntity, GTA.Ped), NativeArgs.ToArgumentTarget)}, NativeInvoker.InvokeTarget)
                            NativeInvoker.Invoke(CType(&H8D8ACD8388CD99CEUL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ToArgument(DirectCast(ParentEntity, GTA.Ped), NativeArgs.ToArgumentTarget)}, NativeInvoker.InvokeTarget)
                            HotkeyBinder.Bind(ParentEntity, 1000, HotkeyBinder.BindFirst)
                            AnimationPlayer2.Apply(BoneLookup.Find(ParentEntity, BoneLookup.FindTarget), AnimationPlayer2.ApplySecond)
                        End If

                        Holder40.Invoke(Me, Holder40.Holder40Slot04)

                        ' The same native and the second enable variant are applied to the parent
                        ' on every call, and to the target only when it exists.
                        NativeInvoker.Invoke(CType(&HB8BEC0CA6F0EDB0FUL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ToArgument(DirectCast(ParentEntity, GTA.Ped), NativeArgs.ToArgumentTarget)}, NativeInvoker.InvokeTarget)
                        AnimationControl.SetEnabled(ParentEntity, True, AnimationControl.SetEnabledSecond)

                        If EntityChecks.Exists(DirectCast(TargetEntity, GTA.Entity), EntityChecks.ExistsTarget) Then
                            NativeInvoker.Invoke(CType(&HB8BEC0CA6F0EDB0FUL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.ToArgument(DirectCast(TargetEntity, GTA.Ped), NativeArgs.ToArgumentTarget)}, NativeInvoker.InvokeTarget)
                            AnimationControl.SetEnabled(TargetEntity, True, AnimationControl.SetEnabledSecond)
                        End If

                        Dim expired As Boolean
                        ' Expiry is measured only while _isActive is set; otherwise expired stays
                        ' False whatever the time. Example: a Total of 51.0 for the time since
                        ' _createdAt is above 50.0, so Holder30 is invoked with False; a Total of
                        ' 49.0 leaves it alone.
                        If _isActive Then
                            Dim now As DateTime = Clock.Now(Clock.NowTarget)
                            Dim elapsed As TimeSpan = TimeMath.Subtract(now, _createdAt, TimeMath.SubtractTarget)
                            expired = TimeSpanMath.Total(elapsed, TimeSpanMath.TotalTarget) > 50.0
                        Else
                            expired = False
                        End If

                        If expired Then
                            Holder30.Invoke(Me, False, Holder30.Holder30Slot16)
                        End If

                        ' When carrying, messages go to the parent and to the child if it exists,
                        ' and then the method always ends by throwing. Callers must expect that
                        ' exception on this path.
                        If Not IsCarrying Then Return

                        MessageSender.Send(ParentEntity, MessageSender.SendTarget)

                        If EntityChecks.Exists(DirectCast(ChildEntity, GTA.Entity), EntityChecks.ExistsTarget) Then
                            MessageSender.Send(ChildEntity, MessageSender.SendTarget)
                        End If

                        Throw New Exception(HashLookup.GetText(26404, HashLookup.GetTextTarget))
                    End Sub

                    ''' <summary>
                    ''' The optional flag defaults to False. With True, the AttachedEntity task,
                    ''' Holder30 call and link are skipped, but the entity is still used below for
                    ''' the head-bone attach, the ragdoll and the effect.
                    ''' </summary>
                    Public Sub ApplyAttachments(Optional keepAttached As Boolean = False)
                        ' Cleared first so that RunTasks does not count expiry while the setup
                        ' below runs.
                        _isActive = False

                        If Not keepAttached Then
                            PedTasks2.Run(DirectCast(AttachedEntity, GTA.Ped), PedTasks2.RunSecond)
                            Holder30.Invoke(AttachedEntity, True, Holder30.Holder30Slot14)
                            ' AttachedEntity and ParentEntity are both linked through the same
                            ' _attachHandle, with different numeric arguments, before anything is
                            ' attached.
                            AttachLinker.Link(_attachHandle, EntityKeys.GetKey(AttachedEntity, EntityKeys.GetKeyTarget), 31086, 56604, AttachLinker.LinkTarget)
                        End If

                        PedTasks2.Run(DirectCast(ParentEntity, GTA.Ped), PedTasks2.RunSecond)
                        Holder30.Invoke(ParentEntity, True, Holder30.Holder30Slot14)
                        AttachLinker.Link(_attachHandle, EntityKeys.GetKey(ParentEntity, EntityKeys.GetKeyTarget), 0, 39317, AttachLinker.LinkTarget)

                        ' As in RunTasks, the child wins over the target. Whichever exists is
                        ' cleared, attached to AttachedEntity's head bone with a fixed offset and
                        ' rotation, then cleared again.
                        If EntityChecks.Exists(DirectCast(ChildEntity, GTA.Entity), EntityChecks.ExistsTarget) Then
                            EntityCleanup.Clear(ChildEntity, EntityCleanup.ClearTarget)
                            AttachHelper.Attach(ChildEntity, DirectCast(AttachedEntity, GTA.Entity), BoneIndex.Get(AttachedEntity, GTA.Bone.SKEL_Head, BoneIndex.GetTarget), New GTA.Math.Vector3(0.038F, 0.008F, 0.085F), New GTA.Math.Vector3(180.0F, -90.0F, 140.0F), AttachHelper.AttachTarget)
                            EntityCleanup.Clear(ChildEntity, EntityCleanup.ClearTarget)

                            ' The extra draw and apply run only when AttachOffset differs from the
                            ' zero vector, so a default AttachOffset leaves the head-bone
                            ' placement as it is.
                            If VectorCompare.Differs(AttachOffset, New GTA.Math.Vector3(), VectorCompare.DiffersTarget) Then
                                Drawer.Draw(ChildEntity, AttachOffset, AttachRotation, Drawer.DrawTarget)
                                EntityActions.Apply(ChildEntity, AttachOffset, EntityActions.ApplyTarget)
                            End If
                        ElseIf EntityChecks.Exists(DirectCast(TargetEntity, GTA.Entity), EntityChecks.ExistsTarget) Then
                            EntityCleanup.Clear(TargetEntity, EntityCleanup.ClearTarget)
                            AttachHelper.Attach(TargetEntity, DirectCast(AttachedEntity, GTA.Entity), BoneIndex.Get(AttachedEntity, GTA.Bone.SKEL_Head, BoneIndex.GetTarget), New GTA.Math.Vector3(0.038F, 0.008F, 0.085F), New GTA.Math.Vector3(180.0F, -90.0F, 140.0F), AttachHelper.AttachTarget)
                            EntityCleanup.Clear(TargetEntity, EntityCleanup.ClearTarget)
                            AnimationPlayer2.Apply(TargetEntity, AnimationPlayer2.ApplyFirst)
                        End If

                        ' The ragdoll is applied to AttachedEntity whether or not a child or
                        ' target was attached.
                        PedRagdoll.Apply(DirectCast(AttachedEntity, GTA.Ped), -1, -1, Game.Animation.TRagdollType.keepCurrent, True, True, False, PedRagdoll.ApplyTarget)

                        ' The spawned effect is passed straight to EffectTimer with the same
                        ' entity and 1000, so the effect and its schedule always go together.
                        EffectTimer.Schedule(EffectSpawner.Spawn(DirectCast(AttachedEntity, GTA.Entity), 24818, HashLookup.GetText(98158, HashLookup.GetTextTarget), HashLookup.GetText(12640, HashLookup.GetTextTarget), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 90.0F, 0.0F), 1.0, 1.0, -1, Nothing, -1.0, -1.0, True, EffectSpawner.SpawnTarget), DirectCast(AttachedEntity, GTA.Entity), 1000, -1.0, -1.0, True, EffectTimer.ScheduleTarget)

                        If EntityChecks.Exists(DirectCast(ChildEntity, GTA.Entity), EntityChecks.ExistsTarget) Then
                            ' The child's prop uses the same offset and rotation as the head-bone
                            ' attach above. In the target-only branch, the prop is spawned on
                            ' ParentEntity at zero offset with a 0.5 argument, while the fade goes
                            ' to the target.
                            EffectTimer.Schedule(PropSpawner.Spawn(DirectCast(ChildEntity, GTA.Entity), HashLookup.GetText(98158, HashLookup.GetTextTarget), HashLookup.GetText(12640, HashLookup.GetTextTarget), New GTA.Math.Vector3(0.038F, 0.008F, 0.085F), New GTA.Math.Vector3(180.0F, -90.0F, 140.0F), 1.0, 1.0, False, -1, Nothing, -1.0, -1.0, True, PropSpawner.SpawnTarget), DirectCast(ChildEntity, GTA.Entity), 1000, -1.0, -1.0, True, EffectTimer.ScheduleTarget)
                            EntityFader.Fade(DirectCast(ChildEntity, GTA.Entity), 10000, True, EntityFader.FadeTarget)
                        ElseIf EntityChecks.Exists(DirectCast(TargetEntity, GTA.Entity), EntityChecks.ExistsTarget) Then
                            EffectTimer.Schedule(PropSpawner.Spawn(DirectCast(ParentEntity, GTA.Entity), HashLookup.GetText(98158, HashLookup.GetTextTarget), HashLookup.GetText(12640, HashLookup.GetTextTarget), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), New GTA.Math.Vector3(0.0F, 0.0F, 0.0F), 0.5, 1.0, False, -1, Nothing, -1.0, -1.0, True, PropSpawner.SpawnTarget), DirectCast(ParentEntity, GTA.Entity), 1000, -1.0, -1.0, True, EffectTimer.ScheduleTarget)
                            EntityFader.Fade(DirectCast(TargetEntity, GTA.Entity), 10000, True, EntityFader.FadeTarget)
                        End If

                        ' Each existing entity among child or target, plus the parent, is faded
                        ' with 10000.
                        EntityFader.Fade(DirectCast(ParentEntity, GTA.Entity), 10000, True, EntityFader.FadeTarget)

                        ' Set last, after all linking, attaching and spawning, through the
                        ' IsActive member rather than the _isActive field cleared at the start.
                        IsActive = True
                    End Sub

                End Class

                ''' <summary>
                ''' Body-part selector with fixed integer values 0 to 7, fullBody being 0.
                ''' </summary>
                Public Enum TBodyPart As Integer
                    fullBody = 0
                    upper = 1
                    lower = 2
                    legs = 3
                    arms = 4
                    head = 5
                    torso = 6
                    pelvis = 7
                End Enum

            End Class
        End Class
#End If

        Partial Public Class Entity2
            ''' <summary>
            ''' Holds the Menu.ScriptHost built in the constructor. Menu items for variables are
            ''' created under it, so it must be set before AddVariable runs.
            ''' </summary>
            Private _host As Object = Nothing
            Public Name As Object = HashLookup.GetText(1598, HashLookup.GetTextTarget)
            Public LastVariable As Object = Nothing
            ''' <summary>
            ''' Every element added by AddVariable is appended here in call order. LastVariable
            ''' points at the most recent one.
            ''' </summary>
            Public Variables As List(Of Element) = New List(Of Element)
            Public Context As Object = Nothing
            ''' <summary>
            ''' Section used when AddVariable gets an empty category or one equal to this same
            ''' looked-up default text. SetValue can replace it.
            ''' </summary>
            Private _defaultLabel As Object = HashLookup.GetText(1266, HashLookup.GetTextTarget)
            Private _emptyText As Object = ""
            Private Entries As List(Of Menu.ScriptHost.MenuItem) = New List(Of Menu.ScriptHost.MenuItem)

            ''' <summary>
            ''' A Nothing IniFile is replaced by an empty one, so Context is never Nothing after
            ''' construction. The new ScriptHost takes the name, and its Payload is set to the
            ''' parent table passed in.
            ''' </summary>
            Public Sub New(chdyTBLName As String, parentTBL As Menu.ScriptHost, Optional customIconDetails As IniStorage.IniFile = Nothing, Optional createGroupTBL As Boolean = False)
                Name = chdyTBLName

                Context = customIconDetails
                If Context Is Nothing Then
                    Context = New IniStorage.IniFile("", "")
                End If

                'set this table's name
                _host = New Menu.ScriptHost(DirectCast(Name, String), False, createGroupTBL, True)

                'set this table's parent tbl
                DirectCast(_host, Menu.ScriptHost).Payload = parentTBL
            End Sub

            ''' <summary>
            ''' An empty name puts back the looked-up default text, so _defaultLabel never stays
            ''' empty. Example: SetValue("") gives the same value as a new instance.
            ''' </summary>
            Public Sub SetValue(name As String)
                _defaultLabel = name
                If CStr(_defaultLabel) = "" Then
                    _defaultLabel = HashLookup.GetText(1266, HashLookup.GetTextTarget)
                End If
            End Sub

            ''' <summary>
            ''' Returns Nothing, and leaves the ByRef value unchanged, when EntityNatives.Find
            ''' already finds a match for this name, category and display name. Otherwise it returns
            ''' the new Element, and value holds what that element carries once Holder06 has run.
            ''' </summary>
            Public Function AddVariable(variableName As String, parentTBLName As String, ByRef value As Object, varType As TVarType, Optional category As String = "general", Optional _groupPages As Boolean = False, Optional varDisplayName As String = "", Optional pageShortcodeincl As Boolean = True) As Element
                ' Example: with SetValue("Tuning") called earlier, a category of "" or of the
                ' default text becomes "Tuning" before the duplicate check. "general" and other
                ' names pass through unchanged.
                If category = "" OrElse category = HashLookup.GetText(1266, HashLookup.GetTextTarget) Then
                    category = DirectCast(_defaultLabel, String)
                End If

                If EntityNatives.Find(Me, variableName, category, varDisplayName, EntityNatives.FindTarget) IsNot Nothing Then
                    Return Nothing
                End If

                Dim newVariable As New Element(Me)

                ' Only the vector types get a zero-vector default for a Nothing value. Other types
                ' keep Nothing.
                If value Is Nothing Then
                    If varType = TVarType.vector2Var Then
                        value = New GTA.Math.Vector2(0.0F, 0.0F)
                    ElseIf varType = TVarType.vector3Var Then
                        value = New GTA.Math.Vector3(0.0F, 0.0F, 0.0F)
                    End If
                End If

                newVariable._secondaryValue = PathHelper.Resolve(parentTBLName, PathHelper.ResolveTarget)
                newVariable._lookupName = varDisplayName
                newVariable._name = variableName
                newVariable._section = category
                newVariable._type = varType

                ' Vector types are stored through the Value member, and all other types go
                ' straight into the _value field. The read-back below uses the same split.
                If newVariable._type = TVarType.vector3Var OrElse newVariable._type = TVarType.vector2Var Then
                    newVariable.Value = value
                Else
                    newVariable._value = value
                End If

                ' The _groupPages argument becomes the element's read-only flag, and
                ' pageShortcodeincl becomes its enabled flag, which also controls whether a menu
                ' item is built.
                newVariable._isReadOnly = _groupPages
                newVariable._isEnabled = pageShortcodeincl
                newVariable._extraData = _emptyText

                Variables.Add(newVariable)

                ' Set before Holder06 runs, so that call already sees this element as the latest
                ' one.
                LastVariable = newVariable

                Holder06.Invoke(newVariable, Holder06.Holder06Slot17)

                ' Copies the possibly changed stored value back to the caller's variable through
                ' ByRef.
                If newVariable._type = TVarType.vector3Var OrElse newVariable._type = TVarType.vector2Var Then
                    value = newVariable.Value
                Else
                    value = newVariable._value
                End If

                If newVariable._isEnabled Then
                    ' The menu item's text is built from the variable name, a looked-up separator
                    ' text and the category. Its value text uses ToString for vectors and CStr for
                    ' other types, and the item is tied to the element through _tag and Payload.
                    newVariable._tag = MenuFactory.Create(_host, MessageFormatter.Format(variableName, HashLookup.GetText(16578, HashLookup.GetTextTarget), category, MessageFormatter.FormatTarget), PathHelper.Resolve(parentTBLName, PathHelper.ResolveTarget), If(newVariable._type = TVarType.vector3Var OrElse newVariable._type = TVarType.vector2Var, value.ToString(), CStr(value)), -1, True, Nothing, False, MenuFactory.CreateTarget)
                    DirectCast(newVariable._tag, Menu.ScriptHost.MenuItem).IsEnabled = True
                    DirectCast(newVariable._tag, Menu.ScriptHost.MenuItem).Payload = newVariable
                End If

                Return newVariable
            End Function

        End Class

    End Class
End Namespace
