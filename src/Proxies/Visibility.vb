''' <summary>Calls of the form (Object, Entity) As Boolean: whether the first sees the second, or a clip of the first runs on the second.</summary>
Friend NotInheritable Class Visibility
    ''' <summary>
    ''' Casts o to Entity and asks the line-of-sight native; the trailing 17 is passed unchanged as
    ''' the native's third argument.
    ''' </summary>
    Friend Shared CanSeeRef As Func(Of Object, GTA.Entity, Boolean) = Function(o, e) GTA.Native.Function.Call(Of Boolean)(GTA.Native.Hash.HAS_ENTITY_CLEAR_LOS_TO_ENTITY, DirectCast(o, GTA.Entity), e, 17)
    ''' <summary>
    ''' Uses the in-front variant of the line-of-sight native, which takes no third argument.
    ''' </summary>
    Friend Shared DefaultKey As Func(Of Object, GTA.Entity, Boolean) = Function(o, e) GTA.Native.Function.Call(Of Boolean)(GTA.Native.Hash.HAS_ENTITY_CLEAR_LOS_TO_ENTITY_IN_FRONT, DirectCast(o, GTA.Entity), e)
    ''' <summary>
    ''' Checks no sight at all: it returns RagdollData.Update's result for e. An entity that is not
    ''' a Ped makes DirectCast throw.
    ''' </summary>
    Friend Shared Check As Func(Of Object, GTA.Entity, Boolean) = Function(o, e) DirectCast(o, Global.Game.Animation.RagdollData).Update(DirectCast(e, GTA.Ped))
    ''' <summary>
    ''' Field and jfz share Check's delegate, which Check must be declared above to supply.
    ''' </summary>
    Friend Shared Field As Func(Of Object, GTA.Entity, Boolean) = Check
    Friend Shared jfz As Func(Of Object, GTA.Entity, Boolean) = Check
    ''' <summary>
    ''' Returns whether PedEffects tracks the ped; the casts throw if o is not a PedEffects or e is
    ''' not a Ped.
    ''' </summary>
    Friend Shared VisibleOp As Func(Of Object, GTA.Entity, Boolean) = Function(o, e) DirectCast(o, Global.Menu.ScriptHost.Incidents.PedEffects).IsTracked(DirectCast(e, GTA.Ped))

    ''' <summary>
    ''' Forwards to slot, so the Boolean can mean sight, a ragdoll update or tracking, depending on
    ''' the delegate passed.
    ''' </summary>
    Friend Shared Function CanSee(o As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, Boolean)) As Boolean
        Return slot(o, e)
    End Function

    ''' <summary>
    ''' Has the same body as CanSee.
    ''' </summary>
    Friend Shared Function Invoke(o As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, Boolean)) As Boolean
        Return slot(o, e)
    End Function

    ''' <summary>
    ''' Has the same body as CanSee.
    ''' </summary>
    Friend Shared Function IsVisible(o As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, Boolean)) As Boolean
        Return slot(o, e)
    End Function

    ''' <summary>
    ''' Has the same body as CanSee.
    ''' </summary>
    Friend Shared Function Test(o As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, Boolean)) As Boolean
        Return slot(o, e)
    End Function

    ''' <summary>
    ''' Has the same body as CanSee.
    ''' </summary>
    Friend Shared Function jga(o As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, Boolean)) As Boolean
        Return slot(o, e)
    End Function
End Class
