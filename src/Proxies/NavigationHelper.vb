''' <summary>Calls of the form (PedContext, Vector3, Short, Double, Boolean) As Boolean: PedContext.ApplySteering.</summary>
Friend NotInheritable Class NavigationHelper
    ''' <summary>
    ''' Casts c to PedContext and passes the point, top speed, acceleration and stance flag to
    ''' ApplySteering in that order, returning its Boolean; topSpeed is a Short, so it holds at most
    ''' 32767.
    ''' </summary>
    Friend Shared TryGoToOp As Func(Of Object, GTA.Math.Vector3, Short, Double, Boolean, Boolean) = Function(c As Object, targetPoint As GTA.Math.Vector3, topSpeed As Short, acceleration As Double, updateStance As Boolean) DirectCast(c, App.PedBehaviorScript.PedContext).ApplySteering(targetPoint, topSpeed, acceleration, updateStance)

    ''' <summary>
    ''' TryGoTo forwards everything unchanged to slot.
    ''' </summary>
    Friend Shared Function TryGoTo(c As Object, targetPoint As GTA.Math.Vector3, topSpeed As Short, acceleration As Double, updateStance As Boolean, slot As Func(Of Object, GTA.Math.Vector3, Short, Double, Boolean, Boolean)) As Boolean
        Return slot(c, targetPoint, topSpeed, acceleration, updateStance)
    End Function
End Class
