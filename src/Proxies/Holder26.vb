''' <summary>Calls of the form (PedContext) As Double: PedContext.GetHitScale (0 to 1 over the 2 s after the context's last hit), a scale for state waits (Slot01) and pushes (Slot02).</summary>
Friend NotInheritable Class Holder26
    Friend Shared Holder26Slot01 As Func(Of Object, Double) = Function(c As Object) DirectCast(c, App.PedBehaviorScript.PedContext).GetHitScale()
    Friend Shared Holder26Slot02 As Func(Of Object, Double) = Holder26Slot01

    Friend Shared Function Invoke(c As Object, slot As Func(Of Object, Double)) As Double
        Return slot(c)
    End Function

    Friend Shared Function lrk(c As Object, slot As Func(Of Object, Double)) As Double
        Return slot(c)
    End Function

    Friend Shared Function GetScale(c As Object, slot As Func(Of Object, Double)) As Double
        Return slot(c)
    End Function

    Friend Shared Function GetValue(c As Object, slot As Func(Of Object, Double)) As Double
        Return slot(c)
    End Function
End Class
