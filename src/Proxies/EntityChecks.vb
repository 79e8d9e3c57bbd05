''' <summary>Calls of the form (Object) As Boolean.</summary>
Friend NotInheritable Class EntityChecks
    ''' <summary>
    ''' CType to GTA.Entity throws InvalidCastException for any non-Entity argument before
    ''' Entity.Exists is reached. Many aliases below copy this reference, and the one-argument
    ''' Exists also reaches it through iie.
    ''' </summary>
    Friend Shared ExistsHandler As Func(Of Object, Boolean) = Function(a) GTA.Entity.Exists(CType(a, GTA.Entity))
    ''' <summary>
    ''' TypeOf tests the runtime type without casting, so iig, IsVehicleOp and iii return False for
    ''' Nothing or any other type instead of throwing. For example, a Ped passed to IsVehicleOp
    ''' gives False.
    ''' </summary>
    Friend Shared iig As Func(Of Object, Boolean) = Function(a) TypeOf a Is GTA.Ped
    Friend Shared IsVehicleOp As Func(Of Object, Boolean) = Function(a) TypeOf a Is GTA.Vehicle
    ''' <summary>
    ''' StateOp, FlagB, FlagC, iin and iil cast before reading, so a wrong type throws
    ''' InvalidCastException. FlagC and iin need a Ped, and the rest need an Entity. Nothing
    ''' converts to Nothing, and the member read then throws NullReferenceException.
    ''' </summary>
    Friend Shared StateOp As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsDead
    Friend Shared FlagB As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsAlive
    Friend Shared FlagC As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Ped).IsRagdoll
    Friend Shared iin As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Ped).IsPlayer
    Friend Shared iii As Func(Of Object, Boolean) = Function(a) TypeOf a Is GTA.Prop
    Friend Shared iil As Func(Of Object, Boolean) = Function(a) CType(a, GTA.Entity).IsAttached()
    ''' <summary>
    ''' AndAlso stops at the TypeOf test, so a Vehicle, a Prop or Nothing returns False without
    ''' being cast; only a Ped is asked IsInVehicle.
    ''' </summary>
    Friend Shared InVehicle As Func(Of Object, Boolean) = Function(a) TypeOf a Is GTA.Ped AndAlso CType(a, GTA.Ped).IsInVehicle()
    ''' <summary>
    ''' Each alias copies its base delegate's reference when the type initializes, in declaration
    ''' order, so all of them must stay below the base fields. Reassigning a base field afterwards,
    ''' such as ExistsHandler, changes none of the aliases.
    ''' </summary>
    Friend Shared ExistsCall As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared iie As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared ExistsCheck As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared DefaultCheck As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared Key As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared IsPedOp As Func(Of Object, Boolean) = iig
    Friend Shared Target As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared ExistsOp As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared IsValidHandler As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared CheckSlot As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared FlagA As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared ExistsFn As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared PrimarySlot As Func(Of Object, Boolean) = ExistsHandler
    ''' <summary>
    ''' SecondarySlot, CheckE, Alive, StateCheck, AliveFn, ReadyCheck, Check2 and IsAlive copy FlagB
    ''' and so read IsAlive.
    ''' </summary>
    Friend Shared SecondarySlot As Func(Of Object, Boolean) = FlagB
    Friend Shared iih As Func(Of Object, Boolean) = IsVehicleOp
    Friend Shared CheckCall As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared VehicleHandler As Func(Of Object, Boolean) = IsVehicleOp
    Friend Shared iim As Func(Of Object, Boolean) = FlagC
    Friend Shared CheckA As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared CheckC As Func(Of Object, Boolean) = IsVehicleOp
    Friend Shared CheckE As Func(Of Object, Boolean) = FlagB
    Friend Shared CheckB As Func(Of Object, Boolean) = iig
    Friend Shared CheckD As Func(Of Object, Boolean) = IsVehicleOp
    Friend Shared Alive As Func(Of Object, Boolean) = FlagB
    Friend Shared Ragdolled As Func(Of Object, Boolean) = FlagC
    Friend Shared Secondary As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared Primary As Func(Of Object, Boolean) = ExistsHandler
    ''' <summary>
    ''' Tertiary and IsDead copy StateOp and read IsDead.
    ''' </summary>
    Friend Shared Tertiary As Func(Of Object, Boolean) = StateOp
    Friend Shared PedCheck As Func(Of Object, Boolean) = iig
    Friend Shared StateCheck As Func(Of Object, Boolean) = FlagB
    Friend Shared FlagCheck As Func(Of Object, Boolean) = FlagC
    Friend Shared AliveFn As Func(Of Object, Boolean) = FlagB
    Friend Shared IsDead As Func(Of Object, Boolean) = StateOp
    Friend Shared Field As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared SecondaryTarget As Func(Of Object, Boolean) = iig
    Friend Shared PrimaryTarget As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared TertiaryTarget As Func(Of Object, Boolean) = IsVehicleOp
    Friend Shared ReadyCheck As Func(Of Object, Boolean) = FlagB
    Friend Shared AttachedCheck As Func(Of Object, Boolean) = iil
    Friend Shared ExistsSlot As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared IsPedSlot As Func(Of Object, Boolean) = iig
    Friend Shared Check1 As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared Check2 As Func(Of Object, Boolean) = FlagB
    Friend Shared IsAlive As Func(Of Object, Boolean) = FlagB
    Friend Shared FirstCheck As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared SecondCheck As Func(Of Object, Boolean) = iig
    Friend Shared ThirdCheck As Func(Of Object, Boolean) = iig
    ''' <summary>
    ''' ExtraCheck copies iin, so it reads Ped.IsPlayer and needs a Ped argument.
    ''' </summary>
    Friend Shared ExtraCheck As Func(Of Object, Boolean) = iin
    Friend Shared ExistsTarget As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared ExistsToken As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared ExistsHandle As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared VehicleCheck As Func(Of Object, Boolean) = IsVehicleOp
    Friend Shared ExistsProc As Func(Of Object, Boolean) = ExistsHandler
    ''' <summary>
    ''' StateSlot, like AttachedCheck, copies iil and reads IsAttached.
    ''' </summary>
    Friend Shared StateSlot As Func(Of Object, Boolean) = iil
    Friend Shared ValidCheck As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared ExistsRef As Func(Of Object, Boolean) = ExistsHandler
    ''' <summary>
    ''' DeadRef copies InVehicle, so it is True only for a Ped in a vehicle and returns False for
    ''' non-peds without casting.
    ''' </summary>
    Friend Shared DeadRef As Func(Of Object, Boolean) = InVehicle
    Friend Shared DefaultTarget As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared ExistsAccessor As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared Slot1 As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared ExistsSource As Func(Of Object, Boolean) = ExistsHandler
    Friend Shared FirstKindFn As Func(Of Object, Boolean) = iig
    Friend Shared SecondKindFn As Func(Of Object, Boolean) = IsVehicleOp

    ''' <summary>
    ''' The eight two-argument functions only return slot(a), so the test comes from the delegate
    ''' passed. For example, Exists(v, IsVehicleOp) answers whether v is a Vehicle. A slot of
    ''' Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Function Check(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Exists(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function IsValid(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Matches(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Test(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    ''' <summary>
    ''' This has the same forwarding body as the seven functions above.
    ''' </summary>
    Friend Shared Function iio(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    ''' <summary>
    ''' This overloads the two-argument Exists and reads iie at call time, so replacing iie changes
    ''' this result while replacing ExistsHandler does not.
    ''' </summary>
    Friend Shared Function Exists(a As Object) As Boolean
        Return iie(a)
    End Function

    ''' <summary>
    ''' This reads iig, so the answer is a TypeOf Ped test.
    ''' </summary>
    Friend Shared Function IsPed(a As Object) As Boolean
        Return iig(a)
    End Function

    ''' <summary>
    ''' This reads iih, which copied IsVehicleOp, so a Ped or Nothing gives False.
    ''' </summary>
    Friend Shared Function IsVehicle(a As Object) As Boolean
        Return iih(a)
    End Function
End Class
