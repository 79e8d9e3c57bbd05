''' <summary>Calls of the form (PedContext, Boolean, Double) As Boolean: PedContext.PlayAnimation, the hover stance clips.</summary>
Friend NotInheritable Class ScriptUtil
    Friend Shared SetState As Func(Of Object, Boolean, Double, Boolean) = Function(c As Object, clip As Boolean, ratio As Double) DirectCast(c, App.PedBehaviorScript.PedContext).PlayAnimation(clip, ratio)

    Friend Shared Function Invoke(c As Object, clip As Boolean, ratio As Double, slot As Func(Of Object, Boolean, Double, Boolean)) As Boolean
        Return slot(c, clip, ratio)
    End Function
End Class
