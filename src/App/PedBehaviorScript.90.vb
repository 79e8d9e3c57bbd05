Imports NIBSHDotNet.Native
Imports GTA.Math
Imports NAudio
Imports NAudio.Wave
Imports NIBSHDotNet
Imports GTA
Imports GTA.Native
Imports System.Management
Imports DirectShowLib
Namespace App
Partial Public Class PedBehaviorScript
    Inherits Script


    Partial Friend Class AttackState
        ''' <summary>
        ''' Runs one tick as a state machine. `nextState` picks the state each outer pass starts
        ''' from, and `state` moves between the cases of the inner loop. The labels L1 to L256 are
        ''' shared continuations that the cases jump to. The tick ends normally only at the `Return`
        ''' under L143, or through the exception in state 215.
        ''' </summary>
        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Sub RunBehaviorTick()
            ' `victim` is the entity the NPC acts on. It is read from the crowd's `Current` in
            ' state 374 or from its `Candidate` at L168, cleared at L27, and copied into
            ' `CachedEntity` at L13. It is declared at method level, so a value read early in the
            ' tick is still there after any number of restarts through L0.
            Dim victim As GTA.Entity
            ' `aimPos` is the point the attack works toward. It is filled from the victim's
            ' position (362), from `Destination` (L1) or from `Position` (L193), and zeroed at L15
            ' and 274. The reach, `direction`, `aimPoint`, the ray in state 43 and the push in 233
            ' all measure from it, so it must be set on the path before those states run.
            Dim aimPos As GTA.Math.Vector3
            ' Only 2500 and 4500 are ever stored here, and both fit in a `Short`. The value is
            ' read only in state 26.
            Dim holdTime As Short
            ' A new `OutputArgument` is made at L110 on each pass that reaches it. The native call
            ' at L80 receives it as its second argument.
            Dim impactCoord As GTA.Native.OutputArgument
            ' `isActive` comes from `ActionCheck.ActiveOp` at L30, `isDone` from the context's
            ' `IsSpawning` in state 41, `isInvalid` from `ObjectChecks.IsValid` at L199, and
            ' `isFarAway` from the label pair L201/L202. Each one is tested in the state that
            ' follows its assignment.
            Dim isActive, isDone, isInvalid, isFarAway As Boolean
            ' `pos` is a scratch vector that several paths overwrite. It can hold the target's
            ' position (62, L53, L56, L79, L83, L200, 57), the victim's velocity (48, L66) or the
            ' cached entity's position (L180). A state that reads `pos` sees whatever the most
            ' recent writer on its path stored.
            Dim pos As GTA.Math.Vector3
            ' `propExists` is read in state 304, `wasDead` in 334 as a copy of `_isDead`, and
            ' `flightExpired` in 153 after the 2000 ms test in 200.
            Dim propExists, wasDead, flightExpired As Boolean
            ' `stamp` is one clock reading shared by every timing test. Each elapsed-time state
            ' subtracts a stored timestamp from it. So the states that take a fresh reading (2,
            ' 246, 418, L40, L47, L58, L69, L81, L114, L177) must run just before the subtraction
            ' they feed.
            Dim stamp As DateTime
            ' Every subtraction state overwrites `elapsed`, and the comparison state after it
            ' reads the value: 399 then 92, 100 then 64, 317 then 438, 98 then 26, 412 then 200,
            ' 115 then 279, 290 then 364, 383 then 95. States 418 and L114 subtract and compare in
            ' place. Another subtraction placed between a pair would make the comparison use the
            ' wrong window.
            Dim elapsed As TimeSpan
            ' Each of these flags caches one test result. A state computes it, and usually the
            ' next state branches on it. Because they are declared outside both loops, a flag set
            ' before `GoTo L0` is still valid when the pass resumes at `nextState`.
            Dim isRagdollOrAir, cachedExists, scanEnabled, ammoChanged, ammoNeedsReset, isPedDead, sourceIsPlayer, lastIsPlayer, bracedFlag, activeFlag, onScanTick, nearOrigin, retreating, updateExpired, activeNow, targetMissing, targetGone, positionSet, targetExists, targetIsDead, notAlerted, alertable, alerted, ragdollOrDead, pedDead, targetRagdoll, blocking, scoreHigh, targetIsPlayer, blockExpired, impactFound, notActive, destinationUnset, destinationReached, targetPresent, targetFast, notFleeing, notFleeing2 As Boolean
            ' `rayResult` is written only by the cast in state 43 and read only by
            ' `HitUtil.DidHit` in state 344.
            Dim rayResult As GTA.RaycastResult
            ' `seenLongAgo` feeds state 94, `notActive2` state 72, `gettingUp` state 312 and
            ' `notActive3` state 85. `aimUnset` feeds state 235, which picks the short reach at
            ' L98.
            Dim seenLongAgo, notActive2, gettingUp, notActive3, aimUnset As Boolean
            ' `reach` is how far `aimPoint` is pulled back along `direction` in state 308. It
            ' starts at 15 (state 284) or 4 (L98) and grows by `ComboCount` at L123. A victim
            ' found in `NearbyPeds` skips both base assignments, so L123 adds to whatever `reach`
            ' last held in this call, or to 0 if nothing was assigned. `lift` is only ever set to
            ' 0, in state 183.
            Dim reach, lift As Double
            ' `direction` is the flattened unit approach from the target toward `aimPos` (325,
            ' 202), and `side` is its horizontal perpendicular (336). `aimPoint` is built from
            ' them in 308, or is the 1.5-unit point of state 74. State 221 aims the target's head
            ' at it.
            Dim direction, side, aimPoint As GTA.Math.Vector3
            ' `distanceGap` is set only in state 57. State 78 compares it with 20, state 430 with
            ' more than 2, and L76 with less than 2.
            Dim distanceGap As Double
            ' `recovering` comes from state 364 and is read in 191, 237 and L85. `delayPending`
            ' comes from 95 and is read at L19, L90 and L169. `reloadDone` comes from 31, and
            ' `hasSpecial` from L256.
            Dim recovering, delayPending, targetExists2, notListed, closeToAim, gapLarge, targetExists3, shouldReset, activeCopy, canAttack, notRagdoll, burstChanged, active3, busy, busy2, inactiveFilter, outOfRange, noDelay, gapExceeded, groundedLong, charging, filterInactive, gettingUp2, shouldStop, scanTick2, needsReset, isKnownTarget, targetMissing2, inContact, squadReady, aimIdle, notGettingUp, hasSpecial, notReady, reloadDone, notActive4 As Boolean
            ' The first pass starts at state 41, which reads `IsDone`. If it is set, the tick goes
            ' straight to L45 and returns.
            Dim nextState As Integer = 41
L0:
            While True
                ' Every `GoTo L0` restarts from the last value given to `nextState`. A `state =
                ' ...` assigned just before a `GoTo L0` is dropped, so only `nextState`
                ' assignments carry across an outer pass.
                Dim state As Integer = nextState
                ' Each `Continue While` comes back here and dispatches on the new `state` without
                ' touching `nextState`, so most transitions stay inside one outer pass.
                While True
                    ' `targetPed` is the target cast to `GTA.Ped`. It is used only to read the
                    ' target's velocity in state 233 and at L152, while `pedObj` passes the same
                    ' object to `EntityActions.Apply`.
                    Dim targetPed As GTA.Ped
                    ' State 292 sets `towardTarget` to the unit vector from the target's position
                    ' toward `aimPos`. This is the same value state 325 then places in
                    ' `direction`.
                    Dim towardTarget As GTA.Math.Vector3
                    ' `speed` is 0 after state 87. After state 376 it is the length of the victim
                    ' velocity held in `pos`.
                    Dim speed As Double
                    Dim farResult, ragdollResult, ammoResult, goneResult, deadResult, alertResult, downResult, impactResult, reachedResult, listedResult, resetResult, burstResult, busyResult, filterResult, filterResult2, stopResult, resetResult2, knownResult, missingResult, contactResult, squadResult, aimResult, specialResult As Boolean
                    Dim aimDistance As Single
                    Dim pedObj, propObj As Object
                    ' The order of the cases has no effect. The flow is set entirely by the
                    ' `state` and `nextState` values each case assigns.
                    Select Case state
                        Case 171
                            ' A `Squad` below 4 skips the squad reset. At 4 or more the squad path
                            ' may set it back to 0 in state 291.
                            If Squad < 4 Then GoTo L65
                            ' This path is taken when `Squad` is 4 or more. State 185 jumps to
                            ' L253, which forces `aimIdle` false. A large squad therefore skips
                            ' the `Aim` test at L65, and state 195 then goes to 127 or 86.
                            state = 185
                            Continue While
                        Case 409
                            GoTo L72
                        Case 421
                            ' `alertable` is true only when the victim exists and `_isAlerted` is
                            ' false (L127, then 394). Such a victim supplies `aimPos` through
                            ' state 362 on a new outer pass. Otherwise L46 reads the alert flag,
                            ' which may then be recomputed in 418.
                            If Not alertable Then GoTo L46
                            nextState = 362
                            GoTo L0
                        Case 399
                            ' Reached from L81 right after `stamp` is taken. That happens when a
                            ' scan tick finds the target 200 or more units from the origin, so
                            ' `LastUpdate` is not refreshed before this check.
                            elapsed = TimeMath.Subtract(stamp, LastUpdate, TimeMath.SubtractOp)
                            state = 92
                            Continue While
                        Case 288
                            ' Reached through `nextState` 288, set in state 111 after the marker
                            ' reset. The pass leaves the `Select` here and reads whether the
                            ' cached entity exists.
                            Exit Select
                        Case 270
                            GoTo L203
                        Case 143
                            GoTo L1
                        Case 149
                            GoTo L100
                        Case 60
                            ' Reached from state 255 when `filterInactive` is true. The context's
                            ' action is stopped, then state 247 leads to L135 and the getting-up
                            ' check.
                            ActionInvoker.Invoke(Context, False, False, ActionInvoker.StopOp)
                            state = 247
                            Continue While
                        Case 100
                            ' Reached after `stamp` is refreshed in 246. `elapsed` is therefore
                            ' the age of `_dodgeStart`, which state 265 stamps right after
                            ' `Destination` is built at L190.
                            elapsed = TimeMath.Subtract(stamp, _dodgeStart, TimeMath.SubtractOp)
                            state = 64
                            Continue While
                        Case 292
                            towardTarget = VectorMath.Transform(VectorOps.Combine(aimPos, EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp), VectorOps.SubtractOp), VectorMath.NormalizeOp)
                            state = 325
                            Continue While
                        Case 420
                            GoTo L229
                        Case 438
                            ' The target counts as seen long ago after more than 8000 ms since
                            ' `LastSeen`. State 94 then restamps `LastSeen`, so this fires at most
                            ' once per 8 seconds.
                            seenLongAgo = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) > 8000.0
                            state = 94
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 355
                            GoTo L2
                        Case 64
                            ' Inside 1500 ms of `_dodgeStart` the tick checks whether the target
                            ' is within 1 unit of `Destination`. After that window the destination
                            ' is treated as reached without measuring.
                            If TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) <= 1500.0 Then GoTo L56
                            state = 196
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 317
                            ' Reached from L69 right after `stamp`, so `elapsed` is the time since
                            ' the target was last seen. State 438 compares it with 8000 ms.
                            elapsed = TimeMath.Subtract(stamp, LastSeen, TimeMath.SubtractOp)
                            state = 438
                            Continue While
                        Case 159
                            _reloadFrames = 0
                            ' `nextState` 299 jumps into the stacked labels that end at L11. A
                            ' finished reload therefore ends with `ScriptInvoker`'s finish call.
                            nextState = 299
                            GoTo L0
                        Case 105
                            GoTo L3
                        Case 431
                            ' When `Source` is the player's character, L48 sets `_isBraced`. Any
                            ' other `Source` goes through 377 to L149, which tests `LastEntity`
                            ' instead.
                            If sourceIsPlayer Then GoTo L48
                            state = 377
                            Continue While
                        Case 371
                            ' When `targetIsDead` is false, the pass goes to L126 and the alert
                            ' checks. A dead player victim goes to 225 to read the alert flag. If
                            ' `CanContinue` refuses, it goes to 79 instead, which clears the
                            ' freeze flag and ends the tick.
                            If Not targetIsDead Then GoTo L126
                            state = 225
                            If CanContinue() Then Continue While
                            state = 79
                            Continue While
                        Case 30
                            ' A `Score` of 5 or less restamps `_blockStart` at L107 and leaves the
                            ' score as it is. Only a high score reaches the reset in state 329.
                            If Not scoreHigh Then GoTo L106
                            state = 329
                            Continue While
                        Case 404
                            ' A charging NPC has `_isCharging` cleared at L115. It then turns the
                            ' target's head toward `aimPos` and pushes the target there in 83 and
                            ' 233. Otherwise state 166 goes to L50 and the fleeing test at L52.
                            If charging Then GoTo L115
                            state = 166
                            Continue While
                        Case 310
                            ' A retreating NPC clears `_isRetreating` at L167 and sets the
                            ' target's state with `True` in 51 before the crowd is notified. One
                            ' that is not retreating goes straight through 357, L156 and L174 to
                            ' the notification.
                            If retreating Then GoTo L167
                            state = 357
                            Continue While
                        Case 299
                            GoTo L4
                        Case 112
                            GoTo L12
                        Case 440
                            GoTo L14
                        Case 44
                            If Not notAlerted Then GoTo L17
                            state = 0
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 321
                            GoTo L16
                        Case 361
                            GoTo L18
                        Case 94
                            ' When the target was seen long ago, L124 restamps `LastSeen`. State
                            ' 142 then resets the marker, 35 waits a frame and 207 lifts the
                            ' target. Otherwise state 267 goes to the getting-up check at L20.
                            If seenLongAgo Then GoTo L124
                            state = 267
                            Continue While
                        Case 153
                            ' While the 2000 ms flight window is still open, state 285 goes to
                            ' L184 and checks whether the target is alive.
                            If flightExpired Then GoTo L147
                            state = 285
                            Continue While
                        Case 276
                            ' When an impact is found, the head animation is stopped at L157 and
                            ' state 5 then reads `IsActive2`. With no impact, the pass goes
                            ' through 214 to L60 and the `Destination` test.
                            If impactFound Then GoTo L157
                            state = 214
                            Continue While
                        Case 400
                            ' A victim equal to `Source` counts as known at once, through 406 and
                            ' L241. Otherwise L129 checks `NearbyPeds` and then the primary
                            ' filter.
                            If Not EntityComparer.AreSame(victim, DirectCast(Source, GTA.Entity), EntityComparer.SameOp) Then GoTo L129
                            state = 406
                            Continue While
                        Case 413
                            ' Reached from L118 only when the target is not ragdolled.
                            ' `isRagdollOrAir` is true when the NPC is hostile (395 through 270)
                            ' or the target is ragdolled (L118). In every other case it equals
                            ' this in-air check.
                            ragdollResult = PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.InAirOp)
                            GoTo L204
                        Case 349
                            ' Only a victim that is the player's character reaches the death check
                            ' in 228. Any other victim gets `deadResult` false at L211, so
                            ' `targetIsDead` can be true only for the player's character.
                            If Not EntityComparer.AreSame(victim, ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerOp), ModelLookup.CharacterOp), EntityComparer.SameOp) Then GoTo L211
                            state = 228
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 300
                            DirectCast(Context, PedContext).ResetTime = Clock.GetNow(Clock.NowOp)
                            state = 246
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 76
                            GoTo L20
                        Case 126
                            If gapExceeded Then GoTo L47
                            state = 409
                            ' With a gap of 2 or less, `GetState` chooses the next step. State 409
                            ' goes to the charging check at L72. State 253 goes to L162, which
                            ' sets `aimPoint` to the height of `aimPos`.
                            If GetState() Is Nothing Then Continue While
                            state = 253
                            Continue While
                        Case 122
                            ' A stunned context goes to L158, where `targetGone` reflects whether
                            ' the victim still exists. A context that is neither stunned nor
                            ' falling (296) gets `targetGone` false at L209.
                            If DirectCast(Context, PedContext).IsStunned Then GoTo L158
                            state = 296
                            Continue While
                        Case 266
                            ' A zero `Destination` goes to L239, which gives `needsReset` false. A
                            ' set `Destination` goes to the getting-up check in 319 when
                            ' `CanContinue` refuses, or to the alert test in 433 when it allows.
                            If Not VectorCompare.Compare(Destination, VectorFactory.Create(VectorFactory.ZeroOp), VectorCompare.NotEqualOp) Then GoTo L239
                            state = 319
                            If Not CanContinue() Then Continue While
                            state = 433
                            Continue While
                        Case 91
                            GoTo L21
                        Case 223
                            GoTo L22
                        Case 45
                            GoTo L61
                        Case 196
                            GoTo L219
                        Case 95
                            ' `_attackDelay` is compared as milliseconds since `_recoverTime`.
                            ' With a delay of 300, an elapsed 299 ms is still pending.
                            delayPending = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) < _attackDelay
                            state = 237
                            Continue While
                        Case 179
                            GoTo L24
                        Case 278
                            PromptApi.Show(Me, PromptApi.FirstOp)
                            state = 215
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 333
                            GoTo L15
                        Case 379
                            GoTo L27
                        Case 324
                            GoTo L28
                        Case 1
                            ' Reached from state 316 after `ClearOp`, which runs only when the
                            ' cached entity exists. Both flags are set to `False`, then state 179
                            ' jumps to L24 and the tick returns.
                            FlagSetter.SetFlags(Context, False, False, FlagSetter.SetFlagsOp)
                            state = 179
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 427
                            GoTo L38
                        Case 39
                            GoTo L117
                        Case 71
                            ' Attacking is re-enabled right after L150 stamps `_recoverTime`.
                            ' State 323 then goes to L40, which takes `stamp` for the recovery
                            ' windows in 290 and 364.
                            _canAttack = True
                            state = 323
                            Continue While
                        Case 332
                            ' True once every 100 counter values, for example 0, 100 and 200. A
                            ' counter of 0 also counts as a scan tick.
                            onScanTick = (PedBehaviorScript.ScanCounter Mod 100 = 0)
                            state = 16
                            Continue While
                        Case 407
                            ' A braced NPC goes to L134 and takes the player's character as
                            ' `Source`. Otherwise state 7 leads to L94 and the `_isActive` test,
                            ' unless `GetState` restarts the pass from `nextState`.
                            If bracedFlag Then GoTo L134
                            state = 7
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 263
                            GoTo L31
                        Case 35
                            FrameDelay.Wait(Me, 0.0, FrameDelay.Handler)
                            state = 207
                            Continue While
                        Case 347
                            GoTo L32
                        Case 42
                            GoTo L33
                        Case 139
                            ' Both branches end at L193, where `aimPos` takes `Position`. Only the
                            ' alerted branch passes through 418 on the way, recomputing
                            ' `_isAlerted` from the time since `_kickEnd`.
                            If Not alerted Then GoTo L193
                            state = 418
                            Continue While
                        Case 249
                            If isKnownTarget Then GoTo L27
                            ' A victim that is not known is cached at L13 through 351 when
                            ' `CanContinue` allows. Otherwise state 301 checks whether the victim
                            ' exists.
                            state = 351
                            If CanContinue() Then Continue While
                            state = 301
                            Continue While
                        Case 74
                            ' This is a point 1.5 units from `aimPos`, moved away from `aimPos`
                            ' toward the target. With the target at (0,0,0) and `aimPos` at
                            ' (10,0,0), `aimPoint` is (8.5,0,0).
                            aimPoint = VectorOps.Combine(aimPos, FloatMath.Multiply(VectorMath.Transform(VectorOps.Combine(aimPos, EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp), VectorOps.SubtractOp), VectorMath.NormalizeOp), 1.5F, FloatMath.MultiplyOp), VectorOps.SubtractOp)
                            state = 221
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 43
                            ' The ray runs from `aimPos` to `aimPos` plus the down vector with
                            ' radius 0.2, and it ignores `victim`. State 344 reads the hit, so the
                            ' order of these two states must stay.
                            rayResult = RaycastSpawner.Cast(aimPos, VectorOps.Combine(aimPos, VectorFactory.Create(VectorFactory.DownOp), VectorOps.AddOp), 0.2F, GTA.IntersectOptions.Everything, victim, RaycastSpawner.CastOp)
                            state = 344
                            Continue While
                        Case 305
                            ' When `squadReady` is false, L85 checks `recovering` directly. When
                            ' it is true, state 291 first zeroes `Squad`, then reaches the same
                            ' check through L84 on a new outer pass.
                            If Not squadReady Then GoTo L85
                            state = 291
                            Continue While
                        Case 88
                            ' A victim that is neither `Source` nor in `NearbyPeds` gets the base
                            ' reach of 15 in state 284. A listed victim jumps to L122, where
                            ' `ComboCount` is added to whatever `reach` already holds.
                            If Not notListed Then GoTo L122
                            state = 284
                            Continue While
                        Case 217
                            GoTo L35
                        Case 357
                            GoTo L156
                        Case 428
                            ' Zeroing `Position` marks it unset for the test at L34 on later
                            ' passes. State 27 then goes to L144 to copy `isActive`.
                            Position = VectorFactory.Create(VectorFactory.ZeroOp)
                            state = 27
                            Continue While
                        Case 140
                            ' `busy` is forced true at L227 when no attack delay is pending. When
                            ' a delay is pending, it comes from `StateQuery.BusyOp` at L128. Only
                            ' a true value reaches the strike at L73, and both branches then read
                            ' `busy2` at L67 or L68.
                            If busy Then GoTo L73
                            state = 281
                            Continue While
                        Case 221
                            ' The target's head bone is aimed at `aimPoint` right after state 74
                            ' builds it. State 397 then jumps through L74 and L51 to the fleeing
                            ' test at L52.
                            EntityActions.Apply(BoneLookup.Get(DirectCast(Context, PedContext).Target, BoneLookup.HeadOp), aimPoint, EntityActions.AimAtOp)
                            state = 397
                            Continue While
                        Case 384
                            GoTo L36
                        Case 33
                            ' An active context goes to L69 and measures the time since
                            ' `LastSeen`. An inactive one restamps `LastSeen` in 211 instead, so
                            ' it cannot count as seen long ago on that pass. If `CanContinue`
                            ' refuses, state 4 leads to L69 as well.
                            If Not notActive4 Then GoTo L69
                            state = 211
                            If CanContinue() Then Continue While
                            state = 4
                            Continue While
                        Case 150
                            ' A target that is ragdolled or dead goes to L96, which decides
                            ' whether the ragdoll reset runs. Otherwise state 103 goes to L92,
                            ' which tests the ragdoll state alone.
                            If ragdollOrDead Then GoTo L96
                            state = 103
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 231
                            ' `Range` is the radius for the contact test. Inside it, state 342
                            ' checks for touch within 0.15, unless `GetState` sends the pass to
                            ' 285. Outside it, `inContact` is false through L247.
                            If Not (VectorDistance.Distance(pos, EntityPosition.Get(victim, EntityPosition.PositionOp), VectorDistance.DistanceOp) < Range) Then GoTo L247
                            state = 342
                            If GetState() Is Nothing Then Continue While
                            state = 285
                            Continue While
                        Case 161
                            GoTo L20
                        Case 113
                            ' Contact shows the second prompt at L44. Without contact, `GetState`
                            ' picks state 32, which counts `SpecialAttacks`, or state 236, which
                            ' jumps through L9 to the finish call at L11.
                            If inContact Then GoTo L44
                            state = 32
                            If GetState() IsNot Nothing Then Continue While
                            state = 236
                            Continue While
                        Case 368
                            ' When the victim is gone, L179 reads whether `Position` is set.
                            ' Otherwise state 439 goes to L89 to test the victim's existence.
                            If targetGone Then GoTo L179
                            state = 439
                            Continue While
                        Case 31
                            ' With a Tier of 3, the reload completes on the tick where the counter
                            ' reaches 3, after increments in state 119.
                            reloadDone = _reloadFrames >= DirectCast(DirectCast(Context, PedContext).Config, PedSettings).Tier
                            state = 262
                            Continue While
                        Case 84
                            ' A needed reset goes to L95, which classifies the victim. Without
                            ' one, `nextState` 110 ends at the finish call at L11.
                            If needsReset Then GoTo L95
                            nextState = 110
                            GoTo L0
                        Case 133
                            GoTo L223
                        Case 206
                            If Not destinationReached Then GoTo L1
                            state = 261
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 22
                            GoTo L37
                        Case 191
                            ' When not recovering, L249 makes `squadReady` true. While recovering,
                            ' state 219 makes it true only when `CachedEntity` is a different
                            ' entity from `Target`.
                            If Not recovering Then GoTo L249
                            state = 219
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 291
                            Squad = 0
                            nextState = 259
                            GoTo L0
                        Case 61
                            ' This uses the same native hash as states 416, 434, 302 and 242, each
                            ' with its own integer. The chain runs 416, 434, 242, 61, 302, then 50
                            ' in that order.
                            NativeInvoker.Call(CType(1807067481085428835UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), NativeArgs.PedOp), ArgValues.FromInt(174, ArgValues.IntOp), ArgValues.FromInt(1, ArgValues.IntOp)}, NativeInvoker.CallOp)
                            state = 302
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 390
                            ' A ragdolled target has `aimPos` cleared in 274 and blocking started
                            ' in 346. Otherwise L153 checks whether the NPC is already blocking.
                            If Not targetRagdoll Then GoTo L153
                            state = 274
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 283
                            GoTo L41
                        Case 377
                            GoTo L149
                        Case 236
                            GoTo L9
                        Case 46
                            GoTo L44
                        Case 124
                            ' If `CanContinue` refuses, state 66 runs instead and writes the
                            ' victim's position into `BasePosition2`. The retreat branch is
                            ' skipped on that pass.
                            retreating = _isRetreating
                            state = 66
                            If Not CanContinue() Then Continue While
                            state = 310
                            Continue While
                        Case 318
                            ' The context's action is stopped after state 189 sets `IsDisabled`.
                            ' State 120 then jumps to L181 and on to the getting-up check at L137.
                            ActionInvoker.Invoke(Context, False, False, ActionInvoker.StopOp)
                            state = 120
                            Continue While
                        Case 275
                            GoTo L173
                        Case 315
                            ' Hostility is set before state 256 stamps `_flightStart`, and state
                            ' 313 then ends the tick at L143. On a later tick, state 395 sees
                            ' `_isHostile` and treats the target as ragdolled or in the air.
                            _isHostile = True
                            nextState = 256
                            GoTo L0
                        Case 12
                            GoTo L45
                        Case 3
                            GoTo L46
                        Case 142
                            ' The marker is reset before the zero-length frame wait in 35 and the
                            ' 10-unit lift in 207.
                            EntityMarker.Reset(Context, EntityMarker.ResetOp)
                            state = 35
                            Continue While
                        Case 380
                            GoTo L47
                        Case 13
                            ' A set `Position` is rebuilt around the target at L200. An unset one
                            ' goes through 199 to L88 and the victim existence check.
                            If positionSet Then GoTo L200
                            state = 199
                            Continue While
                        Case 237
                            ' While recovering, L225 forces `burstChanged` false, so `_burstCount`
                            ' is left as it is. Otherwise state 106 compares `_burstCount` with
                            ' `_attackDelay`.
                            If recovering Then GoTo L225
                            state = 106
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 338
                            ' When the victim is present, L66 reads its velocity for the speed
                            ' test. Without a victim, state 220 goes to L114 and only recomputes
                            ' the flee window from `_airTime`.
                            If targetPresent Then GoTo L66
                            state = 220
                            Continue While
                        Case 378
                            GoTo L48
                        Case 15
                            GoTo L49
                        Case 190
                            GoTo L53
                        Case 419
                            ' `targetMissing2` is true only when the context is not active and the
                            ' victim exists (state 405). In that case state 66 records the
                            ' victim's position in `BasePosition2`. Every other case goes to L71.
                            If Not targetMissing2 Then GoTo L71
                            state = 66
                            Continue While
                        Case 69
                            DirectCast(Context, PedContext).Rotation.X = 0F
                            state = 65
                            Continue While
                        Case 79
                            ' The freeze flag on the context is cleared, and `nextState` 229 then
                            ' ends the tick at L143. This is reached after the ragdoll call in
                            ' 174, or from 371 when `CanContinue` refuses.
                            AnimationControl.SetFlag(Context, False, AnimationControl.FreezeOp)
                            nextState = 229
                            GoTo L0
                        Case 114
                            GoTo L54
                        Case 281
                            GoTo L68
                        Case 70
                            ' Makes the target invincible. This comes right after the head-bone
                            ' animation is stopped in state 192.
                            AnimationControl.SetFlag(DirectCast(Context, PedContext).Target, True, AnimationControl.InvincibleOp)
                            state = 345
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 358
                            GoTo L56
                        Case 316
                            ' `ClearOp` runs only when the cached entity exists (state 370). Both
                            ' outcomes of `GetState` lead to state 1.
                            ActionInvoker.Invoke(Context, False, False, ActionInvoker.ClearOp)
                            state = 1
                            If GetState() Is Nothing Then Continue While
                            state = 1
                            Continue While
                        Case 362
                            ' `aimPos` takes the victim's current position. State 68 then zeroes
                            ' `Position`, and 238 goes to L105 for the ragdoll and death tests.
                            aimPos = EntityPosition.Get(victim, EntityPosition.PositionOp)
                            state = 68
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 200
                            ' More than 2000 ms after `_flightStart`, the dead flag is cleared at
                            ' L147.
                            flightExpired = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) > 2000.0
                            state = 153
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 172
                            ' Reached from state 85 when the context is not active. The action is
                            ' stopped with `True` as the second argument. State 280 then leads to
                            ' L151 and the same upward velocity change that an active context gets
                            ' directly at L152.
                            ActionInvoker.Invoke(Context, True, False, ActionInvoker.StopOp)
                            state = 280
                            Continue While
                        Case 373
                            ' A missing victim is replaced by the crowd's `Candidate` at L168.
                            ' Otherwise state 333 zeroes `aimPos` at L15 before the stunned check.
                            If targetMissing Then GoTo L168
                            state = 333
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 214
                            GoTo L60
                        Case 158
                            GoTo L57
                        Case 339
                            GoTo L59
                        Case 375
                            ' Restamping here starts a new block hold, and state 307 ends the tick
                            ' right after at L143.
                            _blockStart = Clock.GetNow(Clock.NowOp)
                            state = 307
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 195
                            ' When aiming is idle, L185 reads the getting-up state. Otherwise
                            ' state 127 jumps to the finish call at L11, or state 86 reads
                            ' `IsActive2` when `CanContinue` refuses.
                            If aimIdle Then GoTo L185
                            state = 127
                            If CanContinue() Then Continue While
                            state = 86
                            Continue While
                        Case 418
                            stamp = Clock.GetNow(Clock.NowOp)
                            elapsed = TimeMath.Subtract(stamp, _kickEnd, TimeMath.SubtractOp)
                            ' The alert lasts 10000 ms after `_kickEnd`. It is recomputed on every
                            ' pass through here, so it lapses without any other state clearing it.
                            _isAlerted = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) < 10000.0
                            state = 198
                            Continue While
                        Case 250
                            ' The stored `Ammo` is written back to the target when state 170 found
                            ' a reset due. The native call in 89, the head-animation stop in 422
                            ' and L157 then follow in that order.
                            HotkeyBinder.SetAmmo(DirectCast(Context, PedContext).Target, Ammo, HotkeyBinder.SetAmmoOp)
                            state = 89
                            Continue While
                        Case 325
                            ' The direction runs from the target toward `aimPos`. State 202 then
                            ' zeroes its Z, so after flattening it has length below 1 whenever the
                            ' two differ in height.
                            direction = VectorMath.Transform(VectorOps.Combine(aimPos, EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp), VectorOps.SubtractOp), VectorMath.NormalizeOp)
                            state = 202
                            Continue While
                        Case 54
                            GoTo L61
                        Case 157
                            GoTo L62
                        Case 222
                            GoTo L64
                        Case 162
                            GoTo L65
                        Case 262
                            ' Before `Config.Tier` is reached, state 164 goes to L5 and ends with
                            ' the finish call at L11.
                            If reloadDone Then GoTo L3
                            state = 164
                            Continue While
                        Case 331
                            GoTo L130
                        Case 429
                            GoTo L66
                        Case 197
                            ' Off a scan tick, the pass goes straight to the finish call at L11.
                            ' On a scan tick, state 266 tests `Destination`.
                            If Not scanTick2 Then GoTo L11
                            state = 266
                            Continue While
                        Case 53
                            GoTo L67
                        Case 4
                            GoTo L69
                        Case 165
                            GoTo L70
                        Case 359
                            ' When alerted with a set `Destination`, a reset is needed only if the
                            ' victim is not the player's character. A non-alerted NPC gets
                            ' `needsReset` true through L237 whatever the victim is.
                            resetResult2 = Not EntityComparer.AreSame(victim, ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerOp), ModelLookup.CharacterOp), EntityComparer.SameOp)
                            GoTo L238
                        Case 430
                            ' A gap over 2 units (for example 2.5) stamps the time and checks how
                            ' long the target has been grounded. At 2.0 or less the tick goes to
                            ' state 409 instead.
                            gapExceeded = distanceGap > 2.0
                            nextState = 126
                            GoTo L0
                        Case 6
                            ' Negated so that state 33 can branch on the inactive case. The value
                            ' comes from `isActive`, set at L30 on this pass or an earlier one.
                            notActive4 = Not isActive
                            state = 33
                            Continue While
                        Case 123
                            GoTo L217
                        Case 98
                            ' Reached from L58 right after `stamp`, so `elapsed` is how long the
                            ' block has been held.
                            elapsed = TimeMath.Subtract(stamp, _blockStart, TimeMath.SubtractOp)
                            state = 26
                            Continue While
                        Case 354
                            GoTo L72
                        Case 303
                            GoTo L73
                        Case 246
                            stamp = Clock.GetNow(Clock.NowOp)
                            state = 100
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 397
                            GoTo L74
                        Case 423
                            ' A non-negative ammo key means no reset is needed. Only a negative
                            ' key combined with a stored `Ammo` over 500 writes the stored value
                            ' back in state 250.
                            If EntityKeys.Get(DirectCast(Context, PedContext).Target, EntityKeys.AmmoKey) >= 0 Then GoTo L207
                            state = 151
                            Continue While
                        Case 286
                            ' A target that is ragdolled or in the air goes to L176, which clears
                            ' `_isHostile` and toggles collision. Otherwise state 224 leaves the
                            ' `Select` and reads whether the cached entity exists.
                            If isRagdollOrAir Then GoTo L176
                            state = 224
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 343
                            ' `Drift` is rebuilt from `Offset2` before its X is zeroed in state
                            ' 69. The reverse order would undo the zeroing.
                            DirectCast(Context, PedContext).Rotation = NativeLerp.Compute(DirectCast(Context, PedContext).Offset2, 0.0, NativeLerp.ComputeOp)
                            state = 69
                            Continue While
                        Case 141
                            ' A running target goes to L77 and the `IsActive2` test. Otherwise
                            ' state 356 reaches L255, where `hasSpecial` becomes false.
                            If ActionRunner.IsRunning(DirectCast(Context, PedContext).Target, ActionRunner.IsRunningOp) Then GoTo L77
                            state = 356
                            Continue While
                        Case 117
                            GoTo L76
                        Case 422
                            ' The head animation is stopped after the native call in 89. State 157
                            ' then jumps to L62, which copies the current ammo key into `Ammo`.
                            AnimationPlayer2.Stop(BoneLookup.Get(DirectCast(Context, PedContext).Target, BoneLookup.HeadOp), AnimationPlayer2.StopOp)
                            state = 157
                            Continue While
                        Case 436
                            ' Collision on the target is switched off and then back on in state 21
                            ' during the same pass. Keep the two states together.
                            AnimationControl.SetFlag(DirectCast(Context, PedContext).Target, False, AnimationControl.CollisionOp)
                            state = 21
                            Continue While
                        Case 189
                            ' Disabling comes before the stop action in state 318. The getting-up
                            ' check at L137 follows.
                            DirectCast(Context, PedContext).IsDisabled = True
                            state = 318
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 306
                            ' Stamped after the upward velocity change at L152. State 314 then
                            ' goes to L197 to test whether `aimPos` is unset.
                            DirectCast(Context, PedContext).LastGearChangeTime = Clock.GetNow(Clock.NowOp)
                            state = 314
                            Continue While
                        Case 268
                            GoTo L77
                        Case 245
                            ' `shouldStop` is true when an attack delay is pending (L235) or when
                            ' `IsActive2` is false (258). In that case L194 and 363 clear
                            ' `_cameraOffset` and `Heading`. Both branches reach the scan-tick
                            ' test at L120.
                            If shouldStop Then GoTo L194
                            state = 138
                            Continue While
                        Case 335
                            ' A fleeing NPC skips the height recheck and reads `isActive` at L30.
                            ' A non-fleeing one goes to 128, which recomputes `_isFleeing` from
                            ' the height difference.
                            If Not notFleeing Then GoTo L30
                            state = 128
                            Continue While
                        Case 164
                            GoTo L5
                        Case 328
                            ' `LastEntity` is set to the player's character only on this path,
                            ' which requires `_isActive`. L149 later compares `LastEntity` with
                            ' the player's character.
                            LastEntity = ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerOp), ModelLookup.CharacterOp)
                            state = 173
                            Continue While
                        Case 410
                            ' When `LastEntity` is the player's character, L64 sets `_isActive`.
                            ' Otherwise `nextState` 104 goes to L164 and the brace test, which L64
                            ' also reaches through 167.
                            If lastIsPlayer Then GoTo L64
                            nextState = 104
                            GoTo L0
                        Case 313
                            GoTo L143
                        Case 92
                            ' More than 5000 ms since `LastUpdate` marks the NPC retreating at
                            ' L160.
                            updateExpired = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) > 5000.0
                            state = 201
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 118
                            GoTo L78
                        Case 207
                            ' Moves the target 10 units straight up from its current position
                            ' after a zero-length frame wait in state 35.
                            EntityForceUtil.SetPosition(DirectCast(DirectCast(Context, PedContext).Target, GTA.Entity), VectorOps.Combine(EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp), FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpOp), 10.0F, FloatMath.MultiplyOp), VectorOps.AddOp), False, EntityForceUtil.SetPositionOp)
                            nextState = 86
                            GoTo L0
                        Case 386
                            ' Arrival means closer than 1 unit. A reached destination is cleared
                            ' back to zero in state 261, which marks it unset again.
                            reachedResult = VectorDistance.Distance(pos, Destination, VectorDistance.DistanceOp) < 1.0F
                            GoTo L220
                        Case 273
                            GoTo L80
                        Case 435
                            If Not targetExists Then GoTo L127
                            state = 349
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 240
                            GoTo L81
                        Case 154
                            GoTo L143
                        Case 78
                            ' Over 20 units of gap sends the tick through state 156, which
                            ' restamps `_airTime` and so restarts the 5000 ms flee window at L114.
                            gapLarge = distanceGap > 20.0
                            state = 271
                            If Not CanContinue() Then Continue While
                            state = 415
                            Continue While
                        Case 229
                            GoTo L143
                        Case 187
                            GoTo L82
                        Case 439
                            GoTo L89
                        Case 224
                            Exit Select
                        Case 177
                            ' An unchanged ammo key goes to L42 and the target death test. A
                            ' changed key goes to 423, which decides whether the stored value is
                            ' written back.
                            If Not ammoChanged Then GoTo L42
                            state = 423
                            Continue While
                        Case 329
                            Score = 0
                            state = 387
                            Continue While
                        Case 284
                            ' This is the base reach for a victim that is neither `Source` nor in
                            ' `NearbyPeds`. L123 adds `ComboCount` to it afterward.
                            reach = 15.0
                            state = 243
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 218
                            GoTo L83
                        Case 259
                            GoTo L84
                        Case 381
                            GoTo L86
                        Case 308
                            ' Worked example: `aimPos` at (0,0,0), `direction` (1,0,0),
                            ' `ComboCount` 2, `lift` 0 and `reach` 15+2 = 17. The result is
                            ' (-17,0,2) plus `side` times 4. Each combo step raises the point by 1
                            ' and moves it 2 units further along `side`.
                            aimPoint = VectorOps.Combine(VectorOps.Combine(VectorOps.Combine(VectorOps.Combine(aimPos, FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpOp), ComboCount, FloatMath.MultiplyOp), VectorOps.AddOp), FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpOp), CSng(lift), FloatMath.MultiplyOp), VectorOps.AddOp), FloatMath.Multiply(direction, CSng(reach), FloatMath.MultiplyOp), VectorOps.SubtractOp), FloatMath.Multiply(FloatMath.Multiply(side, ComboCount, FloatMath.MultiplyOp), 2.0F, FloatMath.MultiplyOp), VectorOps.AddOp)
                            state = 116
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 97
                            GoTo L87
                        Case 9
                            ' When the target is within 20 flat units of `aimPos`, L162 brings
                            ' `aimPoint` to the height of `aimPos`. Otherwise state 271 goes to
                            ' L79 to measure the gap.
                            If closeToAim Then GoTo L162
                            state = 271
                            Continue While
                        Case 387
                            ' `_isDead` marks the flight sequence. On a later pass L111 reads it
                            ' back as `wasDead`, and the 2000 ms window from `_flightStart`
                            ' decides when L147 clears it.
                            _isDead = True
                            state = 315
                            Continue While
                        Case 194
                            GoTo L90
                        Case 267
                            GoTo L20
                        Case 312
                            ' A target that is getting up reads `IsActive2` in 146, which picks
                            ' how the upward push starts. A target that is not getting up goes to
                            ' L198 and the reach setup.
                            If Not gettingUp Then GoTo L198
                            state = 146
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 56
                            GoTo L7
                        Case 59
                            ' Clearing the block adds one to `Score` in 352, before the score test
                            ' in 14.
                            _isBlocking = False
                            state = 352
                            Continue While
                        Case 132
                            GoTo L91
                        Case 90
                            GoTo L93
                        Case 277
                            ' A missing victim skips the `NearbyPeds` test and goes to L123 with
                            ' whatever reach it already has. An existing victim is checked against
                            ' `NearbyPeds` in 230.
                            If Not targetExists2 Then GoTo L123
                            state = 230
                            Continue While
                        Case 350
                            GoTo L95
                        Case 258
                            ' Reached only when no attack delay is pending, so `shouldStop` then
                            ' depends on `IsActive2` alone.
                            stopResult = Not DirectCast(Context, PedContext).IsActive2
                            GoTo L236
                        Case 323
                            GoTo L40
                        Case 7
                            GoTo L94
                        Case 289
                            ' A target that is not getting up sets `Aim` to 1 at L101, and state
                            ' 11 starts the script. A target getting up goes through 56 to the
                            ' finish call at L11.
                            If notGettingUp Then GoTo L101
                            state = 56
                            Continue While
                        Case 385
                            GoTo L96
                        Case 145
                            GoTo L97
                        Case 220
                            GoTo L114
                        Case 342
                            ' Tests for touch, within 0.15, between target and victim. This runs
                            ' only when the victim is within `Range` of the target.
                            contactResult = ContactCheck.IsTouching(DirectCast(DirectCast(Context, PedContext).Target, GTA.Entity), victim, 0.15, ContactCheck.TouchOp)
                            GoTo L248
                        Case 411
                            ' A fast victim restamps `_airTime`, so the 5000 ms flee window at
                            ' L114 restarts from now.
                            _airTime = Clock.GetNow(Clock.NowOp)
                            state = 426
                            Continue While
                        Case 437
                            GoTo L98
                        Case 134
                            GoTo L43
                        Case 24
                            ' A block still inside `holdTime` goes to L110 and the impact test. An
                            ' expired block restamps `_blockStart` in 375 and ends the tick.
                            If Not blockExpired Then GoTo L110
                            state = 375
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 257
                            ' A ready script goes to L6 and the finish call. A script that is not
                            ' ready goes to 88 for the reach choice, or to 119 to count one reload
                            ' frame when `GetState` returns `Nothing`.
                            If Not notReady Then GoTo L6
                            state = 88
                            If GetState() IsNot Nothing Then Continue While
                            state = 119
                            Continue While
                        Case 38
                            If pedDead Then GoTo L161
                            state = 295
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 341
                            GoTo L99
                        Case 336
                            ' `side` is `direction` turned 90 degrees in heading, so it lies flat
                            ' and perpendicular to the horizontal approach line.
                            side = GeometryHelper.DirectionFromHeading(DirectionMath.ToHeading(direction, DirectionMath.HeadingOp) + 90.0, GeometryHelper.DirectionOp)
                            state = 87
                            Continue While
                        Case 47
                            ' At this point `pos` holds the victim's velocity, not its position. A
                            ' speed over 8 units marks the target fast and restamps `_airTime`.
                            targetFast = VectorDistance2.Length(pos, VectorDistance2.LengthOp) > 8.0F
                            state = 163
                            Continue While
                        Case 11
                            ' `StartOp` runs only on this path, after `Aim` is set to 1. The paths
                            ' that reach L11 call `FinishOp` instead. State 141 then tests whether
                            ' the target is running.
                            ScriptInvoker.Run(Me, ScriptInvoker.StartOp)
                            state = 141
                            Continue While
                        Case 17
                            GoTo L233
                        Case 85
                            ' An active context goes straight to L152 for the upward push. An
                            ' inactive one first stops its action in 172.
                            If Not notActive3 Then GoTo L152
                            state = 172
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 304
                            ' When the prop exists, the tick ends at L82. Without a prop, state
                            ' 408 goes to L111 and reads `_isDead`.
                            If propExists Then GoTo L82
                            state = 408
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 37
                            ' The height comes from the ground found 100 units above `Position`,
                            ' plus 50. Ground at Z 20 gives `Position.Z` = 70.
                            Position.Z = VectorOps.Combine(VectorMath.Transform(VectorOps.Combine(Position, FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpOp), 100.0F, FloatMath.MultiplyOp), VectorOps.AddOp), VectorMath.GroundOp), FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpOp), 50.0F, FloatMath.MultiplyOp), VectorOps.AddOp).Z
                            nextState = 97
                            GoTo L0
                        Case 398
                            GoTo L75
                        Case 392
                            GoTo L101
                        Case 106
                            ' `burstChanged` is true whenever the two values differ. State 58 then
                            ' copies `_attackDelay` into `_burstCount` at L97, so the next tick
                            ' sees them equal.
                            burstResult = Not (_burstCount = _attackDelay)
                            GoTo L226
                        Case 5
                            ' In state 322, an inactive context first stops its action at L132.
                            ' Both branches then build `Destination` at L190.
                            notActive = Not DirectCast(Context, PedContext).IsActive2
                            state = 322
                            Continue While
                        Case 285
                            GoTo L184
                        Case 41
                            ' `isDone` holds the context's `IsSpawning` flag, so a spawning
                            ' context ends the tick at once through 40 and L45.
                            isDone = DirectCast(Context, PedContext).IsSpawning
                            state = 40
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 144
                            GoTo L102
                        Case 295
                            GoTo L86
                        Case 322
                            If notActive Then GoTo L132
                            state = 205
                            Continue While
                        Case 99
                            GoTo L104
                        Case 135
                            GoTo L106
                        Case 199
                            GoTo L88
                        Case 330
                            ' Gravity is turned off on the target before the 1.5-unit `aimPoint`
                            ' is built in state 74.
                            AnimationControl.SetFlag(DirectCast(Context, PedContext).Target, False, AnimationControl.GravityOp)
                            state = 74
                            Continue While
                        Case 188
                            ' A valid target goes to L196 and the prop test. An invalid one goes
                            ' through `nextState` 70, which makes the target invincible.
                            If Not isInvalid Then GoTo L196
                            nextState = 70
                            GoTo L0
                        Case 307
                            GoTo L143
                        Case 137
                            ' In range, L182 leads to the getting-up check at L137. Out of range,
                            ' state 189 disables the context first.
                            If Not outOfRange Then GoTo L182
                            state = 189
                            Continue While
                        Case 203
                            GoTo L108
                        Case 156
                            _airTime = Clock.GetNow(Clock.NowOp)
                            state = 369
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 211
                            ' An inactive context resets the seen clock here instead of testing
                            ' it. `GetState` then chooses the frame wait in 35, or the getting-up
                            ' check at L20 through 161.
                            LastSeen = Clock.GetNow(Clock.NowOp)
                            state = 35
                            If GetState() IsNot Nothing Then Continue While
                            state = 161
                            Continue While
                        Case 119
                            ' One step per pass. State 31 compares the count against `Config.Tier`
                            ' right after.
                            _reloadFrames += 1
                            nextState = 31
                            GoTo L0
                        Case 391
                            ' Read right after L160 sets `_isRetreating`. An active context sets
                            ' the target's state in 244 before the crowd is notified, and an
                            ' inactive one goes straight to L172.
                            activeNow = DirectCast(Context, PedContext).IsActive2
                            state = 109
                            Continue While
                        Case 251
                            GoTo L110
                        Case 414
                            GoTo L111
                        Case 216
                            GoTo L227
                        Case 426
                            GoTo L112
                        Case 182
                            GoTo L115
                        Case 261
                            ' Clearing `Destination` makes L60 and state 266 treat it as unset
                            ' afterward. State 108 then reaches L139 and the victim test.
                            Destination = VectorFactory.Create(VectorFactory.ZeroOp)
                            state = 108
                            Continue While
                        Case 265
                            _dodgeStart = Clock.GetNow(Clock.NowOp)
                            state = 339
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 402
                            GoTo L116
                        Case 34
                            If Not blocking Then GoTo L107
                            state = 59
                            Continue While
                        Case 87
                            speed = 0.0
                            state = 308
                            Continue While
                        Case 102
                            GoTo L209
                        Case 241
                            GoTo L118
                        Case 271
                            GoTo L79
                        Case 356
                            GoTo L255
                        Case 254
                            GoTo L119
                        Case 243
                            GoTo L121
                        Case 72
                            ' Both branches snap the target upward at L103. An inactive context
                            ' first stops its action with `True` in 82, and 144 rejoins at L102.
                            If Not notActive2 Then GoTo L103
                            state = 82
                            Continue While
                        Case 287
                            ' Reached after state 183 zeroes `lift`, so on this path `lift` adds
                            ' no height to `aimPoint` in 308.
                            targetExists2 = EntityChecks.Exists(victim, EntityChecks.ExistsOp)
                            state = 277
                            Continue While
                        Case 219
                            squadResult = Not EntityComparer.AreSame(DirectCast(DirectCast(Context, PedContext).CachedEntity, GTA.Entity), DirectCast(Target, GTA.Entity), EntityComparer.SameOp)
                            GoTo L250
                        Case 395
                            ' A hostile NPC goes through 270 to L203 and counts the target as
                            ' ragdolled or in the air without querying the target. A non-hostile
                            ' NPC tests the target at L118.
                            If Not _isHostile Then GoTo L118
                            state = 270
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 68
                            Position = VectorFactory.Create(VectorFactory.ZeroOp)
                            state = 238
                            Continue While
                        Case 19
                            GoTo L124
                        Case 185
                            GoTo L253
                        Case 63
                            GoTo L201
                        Case 16
                            ' Off a scan tick, the crowd is notified directly at L175. On a scan
                            ' tick, state 62 reads the target's position for the origin-distance
                            ' test in 297.
                            If Not onScanTick Then GoTo L175
                            state = 62
                            Continue While
                        Case 25
                            GoTo L109
                        Case 26
                            ' The block is held for `holdTime` milliseconds from `_blockStart`.
                            ' That is 2500 when the victim is the player's character and 4500
                            ' otherwise, set in states 432 and L100.
                            blockExpired = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) > holdTime
                            state = 24
                            Continue While
                        Case 8
                            ' A busy script marks the NPC fleeing at L154. Otherwise state 23
                            ' reaches L55, which tests the current `_isFleeing`.
                            If busy2 Then GoTo L154
                            state = 23
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 93
                            ' An active context goes to L90 and the busy-or-delay test. Otherwise
                            ' `GetState` picks 129, which goes to L169 and reads `noDelay`, or 39,
                            ' which goes to L117 and the readiness test.
                            If active3 Then GoTo L90
                            state = 129
                            If GetState() Is Nothing Then Continue While
                            state = 39
                            Continue While
                        Case 160
                            GoTo L231
                        Case 180
                            GoTo L199
                        Case 110
                            GoTo L10
                        Case 89
                            NativeInvoker.Call(CType(10199190270953494990UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), NativeArgs.PedOp)}, NativeInvoker.CallOp)
                            state = 422
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 412
                            ' Reached from L177 after `stamp`, and only when `_isDead` was set.
                            ' `elapsed` is therefore the time since `_flightStart`.
                            elapsed = TimeMath.Subtract(stamp, _flightStart, TimeMath.SubtractOp)
                            state = 200
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 403
                            GoTo L125
                        Case 233
                            ' `pedObj` and `targetPed` both refer to the target. The cast gives
                            ' the typed reference that the velocity read takes.
                            pedObj = DirectCast(Context, PedContext).Target
                            targetPed = DirectCast(pedObj, GTA.Ped)
                            ' The new velocity is the current velocity plus the full offset to
                            ' `aimPos`. For example, (1,0,0) plus (3,4,0) gives (4,4,0), so a
                            ' farther `aimPos` pushes harder.
                            EntityActions.Apply(pedObj, VectorOps.Combine(EntityPosition.Get(targetPed, EntityPosition.VelocityOp), VectorOps.Combine(aimPos, EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp), VectorOps.SubtractOp), VectorOps.AddOp), EntityActions.VelocityOp)
                            state = 15
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 282
                            GoTo L128
                        Case 128
                            ' The target counts as fleeing when its height differs from `aimPos`
                            ' by more than 1 unit in either direction. For example, Z 12.5 against
                            ' 11.0 gives 1.5, which counts.
                            _isFleeing = MathUtil3.Abs(EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp).Z - aimPos.Z, MathUtil3.AbsOp) > 1.0F
                            state = 52
                            Continue While
                        Case 327
                            ' With a delay pending, L52 goes on to the fleeing branch. Without
                            ' one, `CanContinue` chooses state 430, the gap test, or 329, which
                            ' resets `Score` and starts the flight sequence.
                            If Not noDelay Then GoTo L52
                            state = 329
                            If Not CanContinue() Then Continue While
                            state = 430
                            Continue While
                        Case 116
                            ' `FlatDistanceOp` ignores height, so a target 30 units above `aimPos`
                            ' but 10 units across still counts as close.
                            closeToAim = VectorDistance.Distance(aimPos, EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp), VectorDistance.FlatDistanceOp) < 20.0F
                            state = 9
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 272
                            GoTo L129
                        Case 269
                            GoTo L130
                        Case 210
                            GoTo L131
                        Case 202
                            direction.Z = 0F
                            state = 336
                            Continue While
                        Case 155
                            ' A fleeing NPC goes to L29 and reads `isActive`. A non-fleeing one
                            ' casts the downward ray in 43, and state 344 can set `_isFleeing`
                            ' from the result.
                            If Not notFleeing2 Then GoTo L29
                            state = 43
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 86
                            ' Reached after the lift in 207 or from 195. State 72 uses this to
                            ' decide whether the action is stopped before the snap at L103.
                            notActive2 = Not DirectCast(Context, PedContext).IsActive2
                            state = 72
                            Continue While
                        Case 311
                            GoTo L132
                        Case 65
                            ' `Momentum` is zeroed before `ResetTime` is stamped, and `stamp` is
                            ' then taken again in state 246 for the dodge-window check.
                            DirectCast(Context, PedContext).Velocity = VectorFactory.Create(VectorFactory.ZeroOp)
                            state = 300
                            Continue While
                        Case 125
                            ' When the copy of `isActive` is true, L150 stamps `_recoverTime` and
                            ' re-enables attacking. When it is false, L130 reads `_canAttack`,
                            ' which may then be disabled.
                            If activeCopy Then GoTo L150
                            state = 331
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 127
                            GoTo L8
                        Case 405
                            ' Reached from state 81 only when `isActive` is false, so
                            ' `targetMissing2` then reflects whether the victim exists.
                            missingResult = EntityChecks.Exists(victim, EntityChecks.ExistsOp)
                            GoTo L246
                        Case 334
                            ' When `_isDead` was set, L177 checks the flight window. Otherwise the
                            ' pass goes to L61 and the scan flag, or to 8 and the busy test when
                            ' `CanContinue` refuses.
                            If wasDead Then GoTo L177
                            state = 45
                            If CanContinue() Then Continue While
                            state = 8
                            Continue While
                        Case 294
                            GoTo L65
                        Case 21
                            AnimationControl.SetFlag(DirectCast(Context, PedContext).Target, True, AnimationControl.CollisionOp)
                            state = 192
                            Continue While
                        Case 293
                            GoTo L133
                        Case 36
                            GoTo L134
                        Case 170
                            ' When no reset is due, L63 copies the current ammo key into `Ammo`.
                            ' Otherwise state 250 writes the stored value to the target.
                            If Not ammoNeedsReset Then GoTo L63
                            state = 250
                            Continue While
                        Case 52
                            ' Read right after state 128 recomputes `_isFleeing` from the height
                            ' difference.
                            notFleeing2 = Not _isFleeing
                            state = 155
                            Continue While
                        Case 247
                            GoTo L135
                        Case 264
                            ' A target that is not ragdolled gets a velocity lead in `_aimPoint`
                            ' at L131. A ragdolled one goes through 427 to L40 and the recovery
                            ' timing.
                            If notRagdoll Then GoTo L131
                            state = 427
                            Continue While
                        Case 146
                            ' Read only when the target is getting up (312). State 85 uses it to
                            ' decide whether the action is stopped before the upward push.
                            notActive3 = Not DirectCast(Context, PedContext).IsActive2
                            nextState = 85
                            GoTo L0
                        Case 235
                            ' An unset `aimPos` gets the short reach at L98 and continues. A set
                            ' one goes through 424 to L142 and ends the tick.
                            If aimUnset Then GoTo L98
                            state = 424
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 193
                            GoTo L138
                        Case 353
                            GoTo L141
                        Case 27
                            GoTo L144
                        Case 213
                            ' Either way the pass reaches the native call at L187 and the chain
                            ' that starts at 416. An active NPC first sets `LastEntity` to the
                            ' player's character in 328.
                            If Not activeFlag Then GoTo L187
                            state = 328
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 131
                            ' Reached after state 366 clears `_canAttack`, so the velocity lead at
                            ' L131 is built only after attacking is disabled.
                            notRagdoll = Not PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.RagdollOp)
                            state = 264
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 215
                            ' Reached from state 278 only when `CanContinue` allows. That happens
                            ' after the first prompt has been shown for a dead target, and the
                            ' tick ends with this exception instead of returning.
                            Throw New Exception(HashLookup.GetText(21026, HashLookup.DecodeOp))
                        Case 77
                            GoTo L147
                        Case 101
                            GoTo L148
                        Case 376
                            ' Here `pos` holds the victim's velocity from state 48. `CanContinue`
                            ' then picks 42, which goes to L33 and the `Position` test, or 27,
                            ' which goes to L144.
                            speed = VectorDistance2.Length(pos, VectorDistance2.LengthOp)
                            state = 27
                            If Not CanContinue() Then Continue While
                            state = 42
                            Continue While
                        Case 256
                            ' This stamp starts the window that state 200 compares against 2000
                            ' ms.
                            _flightStart = Clock.GetNow(Clock.NowOp)
                            state = 313
                            Continue While
                        Case 23
                            GoTo L55
                        Case 208
                            GoTo L150
                        Case 434
                            NativeInvoker.Call(CType(1807067481085428835UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), NativeArgs.PedOp), ArgValues.FromInt(208, ArgValues.IntOp), ArgValues.FromInt(1, ArgValues.IntOp)}, NativeInvoker.CallOp)
                            state = 242
                            Continue While
                        Case 396
                            ' A far target starts the prop's rotation around the cached entity at
                            ' L180. Otherwise `nextState` 212 goes to L23 and the prop test.
                            If isFarAway Then GoTo L180
                            nextState = 212
                            GoTo L0
                        Case 66
                            ' Records where the victim is. State 165 then goes to L70 and L71,
                            ' which check the victim again before the range is measured.
                            DirectCast(Context, PedContext).BasePosition2 = EntityPosition.Get(victim, EntityPosition.PositionOp)
                            state = 165
                            Continue While
                        Case 346
                            ' The block flag is set only after state 274 clears `aimPos`. State
                            ' 149 then goes to L100, which sets `holdTime`.
                            _isBlocking = True
                            state = 149
                            Continue While
                        Case 280
                            GoTo L151
                        Case 365
                            ' Only an existing cached entity reaches the distance test at L83.
                            If EntityChecks.Exists(DirectCast(DirectCast(Context, PedContext).CachedEntity, GTA.Entity), EntityChecks.ExistsOp) Then GoTo L83
                            state = 63
                            Continue While
                        Case 111
                            ' The marker is reset before `nextState` 288 leaves the `Select` for
                            ' the cached-entity check.
                            EntityMarker.Reset(Context, EntityMarker.ResetOp)
                            nextState = 288
                            GoTo L0
                        Case 29
                            GoTo L153
                        Case 370
                            ' Without a cached entity, the tick ends at L25. With one, state 316
                            ' clears the context's action before the flags are reset.
                            If Not cachedExists Then GoTo L25
                            state = 316
                            Continue While
                        Case 28
                            GoTo L154
                        Case 406
                            GoTo L241
                        Case 319
                            ' A target getting up has `_lastHitTime` stamped at L170 and continues
                            ' to the delay test at L18. Otherwise state 55 reaches the same test
                            ' at L19 without the stamp.
                            If gettingUp2 Then GoTo L170
                            state = 55
                            Continue While
                        Case 81
                            ' An active context gets `targetMissing2` false at L245. An inactive
                            ' one checks in 405 whether the victim exists.
                            If isActive Then GoTo L245
                            state = 405
                            Continue While
                        Case 148
                            ' For a living target, L146 compares `Source` with the player's
                            ' character. A dead target shows the first prompt in 278.
                            If Not isPedDead Then GoTo L146
                            state = 278
                            Continue While
                        Case 204
                            GoTo L155
                        Case 67
                            GoTo L157
                        Case 55
                            GoTo L19
                        Case 14
                            ' `Score` over 5 means the sixth increment from state 352 triggers it.
                            ' State 329 then resets it to 0 and starts the flight sequence at 387,
                            ' 315 and 256.
                            scoreHigh = Score > 5
                            state = 30
                            If CanContinue() Then Continue While
                            state = 21
                            Continue While
                        Case 147
                            GoTo L158
                        Case 340
                            GoTo L159
                        Case 337
                            ' `_attackStart` is stamped only when `GetState` returns `Nothing`
                            ' after the height of `_aimPoint` is zeroed. The other branch turns
                            ' off the target's gravity in 330 instead.
                            _attackStart = Clock.GetNow(Clock.NowOp)
                            state = 22
                            Continue While
                        Case 20
                            GoTo L160
                        Case 416
                            NativeInvoker.Call(CType(1807067481085428835UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), NativeArgs.PedOp), ArgValues.FromInt(132, ArgValues.IntOp), ArgValues.FromInt(1, ArgValues.IntOp)}, NativeInvoker.CallOp)
                            state = 434
                            Continue While
                        Case 290
                            ' Reached from L40 after `stamp`, so state 364 measures the recovery
                            ' window from `_recoverTime`.
                            elapsed = TimeMath.Subtract(stamp, _recoverTime, TimeMath.SubtractOp)
                            state = 364
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 136
                            GoTo L161
                        Case 227
                            ' A set `Destination` skips to L140. An unset one rebuilds `Rotation`
                            ' from `Offset2` in 343, then zeroes its X, zeroes `Velocity` and
                            ' stamps `ResetTime`.
                            If Not destinationUnset Then GoTo L140
                            nextState = 343
                            GoTo L0
                        Case 83
                            ' The target's head looks at `aimPos` before state 233 adds the offset
                            ' to `aimPos` onto the target's velocity.
                            EntityActions.Apply(BoneLookup.Get(DirectCast(Context, PedContext).Target, BoneLookup.HeadOp), aimPos, EntityActions.LookAtOp)
                            state = 233
                            Continue While
                        Case 253
                            GoTo L162
                        Case 115
                            ' Reached from L47 after `stamp`, so state 279 compares the time since
                            ' `_groundTime` with 1000 ms.
                            elapsed = TimeMath.Subtract(stamp, _groundTime, TimeMath.SubtractOp)
                            nextState = 279
                            GoTo L0
                        Case 167
                            GoTo L163
                        Case 383
                            ' This `elapsed` feeds the `_attackDelay` test in 95. On the path from
                            ' 364, state 2 refreshes `stamp` just before.
                            elapsed = TimeMath.Subtract(stamp, _recoverTime, TimeMath.SubtractOp)
                            state = 95
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 184
                            ' With `Squad` at 0 or below, the squad is never ready, whatever the
                            ' recovery state.
                            If Squad <= 0 Then GoTo L251
                            state = 191
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 298
                            ' `Config.HitCount` is compared here as a distance in world units
                            ' between the target and the cached entity.
                            farResult = VectorDistance.Distance(pos, EntityPosition.Get(DirectCast(Context, PedContext).CachedEntity, EntityPosition.PositionOp), VectorDistance.DistanceOp) > DirectCast(DirectCast(Context, PedContext).Config, PedSettings).HitCount
                            GoTo L202
                        Case 104
                            GoTo L164
                        Case 166
                            GoTo L50
                        Case 369
                            GoTo L165
                        Case 239
                            ' A reset zeroes `Position` in 428. Without one, L145 copies
                            ' `isActive`.
                            If Not shouldReset Then GoTo L145
                            state = 428
                            Continue While
                        Case 432
                            holdTime = 2500
                            state = 158
                            Continue While
                        Case 297
                            ' Reached only on scan ticks, and it refreshes `LastUpdate` only
                            ' within 200 units of the origin point.
                            nearOrigin = VectorDistance.Distance(pos, VectorFactory.Create(VectorFactory.OriginOp), VectorDistance.DistanceOp) < 200.0F
                            nextState = 130
                            GoTo L0
                        Case 408
                            GoTo L111
                        Case 417
                            GoTo L167
                        Case 96
                            ' `notListed` comes out true only when the victim is not `Source`,
                            ' because state 230 has already ruled out `NearbyPeds`.
                            listedResult = Not EntityComparer.AreSame(DirectCast(Source, GTA.Entity), victim, EntityComparer.SameOp)
                            GoTo L222
                        Case 151
                            ammoResult = Ammo > 500
                            GoTo L208
                        Case 75
                            ' With `inactiveFilter` set, the range check at L32 runs. Otherwise
                            ' 326 goes through L183 to L137 and skips the range check.
                            If inactiveFilter Then GoTo L32
                            state = 326
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 348
                            GoTo L168
                        Case 175
                            GoTo L215
                        Case 366
                            ' Attacking is disabled before the ragdoll test in 131, which decides
                            ' whether `_aimPoint` is built.
                            _canAttack = False
                            state = 131
                            Continue While
                        Case 2
                            ' This is the reading that state 383 subtracts `_recoverTime` from for
                            ' the `_attackDelay` comparison.
                            stamp = Clock.GetNow(Clock.NowOp)
                            state = 383
                            Continue While
                        Case 40
                            If isDone Then GoTo L45
                            state = 180
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 244
                            ' With the context inactive, the second-to-last argument is `False`.
                            ' State 51 passes `True` on the active path.
                            EntityStateSetter.SetState(DirectCast(DirectCast(Context, PedContext).Target, GTA.Entity), False, True, EntityStateSetter.SetStateOp)
                            state = 234
                            Continue While
                        Case 174
                            ' The integer -666 is cast to the ragdoll type as it stands. State 79
                            ' then clears the freeze flag on the context.
                            PedRagdoll.Apply(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), 1000, 1000, CType(-666, Global.Game.Animation.TRagdollType), True, True, False, PedRagdoll.ApplyOp)
                            state = 79
                            Continue While
                        Case 181
                            ' When `canAttack` is false, the pass goes to L39 and the recovery
                            ' timing. When it is true, state 366 clears `_canAttack` first.
                            If Not canAttack Then GoTo L39
                            state = 366
                            Continue While
                        Case 73
                            GoTo L169
                        Case 302
                            NativeInvoker.Call(CType(1807067481085428835UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), NativeArgs.PedOp), ArgValues.FromInt(169, ArgValues.IntOp), ArgValues.FromInt(1, ArgValues.IntOp)}, NativeInvoker.CallOp)
                            state = 50
                            Continue While
                        Case 168
                            ' With scanning enabled, L188 compares the stored `Ammo` with the
                            ' target's key. Otherwise `GetState` chooses state 128, the
                            ' height-based flee test, or 134, which reaches L43 and the target
                            ' death test.
                            If scanEnabled Then GoTo L188
                            state = 128
                            If GetState() IsNot Nothing Then Continue While
                            state = 134
                            Continue While
                        Case 108
                            GoTo L139
                        Case 58
                            ' When nothing changed, `nextState` 25 goes to L109 and reads
                            ' `IsActive2` without touching `_burstCount`.
                            If burstChanged Then GoTo L97
                            nextState = 25
                            GoTo L0
                        Case 401
                            GoTo L233
                        Case 176
                            GoTo L170
                        Case 433
                            ' A non-alerted NPC gets `needsReset` true at L237. An alerted one
                            ' compares the victim with the player's character in 359.
                            If Not _isAlerted Then GoTo L237
                            state = 359
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 232
                            GoTo L26
                        Case 103
                            GoTo L92
                        Case 178
                            ' Refreshed only on a scan tick with the target within 200 units of
                            ' the origin. The refresh restarts the 5000 ms window that state 92
                            ' tests.
                            LastUpdate = Clock.GetNow(Clock.NowOp)
                            state = 124
                            Continue While
                        Case 234
                            GoTo L171
                        Case 62
                            ' A fresh position read for the origin test in 297.
                            pos = EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp)
                            state = 297
                            Continue While
                        Case 393
                            GoTo L176
                        Case 238
                            GoTo L105
                        Case 320
                            GoTo L177
                        Case 212
                            GoTo L23
                        Case 296
                            ' A context that is neither stunned nor falling goes through 102 to
                            ' L209, where `targetGone` is false.
                            If DirectCast(Context, PedContext).IsFalling Then GoTo L158
                            state = 102
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 260
                            GoTo L178
                        Case 48
                            ' `pos` is reused for velocity here. State 376 turns it into a speed,
                            ' so any position in `pos` is lost until it is read again.
                            pos = EntityPosition.Get(victim, EntityPosition.VelocityOp)
                            nextState = 376
                            GoTo L0
                        Case 107
                            GoTo L179
                        Case 301
                            ' The existence check comes right after the crowd supplies `Current`.
                            targetMissing = Not EntityChecks.Exists(victim, EntityChecks.ExistsOp)
                            state = 373
                            Continue While
                        Case 424
                            GoTo L142
                        Case 382
                            GoTo L180
                        Case 120
                            GoTo L181
                        Case 226
                            GoTo L184
                        Case 279
                            ' Grounded for more than 1000 ms since `_groundTime` restamps
                            ' `_groundTime` at L2. That turns gravity off on the target and
                            ' re-aims.
                            groundedLong = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) > 1000.0
                            state = 252
                            Continue While
                        Case 248
                            GoTo L185
                        Case 82
                            ActionInvoker.Invoke(Context, True, False, ActionInvoker.StopOp)
                            state = 144
                            Continue While
                        Case 138
                            GoTo L120
                        Case 173
                            GoTo L186
                        Case 425
                            ' A target blocked within the given distances gets `hasSpecial` false
                            ' at L255. Otherwise state 32 counts `SpecialAttacks` when
                            ' `CanContinue` allows.
                            If RayCaster.IsBlocked(DirectCast(DirectCast(Context, PedContext).Target, GTA.Entity), 1.0, GTA.IntersectOptions.Everything, 0.5, False, RayCaster.BlockedOp) Then GoTo L255
                            state = 32
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 205
                            GoTo L190
                        Case 186
                            GoTo L188
                        Case 388
                            GoTo L189
                        Case 274
                            ' Clearing `aimPos` while the target is ragdolled marks it unset, and
                            ' `_isBlocking` is set right after.
                            aimPos = VectorFactory.Create(VectorFactory.ZeroOp)
                            state = 346
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 389
                            GoTo L191
                        Case 198
                            GoTo L192
                        Case 192
                            ' The head animation is stopped after collision is restored.
                            ' `GetState` then chooses the invincible flag in 70 or the marker
                            ' reset in 111.
                            AnimationPlayer2.Stop(BoneLookup.Get(DirectCast(Context, PedContext).Target, BoneLookup.HeadOp), AnimationPlayer2.StopOp)
                            state = 70
                            If GetState() IsNot Nothing Then Continue While
                            state = 111
                            Continue While
                        Case 57
                            aimDistance = VectorDistance.Distance(pos, aimPoint, VectorDistance.DistanceOp)
                            pos = EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp)
                            ' `aimDistance` must be taken before `pos` is read again. It measures
                            ' from the position read at L79 to `aimPoint`, while the second
                            ' distance measures from the fresh position to `aimPos`. `distanceGap`
                            ' is the difference of the two.
                            distanceGap = LerpMath.Difference(aimDistance, VectorDistance.Distance(pos, aimPos, VectorDistance.DistanceOp), LerpMath.DifferenceOp)
                            state = 78
                            If GetState() Is Nothing Then Continue While
                            GoTo L0
                        Case 51
                            ' This is the active-path call with `True`. State 204 then passes
                            ' through L155, L156 and L174, where the crowd is notified.
                            EntityStateSetter.SetState(DirectCast(DirectCast(Context, PedContext).Target, GTA.Entity), True, True, EntityStateSetter.SetStateOp)
                            state = 204
                            Continue While
                        Case 344
                            ' With nothing under `aimPos` inside that ray, the target is marked
                            ' fleeing.
                            _isFleeing = Not HitUtil.DidHit(rayResult, HitUtil.DidHitOp)
                            nextState = 324
                            GoTo L0
                        Case 32
                            ' A count above 0 makes `hasSpecial` true at L256, and state 309 then
                            ' branches on it.
                            specialResult = CountAttacks(SpecialAttacks) > 0
                            GoTo L256
                        Case 10
                            GoTo L194
                        Case 129
                            GoTo L169
                        Case 345
                            GoTo L195
                        Case 309
                            ' The stop at L191 runs only when a special attack is counted. Both
                            ' branches reach the readiness test at L117.
                            If hasSpecial Then GoTo L191
                            state = 39
                            Continue While
                        Case 242
                            ' This is the only call in the chain that passes 0 as the last
                            ' argument instead of 1.
                            NativeInvoker.Call(CType(1807067481085428835UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), NativeArgs.PedOp), ArgValues.FromInt(118, ArgValues.IntOp), ArgValues.FromInt(0, ArgValues.IntOp)}, NativeInvoker.CallOp)
                            nextState = 61
                            GoTo L0
                        Case 252
                            If groundedLong Then GoTo L2
                            state = 398
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 121
                            If Not PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.InAirOp) Then GoTo L80
                            state = 123
                            Continue While
                        Case 326
                            GoTo L183
                        Case 50
                            ' Sets the proof flag on the target before the scan-tick test in state
                            ' 332.
                            AnimationControl.SetFlag(DirectCast(Context, PedContext).Target, True, AnimationControl.ProofOp)
                            nextState = 332
                            GoTo L0
                        Case 209
                            _aimPoint.Z = 0F
                            state = 330
                            If GetState() IsNot Nothing Then Continue While
                            state = 337
                            Continue While
                        Case 363
                            Heading = New GTA.Math.Vector3()
                            ' `_cameraOffset` and `Heading` are cleared together when `shouldStop`
                            ' holds. The scan-tick check follows.
                            state = 254
                            Continue While
                        Case 351
                            GoTo L13
                        Case 80
                            ' A victim other than the player's character keeps the 4500 ms hold
                            ' from L100 and stamps at L58. The player's character gets 2500 in 432
                            ' and reaches the same stamp through 158 and L57.
                            If Not targetIsPlayer Then GoTo L58
                            state = 432
                            Continue While
                        Case 230
                            ' A victim whose handle is already in `NearbyPeds` skips the
                            ' long-reach branch at state 284.
                            If ListContainsWith.Contains(NearbyPeds, EntityKeys.Get(victim, EntityKeys.HandleKey), ListContainsWith.ContainsOp) Then GoTo L221
                            state = 96
                            Continue While
                        Case 352
                            Score += 1
                            state = 14
                            Continue While
                        Case 360
                            GoTo L241
                        Case 367
                            GoTo L247
                        Case 49
                            ' A missing victim skips the velocity read and goes to L34 to test
                            ' `Position`. An existing victim has its velocity read in 48.
                            If Not targetExists3 Then GoTo L34
                            state = 48
                            Continue While
                        Case 201
                            If updateExpired Then GoTo L160
                            state = 275
                            Continue While
                        Case 314
                            GoTo L197
                        Case 169
                            ' Reached from L100, with `holdTime` already set to 4500.
                            targetIsPlayer = EntityComparer.AreSame(victim, ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerOp), ModelLookup.CharacterOp), EntityComparer.SameOp)
                            state = 80
                            Continue While
                        Case 394
                            ' `alertable` becomes true when `_isAlerted` is false. A missing
                            ' victim gets false at L213 instead.
                            alertResult = Not _isAlerted
                            GoTo L214
                        Case 18
                            GoTo L199
                        Case 225
                            ' Reached from state 371 for a dead player victim. `nextState` 44
                            ' leads to the stamp of `_kickEnd` at L17, after state 0 sets the
                            ' alert if it was not yet set.
                            notAlerted = Not _isAlerted
                            nextState = 44
                            GoTo L0
                        Case 109
                            If Not activeNow Then GoTo L172
                            state = 244
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 228
                            ' Only the player's character reaches this death check, so any other
                            ' victim cannot make `targetIsDead` true.
                            deadResult = ActionCheck.Check(victim, ActionCheck.DeadOp)
                            GoTo L212
                        Case 130
                            If Not nearOrigin Then GoTo L81
                            state = 178
                            Continue While
                        Case 152
                            notFleeing = Not _isFleeing
                            nextState = 335
                            GoTo L0
                        Case 255
                            ' Without `filterInactive`, the pass goes through L136 to the
                            ' getting-up check. With it, state 60 stops the action first.
                            If Not filterInactive Then GoTo L136
                            state = 60
                            If CanContinue() Then Continue While
                            GoTo L0
                        Case 163
                            ' A slow victim leaves `_airTime` unchanged, and the pass only
                            ' recomputes the flee window at L114.
                            If Not targetFast Then GoTo L113
                            state = 411
                            Continue While
                        Case 183
                            lift = 0.0
                            state = 287
                            Continue While
                        Case 415
                            ' A gap of 20 or less goes to L166, which reads whether the victim
                            ' exists. Over 20, state 156 restamps `_airTime` first.
                            If Not gapLarge Then GoTo L166
                            state = 156
                            Continue While
                        Case 374
                            ' Read right after the crowd is notified at L175. State 301 then
                            ' checks that the victim exists before anything uses it.
                            victim = DirectCast(DirectCast(DirectCast(Context, PedContext).CrowdMember, PedTracking.PedSystem.Crowds.CrowdController).Current, GTA.Entity)
                            state = 301
                            Continue While
                        Case 364
                            ' `_burstCount` is used here as a millisecond window since
                            ' `_recoverTime`. It is also set from `Config.Level` at L3 and from
                            ' `_attackDelay` at L97, so both of those values become time limits.
                            recovering = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) < _burstCount
                            state = 2
                            Continue While
                        Case 372
                            GoTo L200
                        ' Covers state 0 and any number without its own case. State 0 is entered
                        ' from state 44 when the NPC is not alerted, so this sets the alert before
                        ' L16 stamps `_kickEnd`.
                        Case Else
                            _isAlerted = True
                            state = 321
                            Continue While
                    End Select
                    ' Reached only through `Exit Select`, which happens in states 288 and 224.
                    ' Every other case leaves the `Select` by `Continue While`, `GoTo` or `Throw`.
                    cachedExists = EntityChecks.Exists(DirectCast(DirectCast(Context, PedContext).CachedEntity, GTA.Entity), EntityChecks.ExistsOp)
                    state = 370
                    Continue While
L1:
                    ' The aim takes `Destination` only once `destinationReached` is false and the
                    ' dodge path has been chosen. L193 otherwise takes `Position`.
                    aimPos = Destination
                    state = 193
                    Continue While
L2:
                    ' Restamping here restarts the 1000 ms grounded window, so the next
                    ' long-ground reaction waits at least another second.
                    _groundTime = Clock.GetNow(Clock.NowOp)
                    state = 330
                    Continue While
L3:
                    ' Runs only after `_reloadFrames` has reached `Config.Tier`. State 159 then
                    ' resets the frame count to 0, so the next reload counts from zero.
                    _burstCount = DirectCast(DirectCast(Context, PedContext).Config, PedSettings).Level
                    state = 159
                    Continue While
L4:
L5:
L6:
L7:
L8:
L9:
L10:
L11:
                    ' Labels L4 to L11 all stack on this call, so a jump to any of them runs
                    ' `ScriptInvoker`'s finish call. The pass then ends at L141 when `CanContinue`
                    ' allows, or restarts from `nextState`.
                    ScriptInvoker.Run(Me, ScriptInvoker.FinishOp)
                    state = 353
                    If CanContinue() Then Continue While
                    GoTo L0
L12:
L13:
                    ' `CachedEntity` follows whatever `victim` holds at this point, including
                    ' `Nothing` after L27.
                    DirectCast(Context, PedContext).CachedEntity = victim
                    state = 81
                    Continue While
L14:
L15:
                    ' `aimPos` is cleared while the victim exists, before the stunned test in 122.
                    ' An unset `aimPos` later makes L198 choose the short reach at L98 on paths
                    ' that reach it.
                    aimPos = VectorFactory.Create(VectorFactory.ZeroOp)
                    state = 122
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L16:
L17:
                    ' Stamped whether the NPC was just alerted by `Case Else` or was already
                    ' alerted (state 44). State 403 then reaches L127, which tests the victim and
                    ' the alert.
                    _kickEnd = Clock.GetNow(Clock.NowOp)
                    state = 403
                    Continue While
L18:
L19:
                    ' A pending delay forces `shouldStop` true at L235. Otherwise state 258 makes
                    ' it depend on `IsActive2`.
                    If delayPending Then GoTo L235
                    state = 258
                    Continue While
L20:
                    ' Reached from states 161 and 267, after the `LastSeen` handling.
                    gettingUp = PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.GettingUpOp)
                    state = 312
                    Continue While
L21:
                    ' A victim that passes the primary filter counts as known. L242 then skips the
                    ' false at L243 and goes on to L244.
                    knownResult = EntityFilter.Matches(Me, victim, EntityFilter.PrimaryOp)
                    GoTo L242
L22:
L23:
                    ' Reached when the target is not far from the cached entity, or after the
                    ' rotation at L180 through 223.
                    propExists = ActionCheck.Check(DirectCast(Context, PedContext).Prop, ActionCheck.ExistsOp)
                    state = 304
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L24:
L25:
L26:
                    ' L24 to L26 end the tick. State 179 arrives here after the flags are reset,
                    ' state 232 after `_isDead` is cleared, and state 370 when no cached entity
                    ' exists.
                    GoTo L143
L27:
                    ' Clearing `victim` here also clears `CachedEntity` at L13. Later existence
                    ' checks on `victim` then fail until the crowd supplies another one.
                    victim = Nothing
                    state = 112
                    Continue While
L28:
L29:
L30:
                    ' Reached from 324 after the downward ray, from 155 for a fleeing NPC and from
                    ' 335. State 6 negates the result for the `LastSeen` branch.
                    isActive = ActionCheck.Check(Context, ActionCheck.ActiveOp)
                    state = 6
                    If CanContinue() Then Continue While
                    GoTo L0
L31:
                    ' Reached when the victim fails the secondary filter at L133. `filterInactive`
                    ' then equals the context being inactive.
                    filterResult2 = Not isActive
                    GoTo L234
L32:
                    ' The -1.0 passed here is handed to the range check as it stands. An
                    ' out-of-range target disables the context in state 189.
                    outOfRange = Not PedRangeCheck.IsInRange(DirectCast(DirectCast(Context, PedContext).Target, GTA.Entity), -1.0, PedRangeCheck.RangeOp)
                    state = 137
                    Continue While
L33:
L34:
                    ' A zero vector in `Position` means "unset". `Destination` and `aimPos` follow
                    ' the same rule, so a real target point placed exactly at the origin would
                    ' read as unset.
                    If VectorCompare.Compare(Position, VectorFactory.Create(VectorFactory.ZeroOp), VectorCompare.EqualOp) Then GoTo L76
                    state = 133
                    Continue While
L35:
                    ' When not ready, aiming is treated as not idle. The `Squad` check in state
                    ' 171 is then skipped.
                    If Not StateQuery.Check(Me, StateQuery.ReadyOp) Then GoTo L253
                    state = 171
                    Continue While
L36:
                    ' Reached when the victim passes the secondary filter at L178.
                    ' `inactiveFilter` then equals the context being inactive.
                    filterResult = Not isActive
                    GoTo L230
L37:
L38:
L39:
L40:
                    ' Paths from 22, 427, 181 and 323 all take a fresh `stamp` here for the
                    ' recovery timing in 290 and 364.
                    stamp = Clock.GetNow(Clock.NowOp)
                    state = 290
                    Continue While
L41:
L42:
L43:
                    ' Reached after L63 copies the ammo key (through 283), when the ammo key is
                    ' unchanged (177) and from 134. `nextState` 148 then branches on the result.
                    isPedDead = ActionCheck.Check(DirectCast(Context, PedContext).Target, ActionCheck.DeadOp)
                    nextState = 148
                    GoTo L0
L44:
                    ' This prompt is shown when the target touches a victim within `Range`. The
                    ' pass then goes to the `Squad` test in 184.
                    PromptApi.Show(Me, PromptApi.SecondOp)
                    nextState = 184
                    GoTo L0
L45:
                    GoTo L143
L46:
                    ' Reached when the victim is missing or the NPC is already alerted. State 139
                    ' then decides whether `_isAlerted` is recomputed.
                    alerted = _isAlerted
                    state = 139
                    Continue While
L47:
                    ' Reached when the gap exceeds 2. State 115 measures the time since
                    ' `_groundTime` from this reading.
                    stamp = Clock.GetNow(Clock.NowOp)
                    state = 115
                    Continue While
L48:
                    ' Setting `_isBraced` when `Source` is the player's character makes the next
                    ' pass through L164 take the `Source` assignment above.
                    _isBraced = True
                    state = 65
                    If GetState() IsNot Nothing Then Continue While
                    state = 101
                    Continue While
L49:
L50:
L51:
L52:
                    ' Only a fleeing NPC checks the secondary filter at L133. Otherwise 401 leads
                    ' to L233, where `filterInactive` is false.
                    If _isFleeing Then GoTo L133
                    state = 401
                    Continue While
L53:
                    ' Reached from L71 only when the victim exists, so state 231 can measure from
                    ' the target to the victim.
                    pos = EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp)
                    state = 231
                    Continue While
L54:
L55:
                    ' A fleeing NPC applies the secondary filter at L178. Otherwise state 160
                    ' leads to L231, where `inactiveFilter` is true.
                    If _isFleeing Then GoTo L178
                    state = 160
                    Continue While
L56:
                    ' Reached while the dodge window is still open. State 386 measures this
                    ' position against `Destination`.
                    pos = EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp)
                    state = 386
                    Continue While
L57:
L58:
                    stamp = Clock.GetNow(Clock.NowOp)
                    state = 98
                    Continue While
L59:
L60:
                    ' Reached from 339 after `_dodgeStart` is stamped, or from 214 when no impact
                    ' was found. State 227 then branches on it.
                    destinationUnset = VectorCompare.Compare(Destination, VectorFactory.Create(VectorFactory.ZeroOp), VectorCompare.EqualOp)
                    state = 227
                    Continue While
L61:
                    ' A shared flag on the script class, read each time a pass comes through here.
                    scanEnabled = PedBehaviorScript.IsScanEnabled
                    state = 168
                    Continue While
L62:
L63:
                    ' Stores the current key, so the next comparison at L188 sees no change unless
                    ' the key moves again.
                    Ammo = EntityKeys.Get(DirectCast(Context, PedContext).Target, EntityKeys.AmmoKey)
                    state = 283
                    Continue While
L64:
                    ' Set when `LastEntity` is the player's character. On a later pass, state 213
                    ' reads it back through L94.
                    _isActive = True
                    state = 167
                    Continue While
L65:
                    ' Aiming counts as idle only while `Aim` is 0. L101 sets it to 1 when the
                    ' target is not getting up.
                    aimResult = (Aim = 0)
                    GoTo L254
L66:
                    ' The victim's velocity replaces the target's position in `pos`. State 47 then
                    ' measures its length, or state 14 tests `Score` when `CanContinue` refuses.
                    pos = EntityPosition.Get(victim, EntityPosition.VelocityOp)
                    state = 47
                    If CanContinue() Then Continue While
                    state = 14
                    Continue While
L67:
L68:
                    ' Reached after the strike at L73, or directly from state 281 when not busy.
                    busy2 = StateQuery.Check(Me, StateQuery.BusyOp)
                    state = 8
                    Continue While
L69:
                    stamp = Clock.GetNow(Clock.NowOp)
                    state = 317
                    Continue While
L70:
L71:
                    ' Reached from 165 after `BasePosition2` is set, or from 419. A missing victim
                    ' gets `inContact` false through 367 and L247.
                    If EntityChecks.Exists(victim, EntityChecks.ExistsOp) Then GoTo L53
                    state = 367
                    Continue While
L72:
                    ' A copy of `_isCharging`. `GetState` may send the pass to 185 instead, which
                    ' marks aiming as not idle.
                    charging = _isCharging
                    state = 185
                    If GetState() IsNot Nothing Then Continue While
                    state = 404
                    Continue While
L73:
                    ' The strike receives `aimPos` and `victim` as they stand on this pass.
                    StrikeRunner.Strike(Me, aimPos, victim, StrikeRunner.StrikeOp)
                    state = 53
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L74:
L75:
                    ' L74 and L75 lead through L51 to the fleeing test at L52.
                    GoTo L51
L76:
                    ' Reached only while `Position` is still zero. A reset is asked for when the
                    ' gap from state 57 is under 2 units, for example a gap of 1.4 but not 2.0.
                    resetResult = distanceGap < 2.0
                    GoTo L224
L77:
                    ' An active context skips the blocked test and gets `hasSpecial` false. An
                    ' inactive one tests in 425 whether the target is blocked.
                    If DirectCast(Context, PedContext).IsActive2 Then GoTo L255
                    nextState = 425
                    GoTo L0
L78:
L79:
                    ' Reached from state 271 and through L78. The position is read here so that
                    ' state 57 can take `aimDistance` against it.
                    pos = EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp)
                    nextState = 57
                    GoTo L0
L80:
                    ' `impactCoord` must be the fresh `OutputArgument` made at L110 on this pass.
                    ' When the target is in the air, this native call is skipped and an impact is
                    ' assumed.
                    impactResult = GTA.Native.[Function].Call(Of Boolean)(CType(4703519164161087640UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), NativeArgs.PedOp), impactCoord})
                    GoTo L218
L81:
                    ' A scan tick with the target 200 or more units from the origin skips the
                    ' `LastUpdate` refresh and goes to the 5000 ms test.
                    stamp = Clock.GetNow(Clock.NowOp)
                    state = 399
                    Continue While
L82:
                    ' Reached when the context's prop exists, and the tick ends here.
                    GoTo L143
L83:
                    ' The target's position feeds the distance test against the cached entity in
                    ' 298.
                    pos = EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp)
                    state = 298
                    Continue While
L84:
L85:
                    ' L84 is reached through 259 after the squad reset. A recovering NPC goes to
                    ' L35 and the readiness test. Otherwise `GetState` chooses 262, the reload
                    ' test, or 294, which reaches L65.
                    If recovering Then GoTo L35
                    state = 262
                    If GetState() IsNot Nothing Then Continue While
                    state = 294
                    Continue While
L86:
                    ' Reached from state 295 for a target that is ragdolled but not dead. After
                    ' the marker reset, state 132 leads to L92 and the ragdoll test.
                    EntityMarker.Reset(Context, EntityMarker.ResetOp)
                    state = 132
                    Continue While
L87:
L88:
L89:
                    ' L87 to L89 merge the paths from 97, 199 and 439. State 435 then branches on
                    ' the result.
                    targetExists = EntityChecks.Exists(victim, EntityChecks.ExistsOp)
                    state = 435
                    Continue While
L90:
                    ' With a delay pending, L128 asks `StateQuery.BusyOp`. With no delay, the pass
                    ' goes through 216 to L227 and counts as busy.
                    If delayPending Then GoTo L128
                    state = 216
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L91:
L92:
                    ' Reached from L86, or from 103 when the target is neither ragdolled nor dead.
                    targetRagdoll = PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.RagdollOp)
                    state = 390
                    Continue While
L93:
L94:
                    ' L93 and L94 collect states 90 and 7, so `activeFlag` is read after the brace
                    ' test on both paths.
                    activeFlag = _isActive
                    state = 213
                    Continue While
L95:
                    ' A missing victim counts as not known at L243. An existing one is compared
                    ' with `Source` in 400.
                    If Not EntityChecks.Exists(victim, EntityChecks.ExistsOp) Then GoTo L243
                    state = 400
                    Continue While
L96:
                    ' Only a dead target takes the ragdoll reset at state 174. A live ragdolled
                    ' one goes to the marker reset at state 295.
                    pedDead = ActionCheck.Check(DirectCast(Context, PedContext).Target, ActionCheck.DeadOp)
                    state = 38
                    Continue While
L97:
                    _burstCount = _attackDelay
                    state = 203
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L98:
                    ' The short base reach, used when `aimPos` is unset. State 183 then zeroes
                    ' `lift`.
                    reach = 4.0
                    nextState = 183
                    GoTo L0
L99:
L100:
                    ' This is the default hold. State 169 then shortens it to 2500 only when the
                    ' victim is the player's character.
                    holdTime = 4500
                    nextState = 169
                    GoTo L0
L101:
                    ' `Aim` set to 1 keeps L65 from treating aiming as idle on later passes.
                    Aim = 1
                    state = 11
                    Continue While
L102:
L103:
                    ' Snaps the target's position through `RoundOp` and then adds 2 units of
                    ' height.
                    EntityForceUtil.SetPosition(DirectCast(DirectCast(Context, PedContext).Target, GTA.Entity), VectorOps.Combine(VectorMath.Transform(EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp), VectorMath.RoundOp), FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpOp), 2.0F, FloatMath.MultiplyOp), VectorOps.AddOp), False, EntityForceUtil.SetPositionOp)
                    state = 154
                    Continue While
L104:
L105:
                    ' A ragdolled target gets `downResult` true at L215 without the death test.
                    ' Otherwise L159 asks whether the target is dead.
                    If Not PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.RagdollOp) Then GoTo L159
                    state = 175
                    Continue While
L106:
L107:
                    ' Reached when `Score` is 5 or less (L106) or the NPC is not blocking (L107).
                    ' State 341 then reaches L100, which sets `holdTime`.
                    _blockStart = Clock.GetNow(Clock.NowOp)
                    state = 341
                    Continue While
L108:
L109:
                    ' Reached from 25 when `_burstCount` already equals `_attackDelay`, or from
                    ' 203 after the copy at L97.
                    active3 = DirectCast(Context, PedContext).IsActive2
                    nextState = 93
                    GoTo L0
L110:
                    impactCoord = New GTA.Native.OutputArgument()
                    state = 121
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L111:
                    ' Reached when no prop exists. State 334 checks the flight window only when
                    ' `_isDead` is set.
                    wasDead = _isDead
                    state = 334
                    Continue While
L112:
L113:
L114:
                    stamp = Clock.GetNow(Clock.NowOp)
                    elapsed = TimeMath.Subtract(stamp, _airTime, TimeMath.SubtractOp)
                    ' `_isFleeing` stays true for 5000 ms after `_airTime`. A stamp 4999 ms old
                    ' still counts, and one 5000 ms old does not.
                    _isFleeing = TimeSpanMath.TotalMilliseconds(elapsed, TimeSpanMath.TotalMillisecondsOp) < 5000.0
                    nextState = 152
                    GoTo L0
L115:
                    ' `_isCharging` is cleared before the look-at in 83 and the push in 233. A
                    ' later pass through L72 therefore sees it false unless something sets it
                    ' again.
                    _isCharging = False
                    state = 83
                    Continue While
L116:
L117:
                    ' Reached from L116 after state 402, or from 39. State 257 branches on the
                    ' result.
                    notReady = Not StateQuery.Check(Me, StateQuery.ReadyOp)
                    state = 257
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L118:
                    ' A ragdolled target gives `isRagdollOrAir` true at L203. Otherwise state 413
                    ' asks whether the target is in the air.
                    If PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.RagdollOp) Then GoTo L203
                    state = 413
                    Continue While
L119:
L120:
                    ' Uses the same every-100th test as state 332. It gates the `Destination` and
                    ' alert checks that follow.
                    scanTick2 = (PedBehaviorScript.ScanCounter Mod 100 = 0)
                    state = 197
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L121:
L122:
L123:
                    ' `reach` grows by `ComboCount` on top of its base of 15 (state 284) or 4
                    ' (L98, when `aimPos` is unset). For example, 4 with a combo of 3 gives 7.
                    reach += ComboCount * 1
                    state = 292
                    Continue While
L124:
                    ' Restamping `LastSeen` restarts the 8000 ms test in state 438.
                    LastSeen = Clock.GetNow(Clock.NowOp)
                    state = 142
                    Continue While
L125:
L126:
L127:
                    ' A missing victim gets `alertable` false at L213. An existing one reads
                    ' `_isAlerted` in 394.
                    If Not EntityChecks.Exists(victim, EntityChecks.ExistsOp) Then GoTo L213
                    state = 394
                    Continue While
L128:
                    ' Reached only when an attack delay is pending.
                    busyResult = StateQuery.Check(Me, StateQuery.BusyOp)
                    GoTo L228
L129:
                    ' A victim counts as known when it equals `Source`, is listed in `NearbyPeds`,
                    ' or passes the primary filter. State 249 then drops a known victim.
                    If Not ListContainsWith.Contains(NearbyPeds, EntityKeys.Get(victim, EntityKeys.HandleKey), ListContainsWith.ContainsOp) Then GoTo L21
                    state = 360
                    Continue While
L130:
                    ' Reached from state 331 when the copy of `isActive` is false. State 181
                    ' branches on the result.
                    canAttack = _canAttack
                    state = 181
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L131:
                    ' Leads by 0.8 of the target's velocity. State 209 then drops the height, so a
                    ' velocity of (5,0,-10) gives (4,0,0).
                    _aimPoint = FloatMath.Multiply(EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.VelocityOp), 0.8F, FloatMath.MultiplyOp)
                    state = 209
                    Continue While
L132:
                    ' An inactive context stops its action here before `Destination` is built at
                    ' L190.
                    ActionInvoker.Invoke(Context, False, False, ActionInvoker.StopOp)
                    state = 388
                    If CanContinue() Then Continue While
                    GoTo L0
L133:
                    ' A victim that fails the secondary filter goes to L31. One that passes gets
                    ' `filterInactive` false through 17, or goes through 10 to L194 when
                    ' `CanContinue` refuses.
                    If Not EntityFilter.Matches(Me, victim, EntityFilter.SecondaryOp) Then GoTo L31
                    state = 17
                    If CanContinue() Then Continue While
                    state = 10
                    Continue While
L134:
                    ' Braced NPCs take the player's character as `Source`. State 400 compares
                    ' `victim` with `Source`, so this affects which victims count as known.
                    Source = ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerOp), ModelLookup.CharacterOp)
                    state = 90
                    If CanContinue() Then Continue While
                    GoTo L0
L135:
L136:
L137:
                    ' Reached from 247 after the stop, from L181 after the disable, from L182 when
                    ' in range, and from L183 when the range test is skipped.
                    gettingUp2 = PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.GettingUpOp)
                    state = 319
                    Continue While
L138:
L139:
L140:
                    ' Reached after `aimPos` takes `Destination` at L1 (through 193), after
                    ' `Destination` is cleared (108), and from 227 when `Destination` is still
                    ' set.
                    targetPresent = EntityChecks.Exists(victim, EntityChecks.ExistsOp)
                    nextState = 338
                    GoTo L0
L141:
L142:
L143:
                    ' This is the only plain exit. Every label stacked above it (L141, L142, L143)
                    ' and every case that jumps to L143 ends the tick here.
                    Return
L144:
L145:
                    ' A copy of `isActive` for state 125, taken after `Position` may have been
                    ' zeroed in 428.
                    activeCopy = isActive
                    state = 125
                    Continue While
L146:
                    ' Reached for a living target. State 431 branches on whether `Source` is the
                    ' player's character.
                    sourceIsPlayer = EntityComparer.AreSame(DirectCast(Source, GTA.Entity), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerOp), ModelLookup.CharacterOp), EntityComparer.SameOp)
                    state = 431
                    Continue While
L147:
                    ' The flag is cleared once the flight window has passed, so later ticks no
                    ' longer enter the flight branch at 334.
                    _isDead = False
                    state = 232
                    Continue While
L148:
L149:
                    ' Reached when `Source` is not the player's character, or from 101 after
                    ' `_isBraced` is set.
                    lastIsPlayer = EntityComparer.AreSame(DirectCast(LastEntity, GTA.Entity), ModelLookup.GetCharacter(GameWorld.GetPlayer(GameWorld.PlayerOp), ModelLookup.CharacterOp), EntityComparer.SameOp)
                    state = 410
                    Continue While
L150:
                    ' Stamped when the copy of `isActive` is true. The recovery windows in 364 and
                    ' 95 measure from this time.
                    _recoverTime = Clock.GetNow(Clock.NowOp)
                    state = 71
                    Continue While
L151:
L152:
                    pedObj = DirectCast(Context, PedContext).Target
                    targetPed = DirectCast(pedObj, GTA.Ped)
                    ' Adds the up vector to the target's current velocity. The sideways speed is
                    ' kept.
                    EntityActions.Apply(pedObj, VectorOps.Combine(EntityPosition.Get(targetPed, EntityPosition.VelocityOp), VectorFactory.Create(VectorFactory.UpOp), VectorOps.AddOp), EntityActions.VelocityOp)
                    state = 306
                    Continue While
L153:
                    ' An NPC already blocking has the flag cleared and `Score` raised. Otherwise a
                    ' new `_blockStart` is stamped at L107.
                    blocking = _isBlocking
                    state = 34
                    Continue While
L154:
                    ' Marks the NPC fleeing when the script is busy. `CanContinue` then chooses
                    ' 114, which reaches L55, or 19, which restamps `LastSeen` at L124.
                    _isFleeing = True
                    state = 114
                    If CanContinue() Then Continue While
                    state = 19
                    Continue While
L155:
L156:
                    ' L155 and L156 only forward to the crowd notification at L174.
                    GoTo L174
L157:
                    ' Reached after an impact was found. State 5 then reads `IsActive2`, which
                    ' decides whether the action is stopped before `Destination` is built.
                    AnimationPlayer2.Stop(BoneLookup.Get(DirectCast(Context, PedContext).Target, BoneLookup.HeadOp), AnimationPlayer2.StopOp)
                    state = 5
                    Continue While
L158:
                    ' Reached only when the context is stunned or falling.
                    goneResult = Not EntityChecks.Exists(victim, EntityChecks.ExistsOp)
                    GoTo L210
L159:
                    ' Reached when the target is not ragdolled, so `ragdollOrDead` then equals
                    ' this death check.
                    downResult = ActionCheck.Check(DirectCast(Context, PedContext).Target, ActionCheck.DeadOp)
                    GoTo L216
L160:
                    ' Reached when more than 5000 ms have passed since `LastUpdate`. State 391
                    ' then reads `IsActive2`.
                    _isRetreating = True
                    state = 391
                    Continue While
L161:
                    ' Reached only for a dead target that is ragdolled, just before the ragdoll
                    ' call in 174.
                    EntityMarker.Reset(Context, EntityMarker.ResetOp)
                    state = 174
                    Continue While
L162:
                    ' This keeps the earlier `aimPoint` but lifts or lowers it to the height of
                    ' `aimPos` before L118 looks at ragdoll and air state.
                    aimPoint.Z = aimPos.Z
                    state = 118
                    Continue While
L163:
L164:
                    ' Reached from L163 after `_isActive` is set, or from 104. State 407 branches
                    ' on the result.
                    bracedFlag = _isBraced
                    state = 407
                    Continue While
L165:
L166:
                    ' Reached when the gap is 20 or less, or after the restamp in 156 through 369.
                    ' `CanContinue` picks 49, which uses this result, or 37, which fixes the
                    ' height of `Position`.
                    targetExists3 = EntityChecks.Exists(victim, EntityChecks.ExistsOp)
                    state = 37
                    If Not CanContinue() Then Continue While
                    state = 49
                    Continue While
L167:
                    ' The flag is cleared, then state 51 sets the target's state with `True`.
                    _isRetreating = False
                    state = 51
                    Continue While
L168:
                    ' When the current victim no longer exists, the crowd's `Candidate` is taken
                    ' instead. The checks that follow test it again before use.
                    victim = DirectCast(DirectCast(DirectCast(Context, PedContext).CrowdMember, PedTracking.PedSystem.Crowds.CrowdController).Candidate, GTA.Entity)
                    state = 383
                    If GetState() IsNot Nothing Then Continue While
                    state = 440
                    Continue While
L169:
                    ' Reached from state 129 when the context is not active. `nextState` 327
                    ' branches on the opposite of `delayPending`.
                    noDelay = Not delayPending
                    nextState = 327
                    GoTo L0
L170:
                    ' Stamped only when the target is getting up, before the delay test.
                    _lastHitTime = Clock.GetNow(Clock.NowOp)
                    state = 361
                    Continue While
L171:
L172:
L173:
L174:
L175:
                    ' The crowd is told whether the context is active before `Current` is read.
                    ' The read in state 374 depends on this call coming first.
                    AlertSystem.Notify(DirectCast(Context, PedContext).CrowdMember, ActionCheck.Check(Context, ActionCheck.ActiveOp), AlertSystem.NotifyOp)
                    state = 374
                    Continue While
L176:
                    ' With `_isHostile` cleared, state 395 tests the target itself on the next
                    ' tick instead of assuming it is ragdolled.
                    _isHostile = False
                    state = 436
                    If CanContinue() Then Continue While
                    GoTo L0
L177:
                    ' Reached only when `_isDead` is set. The reading is used for the flight
                    ' window in 412.
                    stamp = Clock.GetNow(Clock.NowOp)
                    state = 412
                    If CanContinue() Then Continue While
                    GoTo L0
L178:
                    ' A victim that passes the secondary filter gets `inactiveFilter` from
                    ' `isActive` at L36. One that fails goes through 420 to L229, where
                    ' `inactiveFilter` is false.
                    If EntityFilter.Matches(Me, victim, EntityFilter.SecondaryOp) Then GoTo L36
                    state = 420
                    Continue While
L179:
                    ' Reached when the victim is gone. State 13 branches on whether `Position` is
                    ' set.
                    positionSet = VectorCompare.Compare(Position, VectorFactory.Create(VectorFactory.ZeroOp), VectorCompare.NotEqualOp)
                    state = 13
                    Continue While
L180:
                    propObj = DirectCast(Context, PedContext).Prop
                    pos = EntityPosition.Get(DirectCast(Context, PedContext).CachedEntity, EntityPosition.PositionOp)
                    ' Starts the context's jump to a point 25 around the cached entity. This is
                    ' reached only when the target is far from the cached entity.
                    EntityActions.Apply(propObj, RotationFactory.Around(pos, 25.0F, RotationFactory.AroundOp), EntityActions.RotationOp)
                    state = 223
                    Continue While
L181:
L182:
L183:
                    ' L181 to L183 only forward to the getting-up check at L137.
                    GoTo L137
L184:
                    ' A target that is not alive gets `isRagdollOrAir` false at L205 and skips the
                    ' hostility test.
                    If Not ActionCheck.Check(DirectCast(Context, PedContext).Target, ActionCheck.AliveOp) Then GoTo L205
                    state = 395
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L185:
                    ' Reached when aiming is idle. State 289 uses the result either to set `Aim`
                    ' and start the script, or to finish.
                    notGettingUp = Not PedQuery.Check(DirectCast(Context, PedContext).Target, PedQuery.GettingUpOp)
                    state = 289
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L186:
L187:
                    ' Called with `False` before the chain of native calls that starts at state
                    ' 416.
                    NativeInvoker.Call(CType(7744612924842995801UL, GTA.Native.Hash), New GTA.Native.InputArgument() {NativeArgs.FromPed(DirectCast(DirectCast(Context, PedContext).Target, GTA.Ped), NativeArgs.PedOp), AttachFlags.FromBool(False, AttachFlags.BoolOp)}, NativeInvoker.CallOp)
                    nextState = 416
                    GoTo L0
L188:
                    ' A change is detected by comparing the stored `Ammo` with the current key.
                    ' When no reset is due, L63 copies the current key into `Ammo`.
                    ammoChanged = Not (Ammo = EntityKeys.Get(DirectCast(Context, PedContext).Target, EntityKeys.AmmoKey))
                    state = 177
                    Continue While
L189:
L190:
                    ' Destination is 3 units up and 10 units ahead along the target's unit
                    ' forward. A target at (0,0,0) facing (0,1,0) gives (0,10,3). `_dodgeStart` is
                    ' stamped right after to start the 1500 ms window.
                    Destination = VectorOps.Combine(VectorOps.Combine(EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp), FloatMath.Multiply(VectorFactory.Create(VectorFactory.UpOp), 3.0F, FloatMath.MultiplyOp), VectorOps.AddOp), FloatMath.Multiply(VectorMath.Transform(EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.ForwardOp), VectorMath.UnitOp), 10.0F, FloatMath.MultiplyOp), VectorOps.AddOp)
                    state = 265
                    Continue While
L191:
                    ' Stops the head animation when the special-attack count is above 0. State 402
                    ' then reaches L116 and L117.
                    AnimationPlayer2.Stop(BoneLookup.Get(DirectCast(Context, PedContext).Target, BoneLookup.HeadOp), AnimationPlayer2.StopOp)
                    state = 402
                    Continue While
L192:
L193:
                    ' Reached from L192 through 198, and from 139 when not alerted. `GetState`
                    ' then chooses 99, which reaches L104 and the ragdoll test, or 35, the frame
                    ' wait.
                    aimPos = Position
                    state = 99
                    If GetState() Is Nothing Then Continue While
                    state = 35
                    Continue While
L194:
                    ' Cleared together with `Heading` in 363 when `shouldStop` holds.
                    _cameraOffset = New GTA.Math.Vector3()
                    state = 363
                    Continue While
L195:
L196:
                    ' An existing prop skips the distance test and makes `isFarAway` false at
                    ' L201. Without a prop, state 365 checks the cached entity.
                    If ActionCheck.Check(DirectCast(Context, PedContext).Prop, ActionCheck.ExistsOp) Then GoTo L201
                    state = 365
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L197:
L198:
                    ' An unset `aimPos` shortens the base reach to 4 in L98. Otherwise the reach
                    ' at state 284 is 15.
                    aimUnset = VectorCompare.Compare(aimPos, VectorFactory.Create(VectorFactory.ZeroOp), VectorCompare.EqualOp)
                    state = 235
                    Continue While
L199:
                    ' Reached from state 180. State 188 sends an invalid target to the invincible
                    ' flag.
                    isInvalid = Not ObjectChecks.IsValid(DirectCast(Context, PedContext).Target, ObjectChecks.ValidOp)
                    state = 188
                    Continue While
L200:
                    pos = EntityPosition.Get(DirectCast(Context, PedContext).Target, EntityPosition.PositionOp)
                    ' `Position` is rebuilt around the target using the value 500. State 37 then
                    ' fixes its height.
                    Position = RotationFactory.Around(pos, 500.0F, RotationFactory.AroundOp)
                    state = 37
                    If CanContinue() Then Continue While
                    state = 37
                    Continue While
' Each result flag is built from a pair of labels. The first label stores the short-cut value and
' falls through into the second, which copies the result into the named Boolean. Cases that
' compute the value themselves jump straight to the second label, so the first label's value must
' stay the opposite of the computed test.
L201:
                    ' While a jump is under way, or with a cached entity that does not exist, the
                    ' target is never treated as far away.
                    farResult = False
L202:
                    isFarAway = farResult
                    state = 396
                    If CanContinue() Then Continue While
                    GoTo L0
L203:
                    ragdollResult = True
L204:
                    ' L204 receives the in-air result from state 413 and jumps past L205, so the
                    ' false there does not overwrite it.
                    GoTo L206
L205:
                    ragdollResult = False
L206:
                    isRagdollOrAir = ragdollResult
                    state = 286
                    Continue While
L207:
                    ammoResult = False
L208:
                    ammoNeedsReset = ammoResult
                    state = 170
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L209:
                    goneResult = False
L210:
                    targetGone = goneResult
                    nextState = 368
                    GoTo L0
L211:
                    deadResult = False
L212:
                    targetIsDead = deadResult
                    state = 371
                    Continue While
L213:
                    alertResult = False
L214:
                    alertable = alertResult
                    state = 421
                    Continue While
L215:
                    downResult = True
L216:
                    ragdollOrDead = downResult
                    state = 150
                    If CanContinue() Then Continue While
                    GoTo L0
L217:
                    impactResult = True
L218:
                    impactFound = impactResult
                    state = 276
                    Continue While
L219:
                    reachedResult = True
L220:
                    destinationReached = reachedResult
                    nextState = 206
                    GoTo L0
L221:
                    listedResult = False
L222:
                    notListed = listedResult
                    state = 88
                    Continue While
L223:
                    resetResult = False
L224:
                    shouldReset = resetResult
                    state = 239
                    If GetState() Is Nothing Then Continue While
                    state = 54
                    Continue While
L225:
                    burstResult = False
L226:
                    burstChanged = burstResult
                    state = 58
                    Continue While
L227:
                    busyResult = True
L228:
                    busy = busyResult
                    state = 140
                    Continue While
L229:
                    filterResult = False
L230:
                    ' L230 receives `filterResult` from L36 and jumps past the true at L231.
                    GoTo L232
L231:
                    filterResult = True
L232:
                    inactiveFilter = filterResult
                    state = 75
                    Continue While
L233:
                    filterResult2 = False
L234:
                    filterInactive = filterResult2
                    state = 255
                    Continue While
L235:
                    stopResult = True
L236:
                    shouldStop = stopResult
                    state = 245
                    Continue While
L237:
                    resetResult2 = True
L238:
                    ' L238 receives the player comparison from state 359 and jumps past the false
                    ' at L239.
                    GoTo L240
L239:
                    resetResult2 = False
L240:
                    needsReset = resetResult2
                    state = 84
                    Continue While
L241:
                    knownResult = True
L242:
                    ' L242 receives the primary filter result from L21 and jumps past the false at
                    ' L243.
                    GoTo L244
L243:
                    knownResult = False
L244:
                    isKnownTarget = knownResult
                    state = 249
                    Continue While
L245:
                    missingResult = False
L246:
                    targetMissing2 = missingResult
                    state = 419
                    Continue While
L247:
                    contactResult = False
L248:
                    inContact = contactResult
                    state = 21
                    If GetState() IsNot Nothing Then Continue While
                    state = 113
                    Continue While
L249:
                    squadResult = True
L250:
                    ' L250 receives the comparison from state 219 and jumps past the false at
                    ' L251.
                    GoTo L252
L251:
                    squadResult = False
L252:
                    squadReady = squadResult
                    state = 41
                    If GetState() IsNot Nothing Then Continue While
                    state = 305
                    Continue While
L253:
                    aimResult = False
L254:
                    aimIdle = aimResult
                    state = 195
                    If GetState() Is Nothing Then Continue While
                    GoTo L0
L255:
                    specialResult = False
L256:
                    hasSpecial = specialResult
                    ' State 309 branches on `hasSpecial`. When `GetState` returns `Nothing`, the
                    ' inner loop goes on to state 309 at once.
                    state = 309
                    ' `Exit While` leaves only the inner loop. The outer loop then restarts from
                    ' `nextState`, so this path does not end the tick.
                    If GetState() IsNot Nothing Then Exit While
                End While
            End While
        End Sub
    End Class
End Class
End Namespace
