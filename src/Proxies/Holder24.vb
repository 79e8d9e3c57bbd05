''' <summary>Calls of the form (StateBase, Boolean, Double) As Vector3: StateBase.ComputeDestination.</summary>
Friend NotInheritable Class Holder24
    ''' <summary>
    ''' The state is cast to StateBase, and adjust and scale go to ComputeDestination unchanged; the
    ''' Vector3 it returns is handed back as is.
    ''' </summary>
    Friend Shared Holder24Slot01 As Func(Of Object, Boolean, Double, GTA.Math.Vector3) = Function(s, adjust, scale) DirectCast(s, App.PedBehaviorScript.PedContext.StateBase).ComputeDestination(adjust, scale)

    ''' <summary>
    ''' Invoke, lrf, GetPosition, InvokeSlot01 and Run all do the same thing: they call the given
    ''' slot with the same three arguments and return its Vector3.
    ''' </summary>
    Friend Shared Function Invoke(s As Object, adjust As Boolean, scale As Double, slot As Func(Of Object, Boolean, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(s, adjust, scale)
    End Function

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Function lrf(s As Object, adjust As Boolean, scale As Double, slot As Func(Of Object, Boolean, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(s, adjust, scale)
    End Function

    ''' <summary>
    ''' Same as Invoke; the name does not limit which slot can be passed.
    ''' </summary>
    Friend Shared Function GetPosition(s As Object, adjust As Boolean, scale As Double, slot As Func(Of Object, Boolean, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(s, adjust, scale)
    End Function

    ''' <summary>
    ''' Same as Invoke; runs whatever slot it is given, not only Slot01.
    ''' </summary>
    Friend Shared Function InvokeSlot01(s As Object, adjust As Boolean, scale As Double, slot As Func(Of Object, Boolean, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(s, adjust, scale)
    End Function

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Function Run(s As Object, adjust As Boolean, scale As Double, slot As Func(Of Object, Boolean, Double, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(s, adjust, scale)
    End Function
End Class
