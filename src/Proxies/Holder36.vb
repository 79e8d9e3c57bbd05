''' <summary>Calls of the form (Integer, Integer, Integer).</summary>
Friend NotInheritable Class Holder36
    ''' <summary>
    ''' The three integers reach Incidents.AddBoneDraw in the order given.
    ''' </summary>
    Friend Shared Holder36Slot01 As Action(Of Integer, Integer, Integer) = Sub(a, b, c) Global.Menu.ScriptHost.Incidents.AddBoneDraw(a, b, c)
    ''' <summary>
    ''' Slot02 holds the same delegate instance as Slot01, so it must stay below Slot01's
    ''' initializer or it would be Nothing.
    ''' </summary>
    Friend Shared Holder36Slot02 As Action(Of Integer, Integer, Integer) = Holder36Slot01

    ''' <summary>
    ''' Invoke, Run and ltn behave identically; each forwards a, b and c to the slot.
    ''' </summary>
    Friend Shared Sub Invoke(a As Integer, b As Integer, c As Integer, slot As Action(Of Integer, Integer, Integer))
        slot(a, b, c)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub Run(a As Integer, b As Integer, c As Integer, slot As Action(Of Integer, Integer, Integer))
        slot(a, b, c)
    End Sub

    ''' <summary>
    ''' Same as Invoke.
    ''' </summary>
    Friend Shared Sub ltn(a As Integer, b As Integer, c As Integer, slot As Action(Of Integer, Integer, Integer))
        slot(a, b, c)
    End Sub
End Class
