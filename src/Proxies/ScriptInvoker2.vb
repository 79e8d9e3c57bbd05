''' <summary>Calls of the form (Object, Boolean) As Boolean: the overlay's request (Incidents.Connect), grab checks and a context flag.</summary>
Friend NotInheritable Class ScriptInvoker2
    ''' <summary>
    ''' DirectCast to Incidents means an object of any other type throws InvalidCastException, while
    ''' Nothing passes the cast and fails when Connect is called on it.
    ''' </summary>
    Friend Shared RunTarget As Func(Of Object, Boolean, Boolean) = Function(o As Object, v As Boolean) DirectCast(o, Menu.ScriptHost.Incidents).Connect(v)
    Friend Shared InvokeHandler As Func(Of Object, Boolean, Boolean) = Function(o As Object, v As Boolean) DirectCast(o, Grabbing.GrabController).ValidateGrab(v)
    ''' <summary>
    ''' Copies the delegate held by InvokeHandler at type initialization. Shared initializers run in
    ''' declaration order, so this field must stay below InvokeHandler or it would be Nothing, and a
    ''' later change to InvokeHandler does not reach it.
    ''' </summary>
    Friend Shared Prepare As Func(Of Object, Boolean, Boolean) = InvokeHandler
    Friend Shared Op As Func(Of Object, Boolean, Boolean) = Function(o As Object, v As Boolean) DirectCast(o, Grabbing.GrabController.GrabAnimator).CanStartGrab(v)
    Friend Shared BusyCall As Func(Of Object, Boolean, Boolean) = Function(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext).ApplyFlag(v)
    ''' <summary>
    ''' Copies BusyCall once, under the same ordering rule as Prepare.
    ''' </summary>
    Friend Shared jjn As Func(Of Object, Boolean, Boolean) = BusyCall
    Friend Shared Handler As Func(Of Object, Boolean, Boolean) = Function(o As Object, v As Boolean) DirectCast(o, App.PedBehaviorScript.PedContext).PlayAttackAnimation(v)

    ''' <summary>
    ''' The caller picks the target by passing one of the fields above as slot; Run and jjq behave
    ''' identically.
    ''' </summary>
    Friend Shared Function Invoke(o As Object, value As Boolean, slot As Func(Of Object, Boolean, Boolean)) As Boolean
        Return slot(o, value)
    End Function

    Friend Shared Function Run(o As Object, value As Boolean, slot As Func(Of Object, Boolean, Boolean)) As Boolean
        Return slot(o, value)
    End Function

    Friend Shared Function jjq(o As Object, value As Boolean, slot As Func(Of Object, Boolean, Boolean)) As Boolean
        Return slot(o, value)
    End Function
End Class
