''' <summary>Calls of the form (PedContext, Vector3, Entity, Short, Double, Boolean) As Boolean: PedContext.TryGoToPosition.</summary>
Friend NotInheritable Class Holder19
    ''' <summary>
    ''' The context is cast to PedContext, and the five remaining arguments go to TryGoToPosition in
    ''' the same order; the Boolean result is the one TryGoToPosition returns.
    ''' </summary>
    Friend Shared Holder19Slot01 As Func(Of Object, GTA.Math.Vector3, GTA.Entity, Short, Double, Boolean, Boolean) = Function(c, location, keep, radius, useClip, toKeep) DirectCast(c, App.PedBehaviorScript.PedContext).TryGoToPosition(location, keep, radius, useClip, toKeep)

    ''' <summary>
    ''' Invoke and lqv behave identically; both return the slot's result unchanged.
    ''' </summary>
    Friend Shared Function Invoke(c As Object, location As GTA.Math.Vector3, keep As GTA.Entity, radius As Short, useClip As Double, toKeep As Boolean, slot As Func(Of Object, GTA.Math.Vector3, GTA.Entity, Short, Double, Boolean, Boolean)) As Boolean
        Return slot(c, location, keep, radius, useClip, toKeep)
    End Function

    ''' <summary>
    ''' Same forwarding as Invoke.
    ''' </summary>
    Friend Shared Function lqv(c As Object, location As GTA.Math.Vector3, keep As GTA.Entity, radius As Short, useClip As Double, toKeep As Boolean, slot As Func(Of Object, GTA.Math.Vector3, GTA.Entity, Short, Double, Boolean, Boolean)) As Boolean
        Return slot(c, location, keep, radius, useClip, toKeep)
    End Function
End Class
