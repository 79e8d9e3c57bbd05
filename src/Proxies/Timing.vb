''' <summary>Calls of the form (Integer): Script.Wait(Integer).</summary>
Friend NotInheritable Class Timing
    Friend Shared kkm As Action(Of Integer) = Sub(ms As Integer) GTA.Script.Wait(ms)

    Friend Shared Sub kkn(ms As Integer, slot As Action(Of Integer))
        slot(ms)
    End Sub
End Class
