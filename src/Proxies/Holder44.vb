''' <summary>Calls of the form (CrowdController, Vector3, Double, Boolean, Boolean) As Entity: CrowdController.CollectNearbyEntities.</summary>
Friend NotInheritable Class Holder44
    ''' <summary>
    ''' The center, radius and two Boolean flags go to CollectNearbyEntities in the same order, and
    ''' its single Entity result is returned as is.
    ''' </summary>
    Friend Shared Holder44Slot01 As Func(Of PedTracking.PedSystem.Crowds.CrowdController, GTA.Math.Vector3, Double, Boolean, Boolean, GTA.Entity) = Function(controller As PedTracking.PedSystem.Crowds.CrowdController, center As GTA.Math.Vector3, radius As Double, useSecond As Boolean, useThird As Boolean) controller.CollectNearbyEntities(center, radius, useSecond, useThird)

    ''' <summary>
    ''' Find only forwards its arguments to the slot and returns the slot's Entity.
    ''' </summary>
    Friend Shared Function Find(controller As PedTracking.PedSystem.Crowds.CrowdController, center As GTA.Math.Vector3, radius As Double, useSecond As Boolean, useThird As Boolean, slot As Func(Of PedTracking.PedSystem.Crowds.CrowdController, GTA.Math.Vector3, Double, Boolean, Boolean, GTA.Entity)) As GTA.Entity
        Return slot(controller, center, radius, useSecond, useThird)
    End Function
End Class
