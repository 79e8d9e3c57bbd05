''' <summary>Calls of the form (Object) As Entity: the grabbed entity or a ped's vehicle; (Object, Integer): an attack entry of a profile.</summary>
Friend NotInheritable Class EntityLookup
    ''' <summary>
    ''' Casts the argument to GrabController2 and returns its grabbed entity. Any other type throws
    ''' InvalidCastException, and Nothing passes the cast only to fail on the member call.
    ''' </summary>
    Friend Shared TargetCall As Func(Of Object, GTA.Entity) = Function(o) DirectCast(o, Grabbing.GrabController.GrabController2).GetGrabbedEntity()
    Friend Shared Vehicle As Func(Of Object, GTA.Entity) = Function(o) DirectCast(o, GTA.Ped).CurrentVehicle
    ''' <summary>
    ''' jgf, DefaultTarget, ResolveFn and Driver copy the Vehicle delegate when the type
    ''' initializes, so each returns the ped's CurrentVehicle. Assigning Vehicle later leaves them
    ''' unchanged, and they must stay below Vehicle or they would start as Nothing.
    ''' </summary>
    Friend Shared jgf As Func(Of Object, GTA.Entity) = Vehicle
    Friend Shared DefaultTarget As Func(Of Object, GTA.Entity) = Vehicle
    Friend Shared ResolveFn As Func(Of Object, GTA.Entity) = Vehicle
    Friend Shared Driver As Func(Of Object, GTA.Entity) = Vehicle
    ''' <summary>
    ''' Calls the GET_VEHICLE_PED_IS_TRYING_TO_ENTER native for the ped and types the result as
    ''' GTA.Vehicle; Owner copies this delegate.
    ''' </summary>
    Friend Shared jgg As Func(Of Object, GTA.Entity) = Function(o) GTA.Native.Function.Call(Of GTA.Vehicle)(GTA.Native.Hash.GET_VEHICLE_PED_IS_TRYING_TO_ENTER, DirectCast(o, GTA.Ped))
    Friend Shared Owner As Func(Of Object, GTA.Entity) = jgg
    ''' <summary>
    ''' Forwards to the shared AttackProfile.Find with the profile cast from Object; FindOp and
    ''' IndexFinder copy it.
    ''' </summary>
    Friend Shared FindHandle As Func(Of Object, Integer, Global.Game.Animation.AttackProfile.AttackEntry) = Function(p, i) Global.Game.Animation.AttackProfile.Find(DirectCast(p, Global.Game.Animation.AttackProfile), i)
    Friend Shared FindOp As Func(Of Object, Integer, Global.Game.Animation.AttackProfile.AttackEntry) = FindHandle
    Friend Shared IndexFinder As Func(Of Object, Integer, Global.Game.Animation.AttackProfile.AttackEntry) = FindHandle

    ''' <summary>
    ''' Get, GetVehicle, Resolve, Run and jgh are identical, so only the slot passed in decides
    ''' which lookup runs on o.
    ''' </summary>
    Friend Shared Function [Get](o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function

    Friend Shared Function GetVehicle(o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function

    Friend Shared Function Resolve(o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function

    Friend Shared Function Run(o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function

    Friend Shared Function jgh(o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function

    Friend Shared Function Find(profile As Object, id As Integer, slot As Func(Of Object, Integer, Global.Game.Animation.AttackProfile.AttackEntry)) As Global.Game.Animation.AttackProfile.AttackEntry
        Return slot(profile, id)
    End Function
End Class
