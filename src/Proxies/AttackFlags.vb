''' <summary>Calls of the form (Object, Integer) As Boolean.</summary>
Friend NotInheritable Class AttackFlags
    ' Whether the ped's attack profile offers the attack.
    Friend Shared ProfileHandler As Func(Of Object, Integer, Boolean) = Function(p, id) DirectCast(p, Game.Animation.AttackProfile).HasFlag(id)
    ' Whether the context's candidate state for the attack is flagged.
    Friend Shared ContextHandler As Func(Of Object, Integer, Boolean) = Function(c, id) DirectCast(c, App.PedBehaviorScript.PedContext).GetEntryFlag(id)
    Friend Shared CheckA As Func(Of Object, Integer, Boolean) = Function(c, ms) DirectCast(c, App.PedBehaviorScript.PedContext).HasTimedOut(ms)

    Friend Shared Function HasFlag(o As Object, value As Integer, slot As Func(Of Object, Integer, Boolean)) As Boolean
        Return slot(o, value)
    End Function

    Friend Shared Function Invoke(o As Object, value As Integer, slot As Func(Of Object, Integer, Boolean)) As Boolean
        Return slot(o, value)
    End Function
End Class
