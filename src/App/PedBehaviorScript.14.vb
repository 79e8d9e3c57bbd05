' Draws per-frame screen overlays and keeps an archived ped context in step with its attack
' profile. Two lookups scan ArchivedItems for a live target whose handle matches a given entity.
' Two wrappers send text to native calls only while IsSpawnAllowed is False. UpdatePosition spins
' an aim sprite and sets WeaponAimPoint when the projected forward point lines up. DrawMarkers
' draws a tinted, shaking overlay with health and distance bars, and UpdateState copies profile
' changes back into ArchiveHandle.
Imports System.Drawing
Imports GTA
Imports GTA.Native
Imports GTA.Math

Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script

    ''' <summary>
    ''' Returns True as soon as a downed or stunned archived context has an existing target whose
    ''' handle equals the handle read from entity. An empty archive returns False.
    ''' </summary>
    Private Shared Function HasMatchingEntity(entity As Object) As Boolean
        For Each item As PedContext In ArchivedItems
            If (item.IsDowned OrElse item.IsStunned) AndAlso EntityChecker.Test(CType(item.Target, Entity), EntityChecker.ExistsCheck) AndAlso EntityKeys.ReadInt(item.Target, EntityKeys.Handle) = EntityKeys.ReadInt(entity, EntityKeys.Handle) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Uses the same handle comparison as HasMatchingEntity, but an archived context qualifies
    ''' through IsArmed2 instead of downed or stunned state.
    ''' </summary>
    Private Shared Function IsTargetNearby(entity As Object) As Boolean
        For Each item As PedContext In ArchivedItems
            If item.IsArmed2 AndAlso EntityChecker.Test(CType(item.Target, Entity), EntityChecker.ExistsCheck) AndAlso EntityKeys.ReadInt(item.Target, EntityKeys.Handle) = EntityKeys.ReadInt(entity, EntityKeys.Handle) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Sends the string, integer and flag to a native call by hash, and sends nothing while
    ''' IsSpawnAllowed is True. DirectCast makes text fail unless it is a String or Nothing.
    ''' </summary>
    Private Shared Sub DrawLabel(text As Object, value As Integer, flag As Boolean)
        If Not IsSpawnAllowed Then
            NativeInvoker.Call(CType(2451857716230485796UL, Hash), New InputArgument() {StringArgs.ToArg(DirectCast(text, String), StringArgs.Converter), ArgValues.ToArg(value, ArgValues.Converter), AttachFlags.ToArg(flag, AttachFlags.Converter)}, NativeInvoker.CallTarget)
        End If
    End Sub

    ''' <summary>
    ''' One-argument counterpart of DrawLabel, behind the same IsSpawnAllowed gate.
    ''' </summary>
    Private Shared Sub ShowNotification(text As Object)
        If Not IsSpawnAllowed Then
            NativeInvoker.Call(CType(472459433978216675UL, Hash), New InputArgument() {StringArgs.ToArg(DirectCast(text, String), StringArgs.Converter)}, NativeInvoker.CallTarget)
        End If
    End Sub

    ''' <summary>
    ''' WeaponAimPoint is cleared on every call, so it stays non-zero only on frames where the
    ''' alignment test below passes.
    ''' </summary>
    Private Sub UpdatePosition()
        WeaponAimPoint = New Vector3()
        ' Projects a point 25000 units along ForwardVector from BasePosition.
        Dim target As Vector3 = VectorMath.Transform(VectorOps.Combine(VectorFactory.GetVector(VectorFactory.BasePosition), FloatMath.Scale(VectorFactory.GetVector(VectorFactory.ForwardVector), 25000.0F, FloatMath.Multiplier), VectorOps.Add), VectorMath.Project)
        ' A zero X or Y counts as no projected point; nothing is drawn and WeaponAimPoint stays
        ' zero.
        Dim onScreen As Boolean = target.X <> 0.0F AndAlso target.Y <> 0.0F
        If onScreen Then
            ' Places the marker 100 units from Origin toward target, so the sprite keeps a fixed
            ' distance however far away target is.
            Dim markerPos As Vector3 = VectorOps.Combine(VectorFactory.GetVector(VectorFactory.Origin), FloatMath.Scale(VectorMath.Transform(VectorOps.Combine(target, VectorFactory.GetVector(VectorFactory.Origin), VectorOps.Subtract), VectorMath.Normalize), 100.0F, FloatMath.Multiplier), VectorOps.Add)
            Dim screenPoint As Vector2 = ScreenMapper.Map(markerPos, ScreenMapper.WorldToScreen)
            Dim spriteSize As Vector2 = Vector2Math.Scale(New Vector2(0.0979F, 0.0979F), 0.25F, Vector2Math.Multiply)
            ' Gives the point along ForwardVector at target's distance from Origin; its gap to
            ' target shows whether target lies nearly straight ahead.
            Dim nearPoint As Vector3 = VectorOps.Combine(VectorFactory.GetVector(VectorFactory.Origin), FloatMath.Scale(VectorFactory.GetVector(VectorFactory.ForwardVector), DistanceCalc.Measure(VectorFactory.GetVector(VectorFactory.Origin), target, DistanceCalc.Between), FloatMath.Multiplier), VectorOps.Add)
            Dim tint As Color = ColorBuilder.FromArgb(255, 255, 200, 0, ColorBuilder.Builder)
            Dim speed As Double = 0.25
            ' The tolerance is 2.5% of the distance, so for a target 1000 units away nearPoint
            ' must lie within 25 units. When it does, the aim point is set and the sprite grows by
            ' 1.35 and spins four times faster.
            If DistanceCalc.Measure(nearPoint, target, DistanceCalc.Between) < DistanceCalc.Measure(target, VectorFactory.GetVector(VectorFactory.Origin), DistanceCalc.Between) * 0.025 Then
                WeaponAimPoint = VectorOps.Combine(VectorMath.Transform(VectorOps.Combine(target, FloatMath.Scale(VectorFactory.GetVector(VectorFactory.ForwardVector), 150.0F, FloatMath.Multiplier), VectorOps.Add), VectorMath.Project), FloatMath.Scale(VectorFactory.GetVector(VectorFactory.ForwardVector), 1.2F, FloatMath.Multiplier), VectorOps.Add)
                spriteSize = Vector2Math.Scale(spriteSize, 1.35F, Vector2Math.Multiply)
                speed = 1.0
            End If
            ' WeaponDamage serves as the sprite rotation: it advances 0.425 per frame normally and
            ' 1.7 when aligned. Mod keeps it in range, so 360.425 becomes 0.425.
            WeaponDamage += 1.7 * speed
            If WeaponDamage > 360.0 Then
                WeaponDamage = WeaponDamage Mod 360.0
            End If
            SpriteDrawer.Draw(BlipFactory.Join(HashBuilder.Get(HashBuilder.BaseDirectory), TextTable.GetString(22282, TextTable.Reader), BlipFactory.Concat), screenPoint, spriteSize, WeaponDamage, tint, 100S, 1S, 1S, 1.0, New Vector2(), SpriteDrawer.DrawSprite)
        End If
    End Sub

    ''' <summary>
    ''' Draws only when an archived context exists, the player character passes the visibility test
    ''' and IsPedLocked is False.
    ''' </summary>
    Friend Sub DrawMarkers()
        If ArchiveHandle Is Nothing Then Return
        If Not ActionCheck.Test(ModelLookup.Get(GameWorld.Get(GameWorld.Player), ModelLookup.Character), ActionCheck.IsVisible) Then Return
        If IsPedLocked Then Return
        ' A target that passes the dead test, or has an existing owner or driver, stops the
        ' overlay before any cleanup runs.
        Dim blocked As Boolean = ActionCheck.Test(CType(ArchiveHandle, PedContext).Target, ActionCheck.DeadOp) OrElse EntityChecker.Test(EntityLookup.Get(CType(ArchiveHandle, PedContext).Target, EntityLookup.Owner), EntityChecker.ExistsCheck) OrElse EntityChecker.Test(EntityLookup.Get(CType(ArchiveHandle, PedContext).Target, EntityLookup.Driver), EntityChecker.ExistsCheck)
        If blocked Then Return
        EntityCleanup.Run(Me, EntityCleanup.PrepareSlot)
        EntityCleanup.Run(Me, EntityCleanup.RefreshSlot)
        ' The overlay appears only in slow motion outside vehicle mode. The two cleanup steps
        ' above still run on every call that gets past the earlier checks.
        If Not IsSlowMotion OrElse IsVehicleMode Then Return

        Dim now As DateTime = ClockHelper.Now(ClockHelper.Source)
        Dim elapsed As TimeSpan = TimeMath.Subtract(now, CType(ArchiveHandle, PedContext).LastUpdate, TimeMath.Op)
        Dim millis As Double = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.Op)
        Dim fade As Double = 0.0
        ' fade falls linearly from 1 to 0 over the first second after LastUpdate, clamped to 0..1,
        ' so at 250 ms it is 0.75. Jitter then scales it by a random factor between 1 - fade/2 and
        ' 1, which at 0.75 gives 0.46875 to 0.75.
        If millis < 1000.0 Then
            fade = MathUtil.Pick(0.0, MathUtil.Pick(1.0, (1000.0 - millis) / 1000.0, MathUtil.Min), MathUtil.Max)
            Dim jitter As Double = 0.5 * fade
            fade *= 1.0 - jitter + jitter * Chance.NextDouble(ChannelHandle, Chance.Source)
        End If
        ' shade fills the last two color components, so fade 0 gives 255 in all four and fade 1
        ' gives 0 in those two.
        Dim shade As Short = CShort(MathUtil2.Round(255.0 - 255.0 * fade, MathUtil2.Op))
        Dim tint As Color = ColorBuilder.FromArgb(255, 255, shade, shade, ColorBuilder.Builder)
        Dim shake As Double = fade
        Dim offset As Vector2 = New Vector2()
        If shake > 0.0 Then
            ' Each axis takes a random step from RandomPicker, scaled by fade, by a random
            ' fraction and by 0.01. The shake shrinks with fade and stops once a second has
            ' passed.
            offset = Vector2Math.Scale(Vector2Math.Scale(Vector2Math.Scale(New Vector2(CSng(RandomPicker.Next(ChannelHandle, -1, 2, RandomPicker.Picker)), CSng(RandomPicker.Next(ChannelHandle, -1, 2, RandomPicker.Picker))), CSng(shake), Vector2Math.Multiply), CSng(Chance.NextDouble(ChannelHandle, Chance.Source)), Vector2Math.Multiply), 0.01F, Vector2Math.Multiply)
        End If
        ' Stored so that every texture below is shifted by the same offset.
        ScreenPosition = offset

        TextureDrawer.Draw(BlipFactory.Join(HashBuilder.Get(HashBuilder.BaseDirectory), TextTable.GetString(22320, TextTable.Reader), BlipFactory.Concat), New Vector2(), ScreenOffset.Apply(New Vector2(1.0F, 1.0F), ScreenPosition, ScreenOffset.Offset), 0.0, ColorAlpha.WithAlpha(255, tint, ColorAlpha.Builder), 100S, 0S, 0S, 1.0, New Vector2(), TextureDrawer.DrawSprite)
        TextureDrawer.Draw(BlipFactory.Join(HashBuilder.Get(HashBuilder.BaseDirectory), TextTable.GetString(22366, TextTable.Reader), BlipFactory.Concat), New Vector2(), ScreenOffset.Apply(New Vector2(1.0F, 1.0F), ScreenPosition, ScreenOffset.Offset), 0.0, ColorAlpha.WithAlpha(255, tint, ColorAlpha.Builder), 100S, 0S, 0S, 1.0, New Vector2(), TextureDrawer.DrawSprite)
        ' The health textures need a positive MaxHealth, which also keeps the bar width below from
        ' dividing by zero.
        If EntityKeys.ReadInt(CType(ArchiveHandle, PedContext).Target, EntityKeys.MaxHealth) > 0 Then
            ' Alpha rises as Health falls relative to MaxHealth - 100, clamped to 0..255. With
            ' Health 50 and MaxHealth 200 it is 255*(1-50/100)=127.5 before rounding.
            TextureDrawer.Draw(BlipFactory.Join(HashBuilder.Get(HashBuilder.BaseDirectory), TextTable.GetString(22406, TextTable.Reader), BlipFactory.Concat), New Vector2(), ScreenOffset.Apply(New Vector2(1.0F, 1.0F), ScreenPosition, ScreenOffset.Offset), 0.0, ColorAlpha.WithAlpha(CInt(MathUtil2.Round(MathUtil.Pick(0.0, MathUtil.Pick(255.0, 255.0 * (1.0 - EntityKeys.ReadInt(CType(ArchiveHandle, PedContext).Target, EntityKeys.Health) / (EntityKeys.ReadInt(CType(ArchiveHandle, PedContext).Target, EntityKeys.MaxHealth) - 100)), MathUtil.Min), MathUtil.Max), MathUtil2.Op)), tint, ColorAlpha.Builder), 100S, 0S, 0S, 1.0, New Vector2(), TextureDrawer.DrawSprite)
            ' At full health the bar is 0.1456 wide, scaled by Health/MaxHealth, so 100 of 200
            ' gives 0.0728.
            TextureDrawer.Draw(BlipFactory.Join(HashBuilder.Get(HashBuilder.BaseDirectory), TextTable.GetString(22452, TextTable.Reader), BlipFactory.Concat), ScreenOffset.Apply(New Vector2(0.2372F, 0.9687F), ScreenPosition, ScreenOffset.Offset), New Vector2(CSng(0.1456 * (EntityKeys.ReadInt(CType(ArchiveHandle, PedContext).Target, EntityKeys.Health) / EntityKeys.ReadInt(CType(ArchiveHandle, PedContext).Target, EntityKeys.MaxHealth))), 0.008999F), 0.0, tint, 100S, 1S, 1S, 1.0, New Vector2(), TextureDrawer.DrawSprite)
        End If
        ' This bar's width scales with Distance3; at 1.0 it is 0.1431 wide.
        TextureDrawer.Draw(BlipFactory.Join(HashBuilder.Get(HashBuilder.BaseDirectory), TextTable.GetString(22496, TextTable.Reader), BlipFactory.Concat), ScreenOffset.Apply(New Vector2(0.2372F, 0.9237F), ScreenPosition, ScreenOffset.Offset), New Vector2(CSng(0.1431 * CType(ArchiveHandle, PedContext).Distance3), 0.008999F), 0.0, tint, 100S, 1S, 1S, 1.0, New Vector2(), TextureDrawer.DrawSprite)
    End Sub

    ''' <summary>
    ''' Works only when the archive is neither disabled nor handled and IsEnabled is False.
    ''' </summary>
    Friend Sub UpdateState()
        If ActionCheck.Test(ArchiveHandle, ActionCheck.IsDisabled) OrElse ActionCheck.Test(ArchiveHandle, ActionCheck.IsHandled) OrElse CType(ArchiveHandle, PedContext).IsEnabled Then Return
        EntityCleanup.Run(CType(ArchiveHandle, PedContext).Handle, EntityCleanup.ReleaseTarget)
        ' The flag is read and then cleared, so a profile change is acted on during exactly one
        ' call.
        Dim pending As Boolean = CType(CType(ArchiveHandle, PedContext).Handle, Game.Animation.AttackProfile).IsDirty
        CType(CType(ArchiveHandle, PedContext).Handle, Game.Animation.AttackProfile).IsDirty = False
        ' A shown profile that is closing sends Close. Otherwise a pending change resets the
        ' archive and refreshes the menu.
        If CType(CType(ArchiveHandle, PedContext).Handle, Game.Animation.AttackProfile).IsShown Then
            If CType(CType(ArchiveHandle, PedContext).Handle, Game.Animation.AttackProfile).IsClosing Then
                MessageSender.Send(Me, MessageSender.Close)
            ElseIf pending Then
                EntityMarker.Mark(ArchiveHandle, EntityMarker.ResetArchive)
                MessageSender.Send(MenuHandle, MessageSender.Refresh)
            End If
        End If
        ' Stats are copied into the archived context when the handle is finished or a change is
        ' pending. Nothing is written while Stats is Nothing.
        If ActionCheck.Test(CType(ArchiveHandle, PedContext).Handle, ActionCheck.IsFinished) OrElse pending Then
            If CType(CType(ArchiveHandle, PedContext).Handle, Game.Animation.AttackProfile).Stats IsNot Nothing Then
                ValueWriter.Write(ArchiveHandle, CType(CType(CType(ArchiveHandle, PedContext).Handle, Game.Animation.AttackProfile).Stats, Game.Animation.AttackProfile.ActorStats).Value, ValueWriter.Setter)
            End If
        End If
    End Sub
End Class
End Namespace
