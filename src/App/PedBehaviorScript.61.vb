' Handles a state that locks onto a vehicle target and tracks points on it. Execute takes one of
' two paths. If the entity reached through this script's own model already passes check iie, it
' either re-points Target and resets related state or makes a single Holder21 call. Otherwise it
' adopts the passed entity as the target vehicle and records its driver, filter flag, carry offset
' and time. The three position helpers read the Target and _carryOffset that Execute stores, so
' they depend on Execute having run first.
Imports System.Runtime.CompilerServices
Imports GTA
Imports GTA.Math

Namespace App
    Partial Public Class PedBehaviorScript
        Inherits Script

        Partial Friend Class PedContext

            Partial Public Class BlipTarget
                Inherits StateBase

                <MethodImpl(MethodImplOptions.NoInlining)>
                Public Sub Execute(ByVal o As Entity, ByVal s As TMode)
                    ' The ModelLookup.iha to EntityLookup.jgh chain is re-evaluated at every use
                    ' instead of being held in a local, so each step works on whatever entity the
                    ' lookup returns at that moment.
                    Dim inVehicle As Boolean = EntityChecks.iio(EntityLookup.jgh(ModelLookup.iha(Me, ModelLookup.igz), EntityLookup.jgf), EntityChecks.iie)
                    If inVehicle Then
                        ' In this branch, every mode except normalEnterVeh takes over the
                        ' looked-up entity as Target. normalEnterVeh makes only the Holder21 call.
                        Dim notNormalEnter As Boolean = (_mode <> TMode.normalEnterVeh)
                        If notNormalEnter Then
                            NativeCover.ivn(_context, EntityLookup.jgh(ModelLookup.iha(Me, ModelLookup.igz), EntityLookup.jgf), NativeCover.ivl)
                            Target = EntityLookup.jgh(ModelLookup.iha(Me, ModelLookup.igz), EntityLookup.jgf)
                            EntityPosition.iib(Me, EntityPosition.ihz)
                            AnimationPlayer2.jea(BoneLookup.iwy(ModelLookup.iha(Me, ModelLookup.igz), BoneLookup.iwx), AnimationPlayer2.jdu)
                            Holder12.lqh(Me, Holder12.Holder12Slot16)
                            EntityCleanup.jjg(ModelLookup.iha(Me, ModelLookup.igz), EntityCleanup.jjc)
                            ' The context action runs only when this map-only ray cast hits and
                            ' the context's IsActive2 is false. Both conditions are needed.
                            Dim hitMap As Boolean = RayCaster.kch(ModelLookup.iha(Me, ModelLookup.igz), 2.0, IntersectOptions.Map, 0.5, False, RayCaster.kcg)
                            If hitMap Then
                                Dim contextFree As Boolean = Not DirectCast(_context, PedContext).IsActive2
                                If contextFree Then
                                    ActionInvoker.itl(_context, False, False, ActionInvoker.ite)
                                End If
                            End If
                        Else
                            ' The boolean argument is true only when the heading value is under
                            ' 5.0. For example, 3.0 gives True and 10.0 gives False.
                            Holder21.lqz(BoneLookup.iwy(ModelLookup.iha(Me, ModelLookup.igz), BoneLookup.iwx), EntityLookup.jgh(ModelLookup.iha(Me, ModelLookup.igz), EntityLookup.jgf), (HeadingGetter.jgx(EntityLookup.jgh(ModelLookup.iha(Me, ModelLookup.igz), EntityLookup.jgf), HeadingGetter.jgs) < 5.0F), Holder21.Holder21Slot01)
                        End If
                    Else
                        ' The _completed = 0 guard means a target is captured only once. Once
                        ' _completed is set to 1 later in this block, later calls skip this
                        ' branch.
                        Dim isVehicleTarget As Boolean = _completed = 0 AndAlso EntityChecks.iio(o, EntityChecks.iie) AndAlso EntityChecks.iio(o, EntityChecks.iih)
                        If isVehicleTarget Then
                            ' Mode 0 and normalEnterVeh leave all state untouched here.
                            Dim ignoredMode As Boolean = s = 0 OrElse s = TMode.normalEnterVeh
                            If Not ignoredMode Then
                                _mode = s
                                Target = DirectCast(o, Vehicle)
                                _carriedPed = SeatOccupant.jic(Target, VehicleSeat.Driver, SeatOccupant.jib)
                                ' Every mode except enterVeh requires a driver that passes check
                                ' iie. Without one, the method returns before _completed is set,
                                ' so a later call can try again. Note that _mode and Target have
                                ' already been overwritten by then.
                                Dim needsDriver As Boolean = (_mode <> TMode.enterVeh)
                                If needsDriver Then
                                    Dim noDriver As Boolean = Not EntityChecks.iio(DirectCast(_carriedPed, Entity), EntityChecks.iie)
                                    If noDriver Then
                                        Return
                                    End If
                                End If
                                _completed = 1
                                ' OrElse stops at the first filter that matches. _isActive is true
                                ' if the target's model value matches any of the three filters.
                                _isActive = ModelFilter.jgr(ModelLoader2.ivv(Target, ModelLoader2.ivt), ModelFilter.jgk) OrElse
                                            ModelFilter.jgr(ModelLoader2.ivv(Target, ModelLoader2.ivt), ModelFilter.jgj) OrElse
                                            ModelFilter.jgr(ModelLoader2.ivv(Target, ModelLoader2.ivt), ModelFilter.jgl)
                                ' The wm.kft call is made only when check jeu on the context Data
                                ' returns false.
                                Dim notBusy As Boolean = Not ActionCheck.jev(DirectCast(_context, PedContext).Data, ActionCheck.jeu)
                                If notBusy Then
                                    wm.kft(DirectCast(_context, PedContext).Data, True, True, True, True, True, wm.kfs)
                                End If
                                ' GetTargetPosition later turns this stored offset back into a
                                ' point relative to Target.
                                _carryOffset = EntityPosition.iib(Me, EntityPosition.iia)
                                _spawnTime = Clock.iat(Clock.ias)
                            End If
                        End If
                    End If
                End Sub

                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Function CalculateDoorPosition() As Vector3
                    ' Starts from a default offset, the imi vector scaled by 0.75. Hash 96146
                    ' takes precedence over 96174, and the default is kept only if neither option
                    ' is found on Target.
                    Dim offset As Vector3 = BoneOps.isi(Target, FloatMath.isf(VectorFactory.imi(VectorFactory.imb), 0.75F, FloatMath.ise), BoneOps.isg)
                    Dim hasFirstBone As Boolean = OptionReader.irm(Target, HashLookup.iaj(96146, HashLookup.iag), OptionReader.irl)
                    If hasFirstBone Then
                        offset = adb.lgb(Target, HashLookup.iaj(96146, HashLookup.iag), adb.lga)
                    Else
                        Dim hasSecondBone As Boolean = OptionReader.irm(Target, HashLookup.iaj(96174, HashLookup.iag), OptionReader.irl)
                        If hasSecondBone Then
                            offset = adb.lgb(Target, HashLookup.iaj(96174, HashLookup.iag), adb.lga)
                        End If
                    End If
                    ' Whichever offset was chosen is converted relative to Target through mode
                    ' ish.
                    Return BoneOps.isi(Target, offset, BoneOps.ish)
                End Function

                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Function GetTargetPosition() As Vector3
                    ' Until Execute has captured a target, both Target and _carryOffset hold their
                    ' default values.
                    Return BoneOps.isi(Target, _carryOffset, BoneOps.isg)
                End Function

                <MethodImpl(MethodImplOptions.NoInlining)>
                Friend Function GetContextPed() As Ped
                    ' DirectCast throws an InvalidCastException if the context's Target is not
                    ' Nothing and is not a Ped.
                    Return DirectCast(DirectCast(_context, PedContext).Target, Ped)
                End Function

            End Class

        End Class

    End Class

End Namespace
