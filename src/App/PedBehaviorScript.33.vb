Imports GTA
Imports GTA.Math
Imports System.Runtime.CompilerServices

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            ''' <summary>
            ''' NoInlining keeps RunReaction as its own frame on the call stack, because the JIT
            ''' will not fold it into its callers.
            ''' </summary>
            <MethodImpl(MethodImplOptions.NoInlining)>
            Friend Sub RunReaction()
                ' Every local here is declared once at method scope, outside both loops, so a
                ' value written before a Continue While is still there after dispatch restarts.
                ' Nothing carries over between calls: each call starts these locals at 0, False,
                ' Nothing or a zero vector, and a branch that reads one before any state in this
                ' call has written it sees that default.
                Dim resumeStep As Integer
                Dim isLowLevel, engineStalled, alertedOrLate As Boolean
                ' stamp is the one clock reading shared by all timing steps. Stamp states are
                ' paired with a subtraction from it, such as 149 then 178 for LastStrikeTime or
                ' 384 then 314 for StartTime3, so an interval compares the most recent stamp with
                ' the stored time.
                Dim stamp As Date
                ' elapsed is reused for every interval in the method. Each threshold (100, 200,
                ' 300, 500, 1500 or 3000 ms) reads it shortly after the state that filled it, so a
                ' new timing step placed between a measure and its test would compare the wrong
                ' interval.
                Dim elapsed As TimeSpan
                Dim cancelState, dataInactive, belowThree, withinWindow, hitWhileOut, noPriority, intCountElapsed, needsPrimaryEffect, strikeOverdue, hasSecondaryEffect, shouldAttachEffect, shouldStart, levelIsOne, timerSet, combatActive, cancelCopy, notMatched, primaryNotPlaying As Boolean
                Dim primaryFlags As Game.Animation.animFlags
                Dim primarySpeed As Double
                Dim activeForPrimary, primaryCondition, textAnimNotPlaying As Boolean
                Dim textSpeed As Double
                Dim textFlags As Game.Animation.animFlags
                Dim textCondition, secondAnimNotPlaying, activeForFirst, firstAnimNotPlaying, thirdAnimNotPlaying As Boolean
                Dim thirdFlags As Game.Animation.animFlags
                Dim thirdSpeed As Double
                Dim activeForThird, thirdCondition, fourthAnimNotPlaying, levelIsTwo, cancelCopy2 As Boolean
                Dim heading As Double
                Dim lookPoint As Vector3
                Dim needsCacheRefresh, cachedExists, textNotPlaying, textNotAtEnd, isScanTick As Boolean
                ' footPoints receives the left and then the right foot position at states 49 and
                ' 210, and it is built fresh at state 296 on each scan tick, so the foot loop
                ' walks two points per pass.
                Dim footPoints As List(Of Vector3)
                ' footEnumerator holds the List(Of Vector3).Enumerator structure, and MoveNext and
                ' Current are called on this variable itself, so the position advances in place
                ' rather than on a copy.
                Dim footEnumerator As List(Of Vector3).Enumerator
                Dim footPoint As Vector3
                Dim footNearGround As Boolean
                Dim footDecalSize As Double
                ' footDecals and footEffects are rebuilt for each foot that reaches them inside
                ' the loop, so the random picks at inner states 12 and 14 choose only among the
                ' entries added for the current foot.
                Dim footDecals As List(Of Game.Animation.TDecalTypes)
                Dim footEffects As List(Of String)
                Dim hasNextFoot, activeCopy, notPaused, activeForStrike, offsetAboveGravity, firstNotAtMark, firstNotAtLateMark, offsetBelowGravity, timerSet2 As Boolean
                Dim elapsedMs As Double
                Dim longElapsed, thirdAnimNotPlaying2, thirdNotAtStart, isLongScanTick As Boolean
                Dim impactPoint As Vector3
                Dim impactDecalSize As Double
                Dim impactDecals As List(Of Game.Animation.TDecalTypes)
                Dim offset As Vector3
                Dim modelLoaded As Boolean
                Dim impactEffects As List(Of String)
                Dim isActiveNow, notPaused2, combatActive2, levelIsThree, textNotAtEnd2, notCancelled, levelIsFour, levelIsFive, levelIsSix, engagedOrTop, notCancelled2, earlyPhase As Boolean
                Dim sinceCheckMs As Double
                Dim checkDue, firstPhase, checkDue2 As Boolean
                Dim rayStart, rayEnd As Vector3
                Dim rayResult As RaycastResult
                Dim useEntityHit, noHit, hasHit, noEntityHit, firstPhase2, useEntityHit2, steepSlope As Boolean
                Dim hitEntity As Entity
                Dim modelAllowed As Boolean
                Dim hitModel As Model
                Dim closing, notKnown, isNewTarget, isPed, isVehicle, phaseZero, notCancelled3 As Boolean
                Dim force As Double
                Dim offsetLow, scaleBelowMax, scaleAboveOne, scaleBelowOne, recentRoll, recentRoll2, aboveMin, belowMax, levelIsZero, modelLoaded2 As Boolean
                ' distanceBefore keeps the measure of the combined offset, so offset can be
                ' overwritten with the Target's position in the same state before the two measures
                ' are compared.
                Dim distanceBefore As Single
                ' targetObject and targetPed both hold the Target read once at state 61; the move
                ' call passes targetObject as the entity and reads the base position from
                ' targetPed.
                Dim targetObject As Object
                Dim targetPed As Ped
                ' innerState drives only the foot loop. It is set to 8 on entry, a value with no
                ' case, so the first inner pass lands in Case Else and calls MoveNext before
                ' Current is read.
                Dim innerState As Integer
                ' Dispatch starts at 399, so every run first asks whether Level is 0. Each later
                ' pass of the outer loop restarts at whatever resumeState holds at that moment.
                Dim resumeState As Integer = 399

                ' Every Continue While in this method re-enters at resumeState, not at state. A
                ' state assigned just before a Continue While only matters when that Continue
                ' While is not taken. The method is left only through Return.
                While True
                    ' state is assigned from resumeState on every pass of the outer While, so a
                    ' restart never keeps the value state had reached inside the Do loop.
                    Dim state As Integer = resumeState
                    ' Inside the Do loop each case sets state, and the next iteration dispatches
                    ' on it. The Do loop has no exit condition of its own; it ends only through
                    ' Continue While or Return.
                    Do
                        Select Case state
                            ' textCondition comes from ConditionChecker2.kqq with kpy, the same
                            ' selector read for primaryCondition at state 404 and thirdCondition
                            ' at state 389. In each of the three a True result sets the matching
                            ' speed to 3.0, so the rate passed to PedAnimator.iyf becomes 9.0.
                            Case 319
                                textCondition = ConditionChecker2.kqq(Me, ConditionChecker2.kpy)
                                state = 97
                                ' When HasNoCurrent() is false the condition result is not used
                                ' yet, and the run goes to state 35, the scaleBelowOne branch.
                                If Not HasNoCurrent() Then state = 35
                            Case 264
                                ' At level 3 the primary text animation is set to ratio 1.5 with
                                ' EntityAnimator.iyk, and state 440 then compares it with
                                ' _endRatio to decide whether Level moves to 4.
                                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 1.5, EntityAnimator.iyk)
                                state = 440
                            Case 275
                                ' The effect name is picked by RandomPicker.jlf from 0 to
                                ' impactEffects.Count. The scale argument is 0.85 plus Chance.iwu
                                ' times 0.25, so a Chance value of 0.4 gives 0.95. resumeState is
                                ' still 408 here, so when GetCurrent() returns an object the
                                ' restart adds another name and spawns again.
                                ExplosionSpawner.izz(DirectCast(Game.Animation.EffectAnchor, Entity), impactEffects(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, 0, impactEffects.Count, RandomPicker.jle)), TextTable.iaj(20754, TextTable.iag), VectorMath.iyt(impactPoint, VectorMath.iyp), New Vector3(0F, 0F, 90F), 0.85 + Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) * 0.25, 1.0, ExplosionSpawner.izy)
                                state = 102
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 411
                                elapsed = TimeMath.iav(stamp, LastPitchChangeTime, TimeMath.iau)
                                state = 375
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 8
                                ' combatActive2 is normally refreshed in Case Else just before
                                ' this test. True calls ScriptBinder.kpv with kpg at state 1200
                                ' and then reaches the level split; False goes to the level split
                                ' at state 161 directly. On the path from state 177 it holds
                                ' whatever was last written in this call.
                                If combatActive2 Then state = 1200 Else state = 161
                            Case 204
                                bes = ClockHelper.iat(ClockHelper.ias)
                                state = 429
                            Case 449
                                recentRoll2 = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200.0
                                state = 34
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 192
                                ' bem is restamped at state 1065 just before this clear, so each
                                ' emptied set starts a new window that state 146 measures from
                                ' that bem.
                                ClearInts(bel)
                                state = 20
                            Case 56
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 411
                            Case 316
                                ' When ScanCounter is not a multiple of 100 the run sets state
                                ' 1105, which has no case of its own, so Case Else re-reads
                                ' IsCombatActive and the foot pass is skipped.
                                If Not isScanTick Then
                                    state = 1105
                                Else
                                    resumeState = 296
                                    Continue While
                                End If
                            Case 435
                                ' Both outcomes meet at the Level < 4 test on states 338 and 268.
                                ' The stop call at state 1024 runs only when a secondary marker
                                ' exists, and _secondaryEffect keeps its reference in this method
                                ' until state 1023 assigns a new one.
                                If hasSecondaryEffect Then state = 1024 Else state = 268
                            Case 337
                                ' force restarts from Distance4 on every pass through here and is
                                ' then multiplied by Scale at 1494. Scale changes therefore carry
                                ' over between passes, while force does not.
                                force = Distance4
                                state = 242
                            Case 315
                                ' For a vehicle hit this call follows the vehicle damage and
                                ' precedes the highlight at state 260; it receives hitEntity with
                                ' 255, 255 and 0.
                                PedMovement.knw(hitEntity, 255, 255, 0, PedMovement.knv)
                                state = 260
                            Case 432
                                If thirdCondition Then state = 1038 Else state = 128
                            Case 142
                                ' The distance value is divided by 200 before being passed, so 100
                                ' gives 0.5.
                                za.kqz(BankKey, Nothing, MathUtil3.jwt(VectorDistance2.jqe(Position2, VectorDistance2.jqd), MathUtil3.jws) / 200.0F, za.kqy)
                                state = 90
                            Case 148
                                ' The primary text animation is set to ratio 1.0 right after state
                                ' 132 set the first animation to 0.151914815604687, and the run
                                ' then joins the level split at state 139.
                                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 1.0, EntityAnimator.iyk)
                                state = 139
                            ' A beh of 1.0 or more marks closing without any distance test.
                            Case 72
                                ' A True useEntityHit2 calls ScriptBinder.kpv with kpc at state
                                ' 1210, which sets resumeState to 80 so ClimbRate is zeroed before
                                ' the slope test. False goes straight to the slope test at state
                                ' 343.
                                If useEntityHit2 Then state = 1210 Else state = 343
                            Case 111
                                ' Cancellation here only decides whether ClimbRate takes the Sway
                                ' setting at state 1108. Both branches then set bir to 2.0, at
                                ' state 412 or 304, and continue at state 135.
                                notCancelled2 = Not IsCancelled
                                state = 252
                            Case 371
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 207
                            Case 261
                                ' A gear change under 100 ms old leads to the comparison of
                                ' Offset2.Z with GravityScale at state 1155. At 100 ms or more
                                ' offsetAboveGravity is forced False at state 333, unless
                                ' GetCurrent() returns an object, which sends the run to the force
                                ' step at state 213 instead.
                                If Not (TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) >= 100.0) Then
                                    state = 1155
                                Else
                                    state = 333
                                    If GetCurrent() IsNot Nothing Then state = 213
                                End If
                            Case 23
                                ' A True notMatched leads to the primary animation test at state
                                ' 1202. Otherwise the text animation is tested at state 77, unless
                                ' HasNoCurrent() is false, which restarts at the current
                                ' resumeState.
                                notMatched = Not _isMatched
                                state = 169
                            Case 50
                                If Not recentRoll Then
                                    state = 1011
                                Else
                                    state = 217
                                    ' A pitch change inside 200 ms normally ends the call at state
                                    ' 217 with beh unchanged and no force applied; only when
                                    ' GetCurrent() returns Nothing does the run go on to the
                                    ' belowMax test at state 283.
                                    If GetCurrent() Is Nothing Then state = 283
                                End If
                            Case 81
                                activeForThird = IsActive2
                                state = 130
                                If GetCurrent() Is Nothing Then state = 422
                            Case 314
                                elapsed = TimeMath.iav(stamp, StartTime3, TimeMath.iau)
                                state = 354
                            Case 438
                                ' A True dataInactive first runs wm.kft on Data at state 1109;
                                ' both branches then reach the belowThree test, through state 265
                                ' or 55.
                                If dataInactive Then
                                    state = 1109
                                Else
                                    state = 55
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 269
                                ' Above level 3, firstPhase follows Phase = 0. At level 3 or below
                                ' it is always false.
                                If Level > 3 Then state = 1156 Else state = 345
                            Case 427
                                ' offset here combines the hit entity's and the Target's positions
                                ' through VectorOps.isl with isj. State 405 measures this value
                                ' before offset is overwritten with the Target's own position, so
                                ' the two measures compared there come from different vectors.
                                offset = VectorOps.isl(PositionReader.iib(hitEntity, PositionReader.ihv), PositionReader.iib(Target, PositionReader.ihv), VectorOps.isj)
                                state = 132
                                If HasNoCurrent() Then state = 405
                            Case 177
                                ' Attempts = 1 is set here and at state 396, and each is followed
                                ' by a BeginTime stamp, at state 19 or 119, before the call ends.
                                ' When HasNoCurrent() is false the run goes to the combat test at
                                ' state 8 instead.
                                Attempts = 1
                                state = 19
                                If Not HasNoCurrent() Then state = 8
                            Case 429
                                ' bet is written only here (True) and at state 36 (False) in this
                                ' method. Since it is not a local, a True value carries into later
                                ' calls, each of which then measures bes from state 1181.
                                bet = True
                                state = 9
                                If HasNoCurrent() Then state = 274
                            Case 386
                                elapsed = TimeMath.iav(stamp, LastCheck, TimeMath.iau)
                                state = 144
                            Case 53
                                ' Below level 4 the run checks whether a primary marker is needed
                                ' at state 1209. At level 4 or above needsPrimaryEffect is forced
                                ' False at state 198, so no marker is created.
                                If Level < 4 Then state = 1209 Else state = 198
                            Case 135
                                ' LevelingSpeed is set to 5.0 and the strike timers run only in
                                ' Phase 0 and 1. Later phases return at 859.
                                earlyPhase = Phase < 2
                                state = 372
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 214
                                ' primarySpeed 1.0 pairs with the unk2_air flags from state 238; a
                                ' True primaryCondition later replaces it with 3.0.
                                primarySpeed = 1.0
                                state = 105
                            Case 320
                                ' HasStarted is set only when shouldStart is True. The resumeState
                                ' of 452 makes the Level = 1 test the next dispatch.
                                HasStarted = True
                                resumeState = 452
                                Continue While
                            Case 16
                                ' The second cast calls RaycastSpawner.jqt with 0.3F and the same
                                ' start, end, options and excluded Target as the first. Its result
                                ' overwrites rayResult, so the tests from state 407 on read only
                                ' this cast.
                                rayResult = RaycastSpawner.jqt(rayStart, rayEnd, 0.3F, IntersectOptions.Everything, DirectCast(Target, Entity), RaycastSpawner.jqs)
                                state = 407
                            Case 440
                                ' The result decides between promoting Level to 4 at state 1115
                                ' and the level split at state 364.
                                textNotAtEnd2 = Not EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), _endRatio, EntityCheck.iyb)
                                state = 71
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 35
                                If scaleBelowOne Then
                                    state = 1101
                                Else
                                    state = 91
                                    If GetCurrent() Is Nothing Then state = 376
                                End If
                            Case 444
                                ' Only a ped hit reaches this call. It follows the ragdoll, damage
                                ' and PedTasks2.knu steps and leads to the highlight at state 351.
                                PedStatusEffect.jtj(DirectCast(hitEntity, Ped), TextTable.iaj(52420, TextTable.iag), 1.0, 1.0, PedStatusEffect.jti)
                                state = 351
                            Case 346
                                If cachedExists Then state = 1098 Else state = 454
                            Case 80
                                ClimbRate = 0.0
                                state = 131
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 409
                                ' rayEnd is the right-hand IK bone shifted by 0.1 along
                                ' VectorFactory.ilt and then by Offset2. rayStart at 763 is the
                                ' Target's own position.
                                rayEnd = VectorOps.isl(VectorOps.isl(BoneReader.jmi(Target, Bone.IK_R_Hand, BoneReader.jmh), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 0.1F, FloatMath.ise), VectorOps.isj), Offset2, VectorOps.isj)
                                state = 115
                                If Not HasNoCurrent() Then Continue While
                            Case 44
                                If Not textNotPlaying Then
                                    state = 1184
                                Else
                                    state = 167
                                    If GetCurrent() Is Nothing Then state = 420
                                End If
                            Case 183
                                If isVehicle Then state = 1017 Else state = 206
                            Case 115
                                ' The first cast passes the Target as its entity argument. If it
                                ' hits, useEntityHit stays True from 371.
                                rayResult = Raycaster.jab(rayStart, rayEnd, IntersectOptions.Everything, DirectCast(Target, Entity), Raycaster.jaa)
                                state = 334
                            Case 187
                                ' This is reached after CachedEntity fails the EntityChecker.iio
                                ' test at state 1168. While IsPreviewing is True,
                                ' needsCacheRefresh is False and the run takes the destination
                                ' path at state 1133 instead of rebinding at state 134.
                                needsCacheRefresh = Not PedBehaviorScript.IsPreviewing
                                state = 262
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 439
                                ' When the model check passes, the impact effect list is built and
                                ' one effect spawned before the decal size is drawn; otherwise
                                ' state 425 goes straight to the decal size.
                                If modelLoaded Then state = 1201 Else state = 425
                            Case 92
                                ' Within 200 ms of StartTime3, the run continues only if IsAlerted
                                ' holds. Past 200 ms, 1483 sets alertedOrLate to True.
                                If TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) <= 200.0 Then state = 1187 Else state = 391
                            Case 360
                                ' checkDue2 copies checkDue where the three firstPhase branches
                                ' meet, so the ray decision at state 361 reads the value from
                                ' state 236 whichever branch ran.
                                checkDue2 = checkDue
                                state = 361
                            Case 166
                                ' shouldStart is the negation of ConditionChecker2.kqq with kpx
                                ' and is computed only when CachedEntity fails the test at state
                                ' 202.
                                shouldStart = Not ConditionChecker2.kqq(Me, ConditionChecker2.kpx)
                                state = 197
                                If GetCurrent() Is Nothing Then state = 441
                            Case 215
                                If timerSet2 Then state = 1105 Else state = 374
                            Case 227
                                ' More than 1500 ms have passed since LastCheck on this path. The
                                ' binder is called with kpc, then Attempts is set to 1 and
                                ' BeginTime is stamped, and the call ends at state 217.
                                ScriptBinder.kpv(Me, ScriptBinder.kpc)
                                state = 396
                            Case 203
                                elapsed = TimeMath.iav(stamp, LastGearChangeTime, TimeMath.iau)
                                state = 261
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 97
                                If Not textCondition Then state = 1162 Else state = 254
                            Case 289
                                ' Outside Phase 0 the call ends here, so the cancel test and the
                                ' Scale paths after state 352 only run in Phase 0.
                                If Not phaseZero Then Return
                                state = 352
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 249
                                ' A true isLongScanTick restarts from the Target's position at
                                ' 1090 and goes on to the impact decals and effects at 902.
                                isLongScanTick = (PedBehaviorScript.ScanCounter Mod 300 = 0)
                                resumeState = 393
                                Continue While
                            Case 171
                                ' IsBlended is true only in Phase 0.
                                IsBlended = (Phase = 0)
                                state = 54
                            Case 254
                                textSpeed = 3.0
                                state = 170
                            Case 448
                                hasSecondaryEffect = _secondaryEffect IsNot Nothing
                                state = 435
                            Case 125
                                ' When beh is under 1.0 the closing decision falls to distance
                                ' tests on the hit entity, first its own position at state 96 and
                                ' then the comparison at state 405.
                                If beh >= 1.0 Then
                                    closing = True
                                    state = 37
                                Else
                                    state = 300
                                End If
                            Case 422
                                If activeForThird Then state = 1086 Else state = 247
                            Case 266
                                ' After the impact decals, IsActive and IsPaused choose the
                                ' explosion. Inactive goes to the 0.5 explosion at state 302.
                                ' Active normally hands on from state 1057 to state 127, which
                                ' reads activeCopy; only when GetCurrent() returns Nothing does
                                ' state 318 use notPaused2 to pick the camera shake or the paused
                                ' branch.
                                If isActiveNow Then state = 1057 Else state = 302
                            Case 325
                                ' The damage call passes the LayerIndex from PedSettings together
                                ' with the Target as a ped.
                                PedDamage.kmy(Me, DirectCast(hitEntity, Ped), DirectCast(Config, PedSettings).LayerIndex, DirectCast(Target, Ped), True, -1.0, PedDamage.kmx)
                                state = 421
                            Case 408
                                impactEffects.Add(TextTable.iaj(52390, TextTable.iag))
                                state = 275
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 280
                                If Not primaryCondition Then
                                    state = 1061
                                Else
                                    state = 101
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 122
                                If levelIsFive Then state = 1033 Else state = 184
                            Case 220
                                ' This call follows Level = 2 at state 1189 and normally precedes
                                ' the first animation's ratio being set to 1.0 at state 39; the
                                ' call at state 157 passes 2.0 in the same position.
                                wt.khg(DirectCast(Target, Ped), 10.0, wt.khe)
                                state = 39
                                If Not HasNoCurrent() Then Continue While
                            Case 420
                                ' Level becomes 1 when the text animation is not playing, and the
                                ' run then ends at 88.
                                Level = 1
                                state = 88
                                If Not HasNoCurrent() Then Continue While
                            Case 354
                                ' elapsedMs holds the milliseconds since StartTime3; state 7
                                ' divides it by 1000 before MathUtil.igm combines it with 1.0.
                                elapsedMs = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw)
                                state = 7
                            Case 331
                                ' Level 0 can arrive here through states 419 and 239, and it and
                                ' any negative level make isLowLevel False. Levels 1 and 2 make it
                                ' True at state 151, and 3 and above make it False.
                                If Level <= 0 Then
                                    isLowLevel = False
                                    state = 14
                                Else
                                    state = 151
                                End If
                            Case 303
                                If textNotAtEnd Then state = 1075 Else state = 379
                            Case 58
                                scaleBelowOne = Scale < 1.0
                                state = 35
                                If GetCurrent() IsNot Nothing Then state = 32
                            Case 104
                                ClimbRate = 0.0
                                state = 218
                            Case 318
                                If notPaused2 Then state = 1056 Else state = 428
                            Case 312
                                ' When not flagged, cancelState is True without IsCancelled being
                                ' read. When flagged, 502 copies IsCancelled.
                                If Not IsFlagged Then
                                    cancelState = True
                                    state = 53
                                    If GetCurrent() IsNot Nothing Then state = 28
                                Else
                                    resumeState = 191
                                    Continue While
                                End If
                            Case 57
                                If levelIsSix Then state = 1120 Else state = 126
                            Case 368
                                ' An entity hit goes to state 1121 to read hitEntity. A hit with
                                ' no entity goes to state 211, where firstPhase chooses between
                                ' the slope path and the Phase 0 test.
                                If Not noEntityHit Then state = 1121 Else state = 211
                            Case 153
                                ' At level 3 or above the StartTime3 window is skipped and the run
                                ' goes to the RayCaster.kch test at state 1116. Below level 3,
                                ' state 207 measures from StartTime3, after restamping at state
                                ' 371 when GetCurrent() returns Nothing.
                                If Not belowThree Then
                                    state = 1116
                                Else
                                    state = 207
                                    If GetCurrent() Is Nothing Then state = 371
                                End If
                            Case 189
                                ' The four decal types are added in the same order each time,
                                ' concrete_bang, concrete_bang2, glass and glass2, and one is
                                ' picked at state 205 through GetDecalCount.
                                impactDecals.Add(Game.Animation.TDecalTypes.bang_concrete_bang)
                                state = 434
                            Case 237
                                ' ActionInvoker.itl runs only when hitWhileOut is True. The run
                                ' then normally resets ClimbRate at state 80; when GetCurrent()
                                ' returns Nothing it tests Priority at state 137 instead.
                                ActionInvoker.itl(Me, False, False, ActionInvoker.ith)
                                state = 80
                                If GetCurrent() Is Nothing Then state = 137
                            Case 301
                                LevelingSpeed = 5.0
                                state = 149
                                If Not HasNoCurrent() Then state = 88
                            Case 324
                                ' lookPoint reaches PedEffects.kqx only after its Z has been
                                ' replaced at state 98. The text animation test at state 400 then
                                ' chooses between the end-mark path, the second cast through state
                                ' 167 and Level = 1 at state 420.
                                PedEffects.kqx(Me, lookPoint, False, 1.0, PedEffects.kqt)
                                state = 400
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 105
                                activeForPrimary = IsActive2
                                state = 323
                            Case 334
                                useEntityHit = True
                                state = 28
                                If Not HasNoCurrent() Then state = 21
                            Case 430
                                If isNewTarget Then
                                    state = 1095
                                Else
                                    resumeState = 307
                                    Continue While
                                End If
                            Case 400
                                textNotPlaying = Not EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 1.0, EntityCheck.iyb)
                                state = 44
                            Case 405
                                distanceBefore = VectorDistance2.jqe(offset, VectorDistance2.jqd)
                                offset = PositionReader.iib(Target, PositionReader.ihv)
                                closing = distanceBefore > VectorDistance2.jqe(offset, VectorDistance2.jqd)
                                state = 37
                            Case 40
                                ' strikeOverdue is measured from bes, which 90 stamps when the
                                ' primary marker is created. It is read only while bet is True,
                                ' and the limit is 3 seconds.
                                strikeOverdue = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 3000.0
                                state = 317
                            Case 7
                                ' For example, an Intensity3 of 0.4 gives a camera shake strength
                                ' of 1.0 at 1178 and 1435, which multiply it by 2.5.
                                Intensity3 = MathUtil.igm(1.0, elapsedMs / 1000.0, MathUtil.igj)
                                state = 249
                                If Not HasNoCurrent() Then state = 54
                            Case 397
                                ' A cancelled ped skips AudioUtil.jhp and goes straight to wt.khg
                                ' with 2.0 at state 1049; otherwise the audio call runs first and
                                ' then that same step.
                                If Not notCancelled Then
                                    state = 1049
                                Else
                                    state = 195
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 284
                                EntityAnimator.iyn(DirectCast(Target, Entity), TextTable.iaj(13398, TextTable.iag), TextTable.iaj(52320, TextTable.iag), 1.0, EntityAnimator.iyk)
                                ' distanceBefore holds the measure of the offset built at 167 from
                                ' the hit entity and the Target. closing is true when that exceeds
                                ' the measure of the Target's own position.
                                state = 241
                            Case 134
                                ScriptBinder.kpv(Me, ScriptBinder.kpc)
                                state = 26
                            Case 377
                                ' When fourthAnimNotPlaying is False, Level drops to 2 at state
                                ' 1094 and the primary path at state 105 runs. When it is True,
                                ' resumeState 69 starts the animation at rate 4.0. State 221
                                ' normally goes to 69 directly and reaches this test only when
                                ' HasNoCurrent() is true.
                                If Not fourthAnimNotPlaying Then
                                    state = 1094
                                Else
                                    resumeState = 69
                                    Continue While
                                End If
                            Case 205
                                ' The decal is placed at impactPoint with width and height each
                                ' 1.0 plus impactDecalSize; the other numeric arguments are fixed
                                ' and match the foot decals at inner state 12.
                                DecalEmitter.juf(impactPoint, impactDecals(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, 0, GetDecalCount(impactDecals), RandomPicker.jle)), 1.0 + impactDecalSize, 1.0 + impactDecalSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.jue)
                                state = 258
                            Case 398
                                If Not levelIsZero Then state = 1175 Else state = 419
                            Case 26
                                ' AlertSystem.ken is called with True after the kpc rebind, and
                                ' the call ends at state 256.
                                AlertSystem.ken(Me, True, AlertSystem.ked)
                                state = 256
                            Case 248
                                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 1.0, EntityAnimator.iyk)
                                state = 306
                            Case 437
                                ' When zb.krb returns False for the entity's key, ControlUtil.kmv,
                                ' a ragdoll on the Target and PedDamage with 150 on the Target
                                ' run, and the call ends at state 240. When it returns True the
                                ' run goes to the bel check at state 1157.
                                If Not notKnown Then state = 1157 Else state = 356
                            Case 403
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 203
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 129
                                ' The raw flag value 48 is also passed at 742 and set at 1252.
                                textFlags = CType(48, Game.Animation.animFlags)
                                state = 319
                            Case 25
                                ' When alertedOrLate is false, the run ends here without touching
                                ' Data.
                                If Not alertedOrLate Then Return
                                state = 29
                            Case 28
                                ' noHit reads the first cast with HitUtil.iyw. When GetCurrent()
                                ' returns an object the run goes instead to the notMatched test at
                                ' state 169.
                                noHit = Not HitUtil.iyy(rayResult, HitUtil.iyw)
                                state = 169
                                If GetCurrent() Is Nothing Then state = 442
                            Case 31
                                elapsed = TimeMath.iav(stamp, bes, TimeMath.iau)
                                state = 40
                                If Not HasNoCurrent() Then Continue While
                            Case 222
                                ' Compared with the secondary marker at state 1023, this
                                ' BlipApi.ihc call passes False instead of True as its third
                                ' argument, True instead of False as its sixth, and 0.0 instead of
                                ' 9500.0 as its eighth.
                                _primaryEffect = BlipApi.ihc(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(52134, TextTable.iag), BlipFactory.ieh), DirectCast(Target, Entity), False, 1.0, 65.0, True, False, 0.0, BlipApi.ihb)
                                state = 204
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 378
                                needsPrimaryEffect = Not IsActive2
                                state = 231
                            Case 51
                                ' A True firstNotAtMark sets the first animation's ratio to 1.5 at
                                ' state 1126 and then reaches the 0.313382063806057 test through
                                ' resumeState 235; False goes to that test directly at state 86.
                                If firstNotAtMark Then state = 1126 Else state = 86
                            Case 246
                                offsetBelowGravity = Not offsetAboveGravity
                                state = 380
                                If Not HasNoCurrent() Then Continue While
                            Case 59
                                ' Without a timer the run copies cancelState at state 216, unless
                                ' HasNoCurrent() is false, which sends it to the ClimbRate reset
                                ' at state 80.
                                If timerSet Then
                                    state = 1074
                                Else
                                    state = 216
                                    If Not HasNoCurrent() Then state = 80
                                End If
                            Case 342
                                If Not hitWhileOut Then
                                    state = 1069
                                Else
                                    state = 237
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 95
                                If Not secondAnimNotPlaying Then state = 1082 Else state = 401
                            Case 78
                                aboveMin = beh > 0.305
                                state = 406
                                If Not HasNoCurrent() Then Continue While
                            Case 317
                                ' An overdue strike clears bet at state 36 and goes on to the
                                ' secondary marker check. Otherwise state 1014 calls yy.kqs with
                                ' the secondary marker and moves to the CachedEntity test.
                                If Not strikeOverdue Then state = 1014 Else state = 36
                            Case 132
                                EntityAnimator.iyn(DirectCast(Target, Entity), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(48094, TextTable.iag), 0.151914815604687, EntityAnimator.iyl)
                                state = 148
                            Case 231
                                ' needsPrimaryEffect False moves to the bet test at state 1112;
                                ' True rebinds with kpf at state 344 and creates the marker at
                                ' state 222.
                                If Not needsPrimaryEffect Then state = 1112 Else state = 344
                            Case 423
                                ' GeometryHelper.jih turns the heading into lookPoint; only its X
                                ' and Y are kept, since state 98 overwrites Z.
                                lookPoint = GeometryHelper.jih(heading, GeometryHelper.jif)
                                state = 98
                            Case 34
                                If Not recentRoll2 Then state = 1152 Else state = 78
                            Case 209
                                IsBlocked = False
                                state = 382
                            Case 375
                                ' A pitch change within the last 200 ms leads toward the beh
                                ' increase at 1036. Otherwise a roll change within 200 ms, checked
                                ' at 93, leads toward the decrease.
                                recentRoll = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 200.0
                                state = 50
                            Case 201
                                notCancelled = Not IsCancelled
                                state = 397
                            Case 191
                                ' On the flagged path cancelState copies IsCancelled. States 216
                                ' and 1151 later copy cancelState into cancelCopy and cancelCopy2,
                                ' so those tests use this snapshot rather than reading IsCancelled
                                ' again.
                                cancelState = IsCancelled
                                state = 53
                                If GetCurrent() IsNot Nothing Then state = 28
                            Case 169
                                If notMatched Then
                                    state = 1202
                                Else
                                    state = 77
                                    If Not HasNoCurrent() Then Continue While
                                End If
                            Case 225
                                hitWhileOut = Not IsActive2
                                resumeState = 342
                                Continue While
                            Case 230
                                ' impactDecals is recreated on each pass. Entries are added only
                                ' when HasNoCurrent() is true; otherwise state 136 sets offsetLow
                                ' False and moves on without emitting a decal.
                                impactDecals = New List(Of Game.Animation.TDecalTypes)()
                                state = 136
                                If HasNoCurrent() Then state = 189
                            Case 336
                                ' The value 0.015 set here is the one tested at 1486, so the two
                                ' must match.
                                EntityAnimator.iyn(DirectCast(Target, Entity), TextTable.iaj(13398, TextTable.iag), TextTable.iaj(52320, TextTable.iag), 0.015, EntityAnimator.iyl)
                                state = 123
                            Case 199
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                ' With keys in bel, stamp is refreshed and the run normally goes
                                ' to yy.kqs at state 63; only when GetCurrent() returns Nothing
                                ' does state 146 measure the 500 ms window from bem.
                                state = 63
                                If GetCurrent() Is Nothing Then state = 146
                            Case 14
                                ' Levels 1 and 2 on an active ped go to state 1012, which moves
                                ' the Target with bci and then clears bet. All other cases test
                                ' IsEngineStalled at state 48.
                                If isLowLevel Then state = 1012 Else state = 48
                            Case 296
                                footPoints = New List(Of Vector3)()
                                state = 49
                            Case 356
                                ControlUtil.kmv(Me, ControlUtil.kml)
                                state = 60
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 87
                                ' activeForStrike False goes to the HasTimer test at state 1025;
                                ' True stamps the clock at state 403 and measures from
                                ' LastGearChangeTime.
                                If Not activeForStrike Then state = 1025 Else state = 403
                            Case 211
                                firstPhase2 = firstPhase
                                state = 459
                                If Not HasNoCurrent() Then Continue While
                            Case 341
                                ' After the highlight, hitEntity is passed to EntityActions.izr
                                ' with the Target's position, and the run goes to the Phase 0 test
                                ' at state 112 unless HasNoCurrent() is false, which restarts at
                                ' the current resumeState.
                                EntityActions.izr(hitEntity, PositionReader.iib(Target, PositionReader.ihv), EntityActions.izm)
                                state = 112
                                If Not HasNoCurrent() Then Continue While
                            Case 459
                                If firstPhase2 Then state = 1053 Else state = 373
                            Case 114
                                ' Setting resumeState to 10 makes the restart land on an exit
                                ' state, so Level = 1 is the last change of this call.
                                Level = 1
                                resumeState = 10
                                Continue While
                            Case 21
                                ' The Target takes PedDamage with 150, no second ped and False.
                                ' State 240 then ends the call, unless GetCurrent() returns an
                                ' object, which restarts at the current resumeState.
                                PedDamage.kmy(Me, DirectCast(Target, Ped), 150, Nothing, False, -1.0, PedDamage.kmx)
                                state = 240
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 352
                                notCancelled3 = Not IsCancelled
                                state = 335
                            Case 149
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 178
                            Case 45
                                If intCountElapsed Then state = 1065 Else state = 329
                            Case 252
                                If notCancelled2 Then
                                    state = 1108
                                Else
                                    resumeState = 304
                                    Continue While
                                End If
                            Case 61
                                ' On the path from the force step, force here already includes the
                                ' Scale multiplication from state 182. ForceApplier2 received
                                ' force times 1.2, while this move passes force itself to
                                ' FloatMath.isf together with Offset2.
                                targetObject = Target
                                targetPed = DirectCast(targetObject, Ped)
                                ' The 0.075 factor scales the term built from Offset2 times force
                                ' and the Target's position before that term is combined with the
                                ' ped's position.
                                EntityActions.izr(targetObject, VectorOps.isl(PositionReader.iib(targetPed, PositionReader.ihv), FloatMath.isf(VectorOps.isl(FloatMath.isf(Offset2, CSng(force), FloatMath.ise), PositionReader.iib(Target, PositionReader.ihv), VectorOps.isk), 0.075F, FloatMath.ise), VectorOps.isj), EntityActions.izf)
                                state = 322
                            Case 253
                                isPed = EntityChecker.iio(hitEntity, EntityChecker.iig)
                                state = 208
                                If Not HasNoCurrent() Then Continue While
                            Case 165
                                elapsed = TimeMath.iav(stamp, LastRollChangeTime, TimeMath.iau)
                                state = 449
                            Case 366
                                ' IsBlended is set again after IsBlocked, and resumeState 312 then
                                ' takes the cancel snapshot. State 171 makes the same assignment
                                ' on the engaged path.
                                IsBlended = (Phase = 0)
                                resumeState = 312
                                Continue While
                            Case 283
                                belowMax = beh < 5.05
                                state = 176
                            Case 30
                                ' At level 4 the binder is called with kph before the level split
                                ' at state 447. When HasNoCurrent() is false the run goes to the
                                ' IsEngineStalled test at state 18 instead.
                                ScriptBinder.kpv(Me, ScriptBinder.kph)
                                state = 447
                            Case 321
                                ' Only level 3 goes on to the end-mark sequence at state 264; any
                                ' other level sets resumeState 394 and restarts at the level 4
                                ' test.
                                If Not levelIsThree Then
                                    resumeState = 394
                                    Continue While
                                End If
                                state = 264
                            Case 251
                                impactDecals.Add(Game.Animation.TDecalTypes.bang_glass)
                                state = 276
                            Case 388
                                ' Inside the 300 ms window the run normally goes to the second
                                ' cast at state 16; when GetCurrent() returns Nothing, LastCheck
                                ' is restamped at state 150 first. Outside the window beh is
                                ' derived at state 1166 from the LastCheck already stored.
                                If Not withinWindow Then
                                    state = 1166
                                Else
                                    state = 16
                                    If GetCurrent() Is Nothing Then state = 150
                                End If
                            Case 363
                                firstAnimNotPlaying = Not EntityCheck.iyd(DirectCast(Target, Entity), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(52256, TextTable.iag), 1.0, EntityCheck.iyb)
                                state = 281
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 355
                                elapsed = TimeMath.iav(stamp, StartTime3, TimeMath.iau)
                                state = 92
                            Case 410
                                thirdSpeed = 1.0
                                state = 81
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 119
                                BeginTime = ClockHelper.iat(ClockHelper.ias)
                                state = 217
                            Case 294
                                ' The Try/Finally disposes the foot enumerator on every way out,
                                ' including the Continue Do at 687 that leaves the inner loop.
                                ' footPoints must not be changed while this loop runs, because a
                                ' List enumerator throws on MoveNext once its list has been
                                ' modified.
                                Try
                                    footEnumerator = footPoints.GetEnumerator()
                                    innerState = 8
                                    ' innerState is separate from state. Only innerState 9 hands
                                    ' control back to the outer dispatch, at 1183.
                                    While True
                                        Select Case innerState
                                            ' resumeStep starts at 0. Until 676 or 682 sets it, a
                                            ' jump to resumeStep lands in Case Else and advances
                                            ' the enumerator.
                                            Case 1
                                                ' footDecals is rebuilt for each foot that reaches
                                                ' this state. It is filled from inner state 15 only
                                                ' when GetCurrent() returns Nothing; otherwise
                                                ' innerState stays 1 and this case runs again.
                                                footDecals = New List(Of Game.Animation.TDecalTypes)()
                                                innerState = 1
                                                If GetCurrent() Is Nothing Then innerState = 15
                                            Case 12
                                                ' The decal index comes from RandomPicker.jlf over 0
                                                ' to GetDecalCount(footDecals). innerState 0 has no
                                                ' case, so the next pass lands in Case Else and
                                                ' advances to the next foot.
                                                DecalEmitter.juf(footPoint, footDecals(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, 0, GetDecalCount(footDecals), RandomPicker.jle)), 1.0 + footDecalSize, 1.0 + footDecalSize, 20.0, 1.0, 0.1, 0.1, 0.1, DecalEmitter.jue)
                                                innerState = 0
                                            Case 15
                                                footDecals.Add(Game.Animation.TDecalTypes.bang_concrete_bang)
                                                innerState = 19
                                            Case 14
                                                ' The foot explosion uses the same effect key,
                                                ' rotation and scale rule as the impact spawn at
                                                ' state 275, but at footPoint and with the count
                                                ' from GetStringCount. When GetCurrent() returns an
                                                ' object innerState stays 14 and the spawn repeats.
                                                ExplosionSpawner.izz(DirectCast(Game.Animation.EffectAnchor, Entity), footEffects(RandomPicker.jlf(PedBehaviorScript.ChannelHandle, 0, GetStringCount(footEffects), RandomPicker.jle)), TextTable.iaj(20754, TextTable.iag), VectorMath.iyt(footPoint, VectorMath.iyp), New Vector3(0F, 0F, 90F), 0.85 + Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) * 0.25, 1.0, ExplosionSpawner.izy)
                                                innerState = 17
                                                If GetCurrent() IsNot Nothing Then innerState = 14
                                            Case 19
                                                ' After concrete_bang2 the inner flow normally
                                                ' returns to innerState 4, which recomputes
                                                ' footNearGround for the same footPoint; only when
                                                ' HasNoCurrent() is true does it go on to the glass
                                                ' decals at innerState 6.
                                                footDecals.Add(Game.Animation.TDecalTypes.bang_concrete_bang2)
                                                innerState = 4
                                                If HasNoCurrent() Then innerState = 6
                                            Case 11
                                                ' modelLoaded2 repeats the ModelLoader.iks check
                                                ' with ikm made at state 168, once for each foot
                                                ' near ground.
                                                modelLoaded2 = ModelLoader.iks(ModelLoader.ikm)
                                                innerState = 7
                                            Case 17, 20
                                                ' The same random size feeds both width and height
                                                ' at 634, each as 1.0 plus this value.
                                                footDecalSize = Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) * 1.5
                                                innerState = 1
                                                If GetCurrent() IsNot Nothing Then innerState = resumeStep
                                            Case 6
                                                footDecals.Add(Game.Animation.TDecalTypes.bang_glass)
                                                innerState = 18
                                            Case 13
                                                footEffects = New List(Of String)()
                                                innerState = 16
                                                If Not HasNoCurrent() Then innerState = resumeStep
                                            Case 16
                                                footEffects.Add(TextTable.iaj(52390, TextTable.iag))
                                                innerState = 14
                                            Case 2
                                                footPoint = footEnumerator.Current
                                                innerState = 4
                                            Case 10
                                                ' When MoveNext returns False, innerState 9 leaves
                                                ' the loop; with the two points in footPoints that
                                                ' happens on the third call.
                                                If hasNextFoot Then innerState = 2 Else innerState = 9
                                            Case 3
                                                ' A foot that is not near ground goes to innerState
                                                ' 5, which has no case and falls into Case Else, so
                                                ' no effect or decal is made for it.
                                                If footNearGround Then innerState = 11 Else innerState = 5
                                            Case 4
                                                ' A foot counts as near ground when it sits less
                                                ' than 2.0 below the Target's position in Z. For
                                                ' example, Target Z 31.0 and foot Z 29.5 gives 1.5,
                                                ' which counts, while foot Z 28.0 gives 3.0, which
                                                ' does not. A foot above the Target gives a negative
                                                ' difference and also counts.
                                                footNearGround = PositionReader.iib(Target, PositionReader.iht).Z - footPoint.Z < 2.0F
                                                innerState = 3
                                            Case 18
                                                ' resumeStep is set to 12 before the jump and is not
                                                ' reset between feet, so a later jump to resumeStep
                                                ' in this loop goes straight to the decal emission
                                                ' unless inner state 7 has set it to 13.
                                                footDecals.Add(Game.Animation.TDecalTypes.bang_glass2)
                                                resumeStep = 12
                                                innerState = resumeStep
                                            Case 7
                                                ' A loaded model leads through the effect list and
                                                ' spawn from innerState 13 before the decal size is
                                                ' drawn; otherwise innerState 20 draws the decal
                                                ' size directly.
                                                If Not modelLoaded2 Then
                                                    innerState = 20
                                                Else
                                                    resumeStep = 13
                                                    innerState = resumeStep
                                                End If
                                            Case 9
                                                ' Continue Do leaves the inner While and the Try
                                                ' together. The Finally still runs before state 1183
                                                ' is dispatched.
                                                state = 1183
                                                Continue Do
                                            Case Else
                                                ' MoveNext advances footEnumerator in place. When
                                                ' GetCurrent() returns an object, innerState 3 is
                                                ' taken and the hasNextFoot test at innerState 10 is
                                                ' skipped for this step.
                                                hasNextFoot = footEnumerator.MoveNext()
                                                innerState = 10
                                                If GetCurrent() IsNot Nothing Then innerState = 3
                                        End Select
                                    End While
                                Finally
                                    footEnumerator.Dispose()
                                End Try
                            Case 238
                                primaryFlags = Game.Animation.animFlags.unk2_air
                                state = 214
                            Case 262
                                If Not needsCacheRefresh Then state = 1133 Else state = 134
                            Case 66
                                ' A model rejected by ModelFilter.jgr skips the closing test and
                                ' goes to the bel check at state 1157. Accepted models go to the
                                ' beh test at state 125, or to the third animation test at state
                                ' 27 when HasNoCurrent() is false.
                                If Not modelAllowed Then
                                    state = 1157
                                Else
                                    state = 125
                                    If Not HasNoCurrent() Then state = 27
                                End If
                            Case 178
                                elapsed = TimeMath.iav(stamp, LastStrikeTime, TimeMath.iau)
                                resumeState = 24
                                Continue While
                            Case 327
                                ' A miss goes straight to the Phase 0 test at state 1026 and skips
                                ' every entity and slope step.
                                If Not hasHit Then state = 1026 Else state = 67
                            Case 434
                                impactDecals.Add(Game.Animation.TDecalTypes.bang_concrete_bang2)
                                state = 251
                            Case 298
                                ' State 298 only forwards to 294, so the foot loop starts after
                                ' both foot points are in the list.
                                state = 294
                            Case 93
                                ' Within 200 ms firstPhase is cleared and checkDue2 ends up false,
                                ' so 361 goes straight to 1026.
                                If Not (sinceCheckMs > 200.0) Then
                                    firstPhase = False
                                    state = 360
                                Else
                                    state = 269
                                End If
                            Case 441
                                If Not shouldStart Then
                                    state = 1063
                                Else
                                    state = 320
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 158
                                ' A False firstNotAtLateMark ends in Case Else through state 1105.
                                ' A True one tests offsetAboveGravity, and when that is False,
                                ' IsCombatActive is set at state 1058.
                                If Not firstNotAtLateMark Then state = 1105 Else state = 246
                            Case 218
                                IsDescending = False
                                state = 209
                            Case 232
                                If levelIsOne Then state = 1018 Else state = 293
                            Case 69
                                ' Unlike the primary, text and third animations, which use 3.0
                                ' times a speed, this one uses the fixed rate 4.0 and start ratio
                                ' 0.0, with the raw flag value 48.
                                PedAnimator.iyf(DirectCast(Target, Ped), TextTable.iaj(13424, TextTable.iag), TextTable.iaj(52344, TextTable.iag), 4.0, CType(48, Game.Animation.animFlags), False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.iye)
                                state = 5
                            Case 396
                                Attempts = 1
                                state = 119
                            Case 29
                                ' When GetCurrent() returns an object the run skips the Data and
                                ' level steps and goes to the hitWhileOut branch at state 342.
                                dataInactive = Not ActionCheck.jev(Data, ActionCheck.jeu)
                                state = 438
                                If GetCurrent() IsNot Nothing Then state = 342
                            Case 267
                                ' Besides the Target, the Anchor entity is also not taken as a new
                                ' target.
                                isNewTarget = Not EntityComparer.imp(hitEntity, DirectCast(Anchor, Entity), EntityComparer.iml)
                                state = 430
                            Case 455
                                ' A slope reading of 0.25 or less ends the call at state 164.
                                ' Above it, the kpc rebind is followed by clearing ClimbRate,
                                ' IsDescending and IsBlocked in that order, then ActionInvoker.itl
                                ' and the za.kqz call.
                                If steepSlope Then state = 1132 Else state = 164
                            Case 18
                                ' IsEngineStalled gates the StartTime3, alert, Data and raycast
                                ' section: when it is False the call ends at state 450.
                                If engineStalled Then state = 1099 Else state = 450
                            Case 350
                                ' Under 300 ms since StartTime3, and when 150 is taken, LastCheck
                                ' is restamped at 803 before beh is derived at 1411. The elapsed
                                ' value there is then close to zero.
                                withinWindow = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) < 300.0
                                state = 388
                                If Not HasNoCurrent() Then Continue While
                            Case 22
                                ' rayStart is the Target's position read with iht. The run
                                ' normally goes next to state 340, which sets the first
                                ' animation's ratio to 1.5 and resumes at state 235; only when
                                ' HasNoCurrent() is true does it build rayEnd at state 409.
                                rayStart = PositionReader.iib(Target, PositionReader.iht)
                                state = 340
                                If HasNoCurrent() Then state = 409
                            Case 71
                                If textNotAtEnd2 Then
                                    state = 1115
                                Else
                                    state = 364
                                    If Not HasNoCurrent() Then Continue While
                                End If
                            Case 103
                                If thirdAnimNotPlaying Then
                                    state = 1177
                                Else
                                    resumeState = 221
                                    Continue While
                                End If
                            Case 176
                                ' Once beh reaches 5.05 it stops rising, and the run applies the
                                ' force at state 1152 without changing beh.
                                If Not belowMax Then state = 1152 Else state = 212
                            Case 207
                                elapsed = TimeMath.iav(stamp, StartTime3, TimeMath.iau)
                                state = 350
                                If Not HasNoCurrent() Then Continue While
                            Case 127
                                If activeCopy Then state = 1046 Else state = 108
                            Case 37
                                ' A closing hit passes through og.jhi and then the bel check. A
                                ' non-closing one builds the impact point, effects and decals from
                                ' state 173, or goes to the zb.krb test at state 200 when
                                ' HasNoCurrent() is true.
                                If closing Then
                                    state = 1147
                                Else
                                    state = 173
                                    If HasNoCurrent() Then state = 200
                                End If
                            Case 141
                                ' Level 2 copies cancelState at state 1151. Other levels go to
                                ' Case Else, or to the level 3 test at state 188 when GetCurrent()
                                ' returns Nothing.
                                If levelIsTwo Then
                                    state = 1151
                                Else
                                    state = 162
                                    If GetCurrent() Is Nothing Then state = 188
                                End If
                            Case 150
                                LastCheck = ClockHelper.iat(ClockHelper.ias)
                                state = 175
                                If Not HasNoCurrent() Then Continue While
                            Case 236
                                ' checkDue and the branch at 93 apply the same 200 ms test to
                                ' sinceCheckMs, which 710 measures from LastStrikeTime. A ray is
                                ' cast at 22 only when more than 200 ms have passed.
                                checkDue = sinceCheckMs > 200.0
                                state = 93
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 308
                                If Not activeForFirst Then
                                    state = 1071
                                Else
                                    state = 51
                                    If GetCurrent() Is Nothing Then state = 363
                                End If
                            Case 416
                                secondAnimNotPlaying = Not EntityCheck.iyd(DirectCast(Target, Entity), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(48094, TextTable.iag), 1.0, EntityCheck.iyb)
                                state = 95
                                If Not HasNoCurrent() Then Continue While
                            Case 202
                                ' A CachedEntity that passes EntityChecker.iio with iie leaves
                                ' shouldStart False without calling ConditionChecker2.
                                If EntityChecker.iio(DirectCast(CachedEntity, Entity), EntityChecker.iie) Then
                                    shouldStart = False
                                    state = 197
                                    If GetCurrent() Is Nothing Then state = 441
                                Else
                                    state = 166
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 152
                                ' IsPaused is read again here rather than reusing notPaused2. An
                                ' unpaused ped gets the camera shake at state 1174, and a paused
                                ' one the 0.0 explosion at state 2.
                                If notPaused Then
                                    state = 1174
                                Else
                                    state = 2
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 286
                                If Not thirdNotAtStart Then state = 1196 Else state = 336
                            Case 323
                                If Not activeForPrimary Then
                                    state = 1083
                                Else
                                    state = 404
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 210
                                footPoints.Add(VectorMath.iyt(VectorOps.isl(BoneReader.jmi(Target, Bone.SKEL_R_Foot, BoneReader.jmh), VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), VectorMath.iyq))
                                state = 298
                            Case 36
                                bet = False
                                resumeState = 448
                                Continue While
                            Case 421
                                PedTasks2.knu(DirectCast(hitEntity, Ped), PedTasks2.knm)
                                state = 444
                            Case 335
                                ' A cancelled ped in Phase 0 clears bik at state 234 and ends the
                                ' call; otherwise bik is set at state 1085 and force restarts from
                                ' Distance4.
                                If notCancelled3 Then state = 1085 Else state = 234
                            Case 372
                                If Not earlyPhase Then Return
                                state = 301
                            Case 195
                                AudioUtil.jhp(Me, Nothing, 20, False, 1.0, AudioUtil.jho)
                                state = 157
                            Case 413
                                If offsetLow Then
                                    state = 1137
                                Else
                                    state = 111
                                    If GetCurrent() Is Nothing Then state = 271
                                End If
                            Case 300
                                offset = PositionReader.iib(hitEntity, PositionReader.ihv)
                                state = 96
                            Case 419
                                ' At level 0 the binder is called with kpf and the IsActive2 test
                                ' at state 239 follows. When GetCurrent() returns an object the
                                ' run jumps to the textNotAtEnd2 branch at state 71 instead.
                                ScriptBinder.kpv(Me, ScriptBinder.kpf)
                                state = 239
                                If GetCurrent() IsNot Nothing Then state = 71
                            Case 347
                                If scaleAboveOne Then
                                    state = 1100
                                Else
                                    state = 213
                                    If Not HasNoCurrent() Then Continue While
                                End If
                            Case 151
                                isLowLevel = Level < 3
                                state = 14
                            Case 74
                                If Not longElapsed Then
                                    state = 1169
                                Else
                                    state = 227
                                    If Not HasNoCurrent() Then state = 13
                                End If
                            Case 451
                                ' Once more than 500 ms have passed since bem, 1197 restamps bem
                                ' and 97 clears bel, so entities can be hit again. For example,
                                ' bem stamped at 0 ms and a check at 620 ms clears the set.
                                intCountElapsed = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 500.0
                                state = 45
                                If GetCurrent() IsNot Nothing Then state = 21
                            Case 442
                                If noHit Then state = 1173 Else state = 250
                            Case 173
                                ' offset is rotated by RotationFactory.iux with 0.3, combined with
                                ' 2.0 times VectorFactory.imi(ilv), and passed through
                                ' VectorMath.iyt with iyq. On the scan path offset holds the
                                ' Target's position from state 1013; on the non-closing hit path
                                ' it holds what state 300 or 405 last wrote.
                                impactPoint = VectorMath.iyt(VectorOps.isl(RotationFactory.iux(offset, 0.3F, RotationFactory.iuw), FloatMath.isf(VectorFactory.imi(VectorFactory.ilv), 2.0F, FloatMath.ise), VectorOps.isj), VectorMath.iyq)
                                state = 168
                            Case 65
                                If shouldAttachEffect Then state = 1023 Else state = 75
                            Case 381
                                ' An engaged ped, or any ped above level 2, sets IsActive2 and
                                ' enters the strike section at state 1076. Otherwise the Target is
                                ' moved at state 61, or the call ends at state 83 when
                                ' GetCurrent() returns Nothing.
                                If engagedOrTop Then
                                    state = 1076
                                Else
                                    state = 61
                                    If GetCurrent() Is Nothing Then state = 83
                                End If
                            Case 208
                                If Not isPed Then state = 1127 Else state = 263
                            Case 39
                                EntityAnimator.iyn(DirectCast(Target, Entity), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(52256, TextTable.iag), 1.0, EntityAnimator.iyk)
                                state = 383
                            Case 390
                                If Not levelIsFour Then
                                    state = 1186
                                Else
                                    state = 30
                                    If Not HasNoCurrent() Then state = 18
                                End If
                            Case 96
                                ' Otherwise a hit entity whose position measures under 5.0 through
                                ' VectorDistance2.jqe also counts as closing.
                                If VectorDistance2.jqe(offset, VectorDistance2.jqd) < 5.0F Then
                                    closing = True
                                    state = 37
                                Else
                                    state = 427
                                    If GetCurrent() IsNot Nothing Then state = 185
                                End If
                            Case 49
                                ' The left foot is added before the right, and both points pass
                                ' through VectorMath.iyt with iyq, the same step applied to
                                ' impactPoint at 902.
                                footPoints.Add(VectorMath.iyt(VectorOps.isl(BoneReader.jmi(Target, Bone.SKEL_L_Foot, BoneReader.jmh), VectorFactory.imi(VectorFactory.ilv), VectorOps.isj), VectorMath.iyq))
                                state = 210
                            Case 242
                                ' A NaN Z also fails this test and takes the 1066 branch, the same
                                ' as any height above 1000.
                                If Not (PositionReader.iib(Target, PositionReader.iht).Z <= 1000.0F) Then
                                    state = 1066
                                Else
                                    state = 136
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 276
                                impactDecals.Add(Game.Animation.TDecalTypes.bang_glass2)
                                state = 205
                            Case 117
                                ' At a Scale of 10.0 or more growth stops, and state 1192
                                ' multiplies force by the current Scale.
                                If Not scaleBelowMax Then state = 1192 Else state = 257
                            Case 73
                                ' This animation starts at ratio 0.123382063806057. The mark
                                ' tested at 1074 is 0.313382063806057, exactly 0.19 further, and
                                ' the mark tested at 1025 is 0.272138873338699.
                                PedAnimator.iyf(DirectCast(Target, Ped), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(52256, TextTable.iag), 8.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.123382063806057, True, "", -8.0, -1, False, PedAnimator.iye)
                                resumeState = 219
                                Continue While
                            Case 101
                                primarySpeed = 3.0
                                state = 190
                            Case 402
                                ' A Priority of zero goes through HandleRelease.jdf at state 1107
                                ' before the bel size test; any other value goes to that test at
                                ' state 414 directly.
                                If noPriority Then state = 1107 Else state = 414
                            Case 62
                                hitModel = ModelLoader2.ivv(hitEntity, ModelLoader2.ivt)
                                state = 179
                            Case 370
                                If EntityFilter.jmy(hitEntity, DirectCast(Target, Entity), EntityFilter.jmk) Then state = 1239 Else state = 267
                            Case 143
                                ' When primaryNotPlaying is False, state 1182 sets Level to 2 and
                                ' the ratio is set to 1.0 at state 248. When it is True, flags and
                                ' speed are prepared at states 238 and 214 before the animation
                                ' starts.
                                If Not primaryNotPlaying Then state = 1182 Else state = 238
                            Case 168
                                modelLoaded = ModelLoader.iks(ModelLoader.ikm)
                                state = 439
                                If Not HasNoCurrent() Then Continue While
                            Case 4
                                ' Without combat the call ends at state 107. With combat the
                                ' binder is called with kpg and the strike section starts at state
                                ' 299.
                                If combatActive Then state = 1077 Else state = 107
                            Case 384
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 314
                                If GetCurrent() IsNot Nothing Then state = 10
                            Case 401
                                ' This start ratio, 0.151914815604687, is the same value set at
                                ' 483 and must stay equal to it.
                                PedAnimator.iyf(DirectCast(Target, Ped), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(48094, TextTable.iag), 3.0, Game.Animation.animFlags.unk2_air, False, 1.0, 0.151914815604687, True, "", -8.0, -1, False, PedAnimator.iye)
                                state = 418
                            Case 382
                                ActionInvoker.itl(Me, False, False, ActionInvoker.ith)
                                state = 142
                            Case 393
                                If isLongScanTick Then
                                    state = 1013
                                Else
                                    state = 431
                                    If Not HasNoCurrent() Then Continue While
                                End If
                            Case 146
                                elapsed = TimeMath.iav(stamp, bem, TimeMath.iau)
                                state = 451
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 54
                                ' bik is set True here and at state 1085, and cleared only at
                                ' state 234 on the cancelled Phase 0 path.
                                bik = True
                                state = 111
                            Case 361
                                If Not checkDue2 Then state = 1026 Else state = 22
                            Case 380
                                If offsetBelowGravity Then
                                    state = 1058
                                Else
                                    state = 172
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 263
                                ' Both numeric arguments are 1000, the same values 1050 passes for
                                ' the Target. This runs before the damage call at 288.
                                PedRagdoll.jge(DirectCast(hitEntity, Ped), 1000, 1000, Game.Animation.TRagdollType.arms_windMill, True, True, False, PedRagdoll.jgd)
                                state = 325
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 27
                                If Not thirdAnimNotPlaying2 Then
                                    state = 1188
                                Else
                                    state = 114
                                    If Not HasNoCurrent() Then state = 2
                                End If
                            Case 24
                                sinceCheckMs = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw)
                                state = 236
                            Case 281
                                ' When firstAnimNotPlaying is False, Level becomes 2 and wt.khg is
                                ' normally called with 10.0 at state 220. When it is True, the
                                ' first animation starts at rate 8.0 from state 73.
                                If Not firstAnimNotPlaying Then
                                    state = 1189
                                Else
                                    state = 73
                                    If Not HasNoCurrent() Then Continue While
                                End If
                            Case 116
                                firstNotAtMark = Not EntityCheck.iyd(DirectCast(Target, Entity), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(52256, TextTable.iag), 0.272138873338699, EntityCheck.iyb)
                                state = 51
                                If Not HasNoCurrent() Then Continue While
                            Case 257
                                Scale += 0.015
                                state = 133
                                If GetCurrent() Is Nothing Then state = 182
                            Case 344
                                ScriptBinder.kpv(Me, ScriptBinder.kpf)
                                state = 222
                            Case 212
                                ' While beh is under 5.05 it rises by 0.003 per pass. Above 0.305
                                ' it falls by 0.0135 at 1137, so from 1.0 it takes 52 falling
                                ' passes to drop under 0.305.
                                beh += 0.003
                                state = 458
                            Case 179
                                modelAllowed = ModelFilter.jgr(hitModel, ModelFilter.jgi)
                                state = 66
                            Case 67
                                ' noEntityHit reads the same rayResult with HitUtil.iyx instead of
                                ' iyw.
                                noEntityHit = Not HitUtil.iyy(rayResult, HitUtil.iyx)
                                state = 368
                            Case 155
                                If textAnimNotPlaying Then state = 1048 Else state = 84
                            Case 98
                                ' lookPoint keeps Destination's height rather than the height from
                                ' the heading step.
                                lookPoint.Z = Destination.Z
                                state = 324
                            Case 60
                                ' The Target's ragdoll passes the raw value -666 cast to
                                ' TRagdollType, while the hit-ped ragdoll at state 263 passes
                                ' arms_windMill.
                                PedRagdoll.jge(DirectCast(Target, Ped), 1000, 1000, CType(-666, Game.Animation.TRagdollType), True, True, False, PedRagdoll.jgd)
                                state = 21
                            Case 399
                                levelIsZero = (Level = 0)
                                state = 398
                            Case 406
                                ' A beh of 0.305 or less is left unchanged, and the force is
                                ' applied at state 185.
                                If aboveMin Then state = 1039 Else state = 185
                            Case 106
                                ' A False cancelCopy leads to activeForFirst at state 1081; True
                                ' goes to the notMatched test at state 23.
                                If Not cancelCopy Then state = 1081 Else state = 23
                            Case 144
                                ' LastCheck is the stamp that state 150 writes and state 1166
                                ' reads for beh. A check within 1500 ms keeps this path on the
                                ' third animation branch at state 1169.
                                longElapsed = TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) > 1500.0
                                resumeState = 74
                                Continue While
                            Case 38
                                ' A True cancelCopy2 goes to the CachedEntity path at state 1168;
                                ' False moves to the strike branch at state 299.
                                If cancelCopy2 Then state = 1168 Else state = 299
                            Case 258
                                isActiveNow = IsActive
                                resumeState = 266
                                Continue While
                            Case 19
                                BeginTime = ClockHelper.iat(ClockHelper.ias)
                                state = 13
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 235, 86
                                firstNotAtLateMark = Not EntityCheck.iyd(DirectCast(Target, Entity), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(52256, TextTable.iag), 0.313382063806057, EntityCheck.iyb)
                                state = 158
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 445, 428
                                ' Each of these explosions is placed 5.0 along VectorFactory.ilt
                                ' from the Target's position. 1213 and 1451 differ from 1078 and
                                ' 1402 only by 0.5 in the fourth argument.
                                nc.jad(VectorOps.isl(PositionReader.iib(Target, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 5.0F, FloatMath.ise), VectorOps.isj), Game.Animation.TExplosionType.Bike, 0.0, 0.0, False, False, Nothing, nc.jac)
                                resumeState = 358
                                Continue While
                            Case 270, 1011
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 165
                                If Not HasNoCurrent() Then Continue While
                            Case 224, 1012
                                ' The Target is passed to EntityActions.izr with bci and izf, the
                                ' option also used at state 61. The run then clears bet at state
                                ' 36, or tests IsEngineStalled at state 100 when GetCurrent()
                                ' returns Nothing.
                                EntityActions.izr(Target, bci, EntityActions.izf)
                                state = 36
                                If GetCurrent() Is Nothing Then state = 100
                            Case 68, 1013
                                offset = PositionReader.iib(Target, PositionReader.iht)
                                resumeState = 173
                                Continue While
                            Case 63, 75, 1014
                                ' Both marker outcomes from state 65 and the not-overdue strike
                                ' meet here. When HasNoCurrent() is false the run skips the
                                ' CachedEntity test and goes to the level 6 test at state 184.
                                yy.kqs(DirectCast(_secondaryEffect, Game.Animation.br), yy.kqr)
                                state = 202
                                If Not HasNoCurrent() Then state = 184
                            Case 278, 1017
                                ' Vehicle damage is applied at rayEnd, the cast's end point, not
                                ' at the vehicle's position.
                                VehicleDamage.jwp(DirectCast(hitEntity, Vehicle), rayEnd, 200.0, 200.0, 0.0, 1.0, 0.2, VehicleDamage.jwo)
                                state = 315
                                If Not HasNoCurrent() Then state = 268
                            Case 385, 1018
                                timerSet = HasTimer
                                state = 59
                            Case 282, 394
                                levelIsFour = (Level = 4)
                                state = 390
                            Case 91, 1023
                                ' The new marker replaces _secondaryEffect. When GetCurrent()
                                ' returns an object the run goes to the ray start at state 22
                                ' instead of yy.kqs.
                                _secondaryEffect = BlipApi.ihc(BlipFactory.iei(HashBuilder.ibf(HashBuilder.ibc), TextTable.iaj(52196, TextTable.iag), BlipFactory.ieh), DirectCast(Target, Entity), True, 1.0, 65.0, False, False, 9500.0, BlipApi.ihb)
                                state = 63
                                If GetCurrent() IsNot Nothing Then state = 22
                            Case 272, 1024
                                ' An existing secondary marker is stopped before 1108 can create a
                                ' replacement, so this path does not leave the old marker running
                                ' beside the new one.
                                EffectStopper.jwe(_secondaryEffect, True, 0, EffectStopper.jwc)
                                state = 338
                            Case 64, 1025
                                timerSet2 = HasTimer
                                state = 215
                                If Not HasNoCurrent() Then Continue While
                            Case 373, 43, 112, 307, 1026
                                ' A miss at state 1026, a handled hit through state 112 or 307,
                                ' and other paths meet here. When HasNoCurrent() is false the run
                                ' reads hitEntity's model at state 62 instead.
                                phaseZero = (Phase = 0)
                                state = 289
                                If Not HasNoCurrent() Then state = 62
                            Case 186, 216
                                cancelCopy = cancelState
                                state = 106
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 245, 374
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 386
                            Case 243, 1033
                                ' From level 5, the run moves straight to level 6 here.
                                Level = 6
                                state = 415
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 228, 1038
                                thirdSpeed = 3.0
                                state = 133
                            Case 328, 1039
                                beh -= 0.0135
                                state = 194
                            Case 121, 234
                                bik = False
                                state = 443
                            Case 260, 206, 351
                                ' Peds, vehicles and other entities all reach this highlight: peds
                                ' from state 351, vehicles through state 315, and entities that
                                ' are neither from state 206.
                                TargetHighlighter.krd(Me, hitEntity, PositionReader.iib(hitEntity, PositionReader.iht), False, TargetHighlighter.krc)
                                state = 341
                            Case 233, 1045
                                ' The Target itself never counts as a new target, because 1239
                                ' forces isNewTarget False.
                                If EntityComparer.imp(hitEntity, DirectCast(Target, Entity), EntityComparer.iml) Then
                                    state = 1239
                                Else
                                    state = 370
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 85, 1046
                                notPaused = Not PedBehaviorScript.IsPaused
                                state = 152
                            Case 163, 221
                                fourthAnimNotPlaying = Not EntityCheck.iyd(DirectCast(Target, Entity), TextTable.iaj(13424, TextTable.iag), TextTable.iaj(52344, TextTable.iag), 1.0, EntityCheck.iyb)
                                state = 69
                                If HasNoCurrent() Then state = 377
                            Case 310, 1048
                                textSpeed = 1.0
                                state = 129
                            Case 157, 1049
                                wt.khg(DirectCast(Target, Ped), 2.0, wt.khe)
                                state = 348
                                If Not HasNoCurrent() Then Continue While
                            Case 389, 247
                                thirdCondition = ConditionChecker2.kqq(Me, ConditionChecker2.kpy)
                                state = 432
                            Case 156, 1053
                                ' useEntityHit decides what follows a hit that reports no entity:
                                ' the binder call at 1530 for the first cast, or the slope test at
                                ' 1378 for the second.
                                useEntityHit2 = useEntityHit
                                resumeState = 72
                                Continue While
                            Case 407, 250
                                ' Both casts are tested here with HitUtil.iyw. On the first cast's
                                ' hit path, state 250, noHit has already shown a hit, so this
                                ' repeats that test on the same rayResult.
                                hasHit = HitUtil.iyy(rayResult, HitUtil.iyw)
                                state = 327
                                If Not HasNoCurrent() Then Continue While
                            Case 193, 1056
                                ' After the shake the run normally sets off the 0.0 explosion at
                                ' state 445. When HasNoCurrent() is false it adds glass2 at state
                                ' 276 and emits another impact decal instead.
                                CameraShake.jta(8, Intensity3 * 2.5, CameraShake.jsz)
                                state = 445
                                If Not HasNoCurrent() Then state = 276
                            Case 33, 1057
                                notPaused2 = Not PedBehaviorScript.IsPaused
                                state = 127
                                If GetCurrent() Is Nothing Then state = 318
                            Case 229, 1058
                                IsCombatActive = True
                                state = 162
                            Case 190, 1061
                                ' The rate is 3.0 times primarySpeed, giving 9.0 after 953 set it
                                ' to 3.0.
                                PedAnimator.iyf(DirectCast(Target, Ped), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 3.0 * primarySpeed, primaryFlags, False, 1.0, _startRatio, True, "", -8.0, -1, False, PedAnimator.iye)
                                state = 46
                                If HasNoCurrent() Then state = 357
                            Case 452, 1063
                                levelIsOne = (Level = 1)
                                state = 232
                                If Not HasNoCurrent() Then Continue While
                            Case 82, 1065
                                bem = ClockHelper.iat(ClockHelper.ias)
                                state = 192
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 3, 1066
                                ' Only when Offset2.Z is below -0.9 can Scale grow at 1029.
                                ' Otherwise 413 moves on to the cancel check and the shrink path.
                                offsetLow = Offset2.Z < -0.9
                                state = 413
                            Case 265, 55
                                belowThree = Level < 3
                                state = 153
                            Case 137, 1069
                                noPriority = (Priority = 0)
                                state = 402
                            Case 326, 1071
                                thirdAnimNotPlaying = Not EntityCheck.iyd(DirectCast(Target, Entity), TextTable.iaj(13398, TextTable.iag), TextTable.iaj(52320, TextTable.iag), 1.0, EntityCheck.iyb)
                                state = 103
                            Case 226, 108
                                ' This 0.5 explosion runs when activeCopy is False at state 127,
                                ' and state 313 then falls into Case Else.
                                nc.jad(VectorOps.isl(PositionReader.iib(Target, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 5.0F, FloatMath.ise), VectorOps.isj), Game.Animation.TExplosionType.Bike, 0.0, 0.5, False, False, Nothing, nc.jac)
                                state = 313
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 285, 1074
                                combatActive = IsCombatActive
                                state = 4
                            Case 365, 1075
                                ' _endRatio receives a random extra of Chance's value times
                                ' 0.0022, so the set ratio lands at or just past the end mark
                                ' tested at 198.
                                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), _endRatio + Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) * 0.0022, EntityAnimator.iyl)
                                state = 426
                            Case 124, 1076
                                ' IsActive2 is assigned only here in this method, on each entry to
                                ' the strike section; states 1175, 1081, 105, 81 and 378 read it.
                                IsActive2 = True
                                state = 171
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 109, 1077
                                ScriptBinder.kpv(Me, ScriptBinder.kpg)
                                state = 299
                                If GetCurrent() Is Nothing Then state = 311
                            Case 11, 200
                                notKnown = Not zb.krb(DirectCast(PedBehaviorScript.SharedBuffer, Game.Animation.dv).flc, EntityKeys.jcr(hitEntity, EntityKeys.jbx), zb.kra)
                                state = 437
                            Case 426, 379
                                ' Foot points are collected only when ScanCounter is a multiple of
                                ' 100. The Mod 300 test at 264 is true on a subset of those
                                ' counts, such as 300 and 600 but not 100.
                                isScanTick = (PedBehaviorScript.ScanCounter Mod 100 = 0)
                                state = 316
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 196, 1081
                                activeForFirst = IsActive2
                                state = 112
                                If GetCurrent() Is Nothing Then state = 308
                            Case 387, 1082
                                ' When secondAnimNotPlaying is False, Level becomes 2 and the
                                ' first animation is set to ratio 0.151914815604687 before the
                                ' primary ratio is reset at state 148. When HasNoCurrent() is
                                ' false the run goes to the primary path at state 105 instead.
                                Level = 2
                                state = 132
                                If Not HasNoCurrent() Then state = 105
                            Case 404, 1083
                                primaryCondition = ConditionChecker2.kqq(Me, ConditionChecker2.kpy)
                                state = 280
                            Case 457, 1085
                                bik = True
                                state = 337
                            Case 160, 1086
                                ' Flags 48 are used when activeForThird is True; the False path
                                ' keeps the unk2_air flags set at state 1177.
                                thirdFlags = CType(48, Game.Animation.animFlags)
                                state = 389
                            Case 100, 48
                                engineStalled = IsEngineStalled
                                state = 18
                            Case 174, 188
                                levelIsThree = (Level = 3)
                                state = 321
                            Case 102, 425
                                ' impactDecalSize is Chance.iwu times 1.5, so a Chance value of
                                ' 0.6 gives 0.9 and a decal 1.9 wide and 1.9 high at state 205.
                                impactDecalSize = Chance.iwu(PedBehaviorScript.ChannelHandle, Chance.iwa) * 1.5
                                state = 230
                            Case 89, 414
                                ' With bel empty, intCountElapsed is False and the 500 ms check at
                                ' 896 is not made.
                                If GetIntCount(bel) <= 0 Then
                                    intCountElapsed = False
                                    state = 45
                                    If GetCurrent() IsNot Nothing Then state = 21
                                Else
                                    state = 199
                                    If Not HasNoCurrent() Then state = 112
                                End If
                            Case 197, 1094
                                Level = 2
                                state = 105
                                If GetCurrent() Is Nothing Then state = 284
                            Case 147, 1095
                                ' The key goes into bel before ragdoll, damage and highlight are
                                ' applied. Later casts then find it at 1396 and skip the entity
                                ' until ClearInts empties bel.
                                bel.Add(EntityKeys.jcr(hitEntity, EntityKeys.jbx))
                                state = 253
                            Case 288, 1098
                                ' Destination combines CachedEntity's and the Target's positions
                                ' with VectorOps.isl and isk, the option also used for the Offset2
                                ' term at state 61, and passes the result through VectorMath.iyt
                                ' with iyo.
                                Destination = VectorMath.iyt(VectorOps.isl(PositionReader.iib(CachedEntity, PositionReader.iht), PositionReader.iib(Target, PositionReader.iht), VectorOps.isk), VectorMath.iyo)
                                state = 273
                                If Not HasNoCurrent() Then Continue While
                            Case 277, 1099
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 355
                            Case 140, 1100
                                ' After this shrink step, 324 tests Scale and 1290 puts it back to
                                ' 1.0 if it dropped under 1.0. For example, 1.02 becomes 0.995 and
                                ' then 1.0, so this path never leaves Scale below 1.0.
                                Scale -= 0.025
                                state = 58
                            Case 41, 1101
                                Scale = 1.0
                                state = 287
                            Case 436, 84
                                ' When textAnimNotPlaying is False, the text animation's ratio is
                                ' set to 0.01 before the second animation is tested at state 416.
                                EntityAnimator.iyn(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 0.01, EntityAnimator.iyk)
                                state = 416
                            Case 99, 1107
                                HandleRelease.jdf(Priority, HandleRelease.jde)
                                state = 89
                            Case 279, 1108
                                ' ClimbRate takes the Sway setting on the not-cancelled path. 214
                                ' and 328 reset it to 0.0.
                                ClimbRate = DirectCast(Config, PedSettings).Sway
                                state = 412
                            Case 290, 1109
                                wm.kft(Data, True, True, True, False, False, wm.kfs)
                                state = 265
                            Case 20, 329
                                ' IsBlocked is set True after bel is cleared, when the 500 ms
                                ' window has not passed (state 329), and after Level becomes 4 at
                                ' state 1115 when GetCurrent() returns an object. resumeState 366
                                ' then continues with IsBlended and the cancel snapshot.
                                IsBlocked = True
                                resumeState = 366
                                Continue While
                            Case 274, 1112
                                ' With bet False, strikeOverdue is forced False at 1537 and the
                                ' bes timer is not read.
                                If bet Then
                                    state = 1181
                                Else
                                    state = 367
                                    If Not HasNoCurrent() Then Continue While
                                End If
                            Case 184, 52
                                levelIsSix = (Level = 6)
                                state = 57
                            Case 359, 1115
                                ' Level becomes 4 while the primary animation has not yet reached
                                ' _endRatio.
                                Level = 4
                                state = 20
                                If GetCurrent() Is Nothing Then state = 201
                            Case 392, 1116
                                ' When RayCaster.kch returns False, hitWhileOut is False without
                                ' IsActive2 being read.
                                If Not RayCaster.kch(DirectCast(Target, Entity), 1.0, IntersectOptions.Everything, 0.5, False, RayCaster.kcg) Then
                                    hitWhileOut = False
                                    resumeState = 342
                                    Continue While
                                End If
                                state = 225
                            Case 271, 446
                                scaleAboveOne = Scale > 1.0
                                state = 304
                                If HasNoCurrent() Then state = 347
                            Case 418, 12, 241, 415, 161, 306, 219, 339, 139, 159, 383, 364, 5, 348, 357, 126, 447, 154, 1120
                                ' Many paths converge here after an animation or binder step.
                                ' Levels up to 2 read IsEngaged at state 1185; higher levels set
                                ' engagedOrTop True at state 362, or re-read the third animation
                                ' at state 42 when GetCurrent() returns an object.
                                If Level <= 2 Then
                                    state = 1185
                                Else
                                    state = 362
                                    If GetCurrent() IsNot Nothing Then state = 42
                                End If
                            Case 259, 1121
                                hitEntity = HitEntityFinder.jnc(rayResult, HitEntityFinder.jnb)
                                state = 62
                            Case 340, 1126
                                EntityAnimator.iyn(DirectCast(Target, Entity), TextTable.iaj(13128, TextTable.iag), TextTable.iaj(52256, TextTable.iag), 1.5, EntityAnimator.iyk)
                                resumeState = 235
                                Continue While
                            Case 180, 1127
                                isVehicle = EntityChecker.iio(hitEntity, EntityChecker.iih)
                                state = 183
                            Case 412, 304
                                ' bir is assigned only here in this method, and both the cancelled
                                ' and not-cancelled paths pass through, so it is 2.0 whenever the
                                ' strike section reaches state 135.
                                bir = 2.0
                                state = 135
                            Case 79, 1132
                                ScriptBinder.kpv(Me, ScriptBinder.kpc)
                                state = 104
                            Case 305, 1133
                                ' cachedExists repeats the EntityChecker.iio test with iie that
                                ' state 1168 made. When it is False, Destination is not recomputed
                                ' and the heading at state 454 uses the Destination already held.
                                cachedExists = EntityChecker.iio(DirectCast(CachedEntity, Entity), EntityChecker.iie)
                                state = 346
                            Case 94, 1134
                                ' An entity that EntityFilter.jmy accepts with jmo is not treated
                                ' as new. One it rejects is compared with the Target at state 1045
                                ' and filtered again with jmk.
                                If Not EntityFilter.jmy(Me, hitEntity, EntityFilter.jmo) Then state = 1045 Else state = 120
                            Case 17, 1137
                                ' Scale grows by 0.015 per pass while it is under 10.0. Starting
                                ' from 1.0, it takes 600 passes to reach 10.0.
                                scaleBelowMax = Scale < 10.0
                                state = 117
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 77, 47
                                textAnimNotPlaying = Not EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 1.0, EntityCheck.iyb)
                                state = 155
                            ' These states are the exits. A path that reaches one ends this call
                            ' with no further changes.
                            Case 217, 164, 88, 90, 322, 13, 450, 256, 107, 443, 240, 311, 83, 10
                                Return
                            Case 353, 1147
                                ' og.jhi receives SharedBuffer, hitEntity and the Target before
                                ' the bel check, so it runs for each closing hit whether or not
                                ' the entity's key is already in bel.
                                og.jhi(PedBehaviorScript.SharedBuffer, hitEntity, DirectCast(Target, Ped), False, False, Nothing, og.jhh)
                                state = 244
                            Case 417, 293
                                levelIsTwo = (Level = 2)
                                resumeState = 141
                                Continue While
                            Case 131, 343
                                ' The Z part of the value DistanceHelper reads from the ray
                                ' result, after MathUtil3.jwt, is compared against 0.25.
                                steepSlope = MathUtil3.jwt(DistanceHelper.izb(rayResult, DistanceHelper.iza).Z, MathUtil3.jws) > 0.25
                                state = 455
                                If Not HasNoCurrent() Then Continue While
                            Case 76, 1151
                                cancelCopy2 = cancelState
                                resumeState = 38
                                Continue While
                            Case 194, 185, 458, 1152
                                ' This call receives 1.2 times the scaled force, so a force of 6.0
                                ' passes 7.2.
                                ForceApplier2.knz(Me, force * 1.2, False, ForceApplier2.knx)
                                state = 61
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 291, 1155
                                ' For example, a GravityScale of -0.5 and an Offset2.Z of -0.2
                                ' make offsetAboveGravity True, so offsetBelowGravity at state 246
                                ' is False and IsCombatActive is not set there.
                                offsetAboveGravity = Offset2.Z >= DirectCast(Config, PedSettings).GravityScale
                                state = 116
                            Case 110, 1156
                                firstPhase = (Phase = 0)
                                state = 360
                            Case 244, 424, 1157
                                ' An entity whose key is already in bel skips the filters and
                                ' reaches 1550, where isNewTarget is False.
                                If Not bel.Contains(EntityKeys.jcr(hitEntity, EntityKeys.jbx)) Then state = 1134 Else state = 330
                            Case 15, 1159
                                ' Below level 4 a secondary marker is attached only when IsActive2
                                ' is False. When GetCurrent() returns an object, state 0 sends the
                                ' run to Case Else instead.
                                shouldAttachEffect = Not IsActive2
                                state = 65
                                If GetCurrent() IsNot Nothing Then state = 0
                            Case 395, 2
                                ' resumeState 453 has no case of its own, so the restart after
                                ' this explosion lands in Case Else and re-reads IsCombatActive.
                                nc.jad(VectorOps.isl(PositionReader.iib(Target, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 5.0F, FloatMath.ise), VectorOps.isj), Game.Animation.TExplosionType.Bike, 0.0, 0.0, False, False, Nothing, nc.jac)
                                resumeState = 453
                                Continue While
                            Case 170, 1162
                                ' The rate is 3.0 times textSpeed: 3.0 when 1160 set textSpeed to
                                ' 1.0, and 9.0 when 271 set it to 3.0.
                                PedAnimator.iyf(DirectCast(Target, Ped), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 3.0 * textSpeed, textFlags, False, 1.0, _startRatio, True, "", -8.0, -1, False, PedAnimator.iye)
                                state = 159
                            Case 175, 1166
                                ' The stamp and the interval are both taken in this state, so beh
                                ' measures from LastCheck up to this moment.
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                elapsed = TimeMath.iav(stamp, LastCheck, TimeMath.iau)
                                ' beh comes from the seconds since LastCheck, combined with 0.3
                                ' and 5.0. The thresholds at 477 and 588, 0.305 and 5.05, sit just
                                ' above those two constants.
                                beh = MathUtil.igm(0.3, MathUtil.igm(5.0, TimeSpanMath.iay(elapsed, TimeSpanMath.iaw) / 1000.0, MathUtil.igj), MathUtil.igi)
                                state = 392
                            Case 297, 1168
                                If EntityChecker.iio(DirectCast(CachedEntity, Entity), EntityChecker.iie) Then
                                    needsCacheRefresh = False
                                    state = 262
                                    If GetCurrent() IsNot Nothing Then Continue While
                                Else
                                    state = 187
                                    If GetCurrent() IsNot Nothing Then Continue While
                                End If
                            Case 42, 1169
                                thirdAnimNotPlaying2 = Not EntityCheck.iyd(DirectCast(Target, Entity), TextTable.iaj(13398, TextTable.iag), TextTable.iaj(52320, TextTable.iag), 1.0, EntityCheck.iyb)
                                state = 27
                            Case 338, 268
                                If Level < 4 Then state = 1159 Else state = 292
                            Case 299, 181
                                activeForStrike = IsActive2
                                state = 87
                            Case 167, 1173
                                ' This point is reached only when the first cast misses. The run
                                ' then casts again at 195 with the 0.3 argument, and useEntityHit
                                ' False records that the second cast supplied the result.
                                useEntityHit = False
                                state = 16
                                If Not HasNoCurrent() Then Continue While
                            Case 118, 1174
                                ' After this shake the run normally goes to the belowMax test at
                                ' state 176, the same beh step the pitch path uses. Only when
                                ' HasNoCurrent() is true does it set off the 0.0 explosion at
                                ' state 395.
                                CameraShake.jta(8, Intensity3 * 2.5, CameraShake.jsz)
                                state = 176
                                If HasNoCurrent() Then state = 395
                            Case 239, 1175
                                ' When IsActive2 is False, isLowLevel is False at any level; the
                                ' range test at state 331 runs only when it is True.
                                If Not IsActive2 Then
                                    isLowLevel = False
                                    state = 14
                                Else
                                    state = 331
                                    If Not HasNoCurrent() Then Continue While
                                End If
                            Case 255, 1177
                                thirdFlags = Game.Animation.animFlags.unk2_air
                                state = 410
                                If Not HasNoCurrent() Then Continue While
                            Case 456, 302
                                nc.jad(VectorOps.isl(PositionReader.iib(Target, PositionReader.iht), FloatMath.isf(VectorFactory.imi(VectorFactory.ilt), 5.0F, FloatMath.ise), VectorOps.isj), Game.Animation.TExplosionType.Bike, 0.0, 0.5, False, False, Nothing, nc.jac)
                                state = 46
                                If Not HasNoCurrent() Then Continue While
                            Case 130, 1181
                                ' This stamp starts the bes measurement. From state 81 it is
                                ' reached when GetCurrent() returns an object, which skips the
                                ' activeForThird test at state 422.
                                stamp = ClockHelper.iat(ClockHelper.ias)
                                state = 31
                            Case 223, 1182
                                Level = 2
                                resumeState = 248
                                Continue While
                            Case 138, 1183
                                ' After the foot loop the IsActive value is copied into
                                ' activeCopy, which picks the explosion branch at state 127.
                                activeCopy = IsActive
                                state = 127
                            Case 349, 1184
                                textNotAtEnd = Not EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), _endRatio, EntityCheck.iyb)
                                state = 303
                            Case 32, 1185
                                engagedOrTop = IsEngaged
                                state = 381
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 362
                                engagedOrTop = True
                                state = 381
                                If GetCurrent() IsNot Nothing Then Continue While
                            Case 145, 1186
                                levelIsFive = (Level = 5)
                                state = 122
                                If Not HasNoCurrent() Then Continue While
                            Case 1, 1187
                                alertedOrLate = IsAlerted
                                state = 25
                            Case 391
                                alertedOrLate = True
                                state = 25
                            Case 295, 1188
                                thirdNotAtStart = Not EntityCheck.iyd(DirectCast(Target, Entity), TextTable.iaj(13398, TextTable.iag), TextTable.iaj(52320, TextTable.iag), 0.015, EntityCheck.iyb)
                                state = 286
                                If Not HasNoCurrent() Then Continue While
                            Case 309, 1189
                                Level = 2
                                state = 220
                                If GetCurrent() IsNot Nothing Then state = 174
                            Case 287, 376, 213, 182, 1192
                                ' For example, a Distance4 of 4.0 with Scale 1.5 gives a force of
                                ' 6.0.
                                force *= Scale
                                state = 56
                            Case 123, 1196
                                ' The fourth animation's ratio is set to 0.289 here. When
                                ' HasNoCurrent() is false the force step at state 182 follows;
                                ' otherwise the StartTime3 measure at state 384 feeds Intensity3.
                                EntityAnimator.iyn(DirectCast(Target, Entity), TextTable.iaj(13424, TextTable.iag), TextTable.iaj(52344, TextTable.iag), 0.289, EntityAnimator.iyl)
                                state = 182
                                If HasNoCurrent() Then state = 384
                            Case 273, 454
                                ' 7.0 is subtracted from the heading before lookPoint is derived
                                ' at 488.
                                heading = DirectionMath.iyh(Destination, DirectionMath.iyg) - 7.0
                                state = 423
                            Case 369, 1200
                                ScriptBinder.kpv(Me, ScriptBinder.kpg)
                                state = 12
                                If Not HasNoCurrent() Then Continue While
                            Case 9, 1201
                                impactEffects = New List(Of String)()
                                resumeState = 408
                                Continue While
                            Case 70, 1202
                                primaryNotPlaying = Not EntityCheck.iyd(DirectCast(Target, Entity), DirectCast(PrimaryText, String), DirectCast(SecondaryText, String), 1.0, EntityCheck.iyb)
                                resumeState = 143
                                Continue While
                            Case 172, 113
                                ScriptBinder.kpv(Me, ScriptBinder.kpc)
                                state = 177
                            Case 133, 128
                                ' The same rule applies to thirdSpeed: 3.0 after 617 and 9.0 after
                                ' 1134.
                                PedAnimator.iyf(DirectCast(Target, Ped), TextTable.iaj(13398, TextTable.iag), TextTable.iaj(52320, TextTable.iag), 3.0 * thirdSpeed, thirdFlags, False, 1.0, 0.0, True, "", -8.0, -1, False, PedAnimator.iye)
                                state = 156
                                If HasNoCurrent() Then state = 339
                            Case 332, 1209
                                ' The primary marker is created only when _primaryEffect is
                                ' Nothing and IsActive2 is false. 90 then stamps bes, and 175 sets
                                ' bet.
                                If _primaryEffect IsNot Nothing Then
                                    needsPrimaryEffect = False
                                    state = 231
                                Else
                                    state = 378
                                End If
                            Case 6, 1210
                                ScriptBinder.kpv(Me, ScriptBinder.kpc)
                                resumeState = 80
                                Continue While
                            Case 198
                                needsPrimaryEffect = False
                                state = 231
                            Case 367
                                strikeOverdue = False
                                state = 317
                            Case 292
                                shouldAttachEffect = False
                                state = 65
                                If GetCurrent() IsNot Nothing Then state = 0
                            Case 333
                                offsetAboveGravity = False
                                state = 116
                            Case 345
                                firstPhase = False
                                state = 360
                            Case 120, 330, 1239
                                ' All rejections meet here: an entity accepted by the jmo filter,
                                ' one already in bel, and one that matches the Target or the jmk
                                ' filter.
                                isNewTarget = False
                                state = 430
                            Case 136
                                ' Besides the Z test at state 242, state 230 also leads here, so
                                ' after an impact step without decals offsetLow is False and Scale
                                ' cannot grow on that pass.
                                offsetLow = False
                                state = 413
                            ' Any state value without a listed case lands here. That includes 0,
                            ' set at 1400 and 1542, and values such as 1105 and 1200. Combat
                            ' status is re-read here, and the run rejoins the level check through
                            ' state 8.
                            Case Else
                                combatActive2 = IsCombatActive
                                state = 8
                        End Select
                    Loop
                End While
            End Sub
        End Class
    End Class
End Namespace
