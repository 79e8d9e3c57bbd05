''' <summary>Calls of the form (Tasks, Ped, Integer): Tasks.FightAgainst(target, duration).</summary>
Friend NotInheritable Class ForceApplier
    ''' <summary>
    ''' Calls FightAgainst with the target and duration, whatever the class name suggests; ApplyRef
    ''' copies this reference.
    ''' </summary>
    Friend Shared Handler As Action(Of GTA.Tasks, GTA.Ped, Integer) = Sub(tasks As GTA.Tasks, target As GTA.Ped, duration As Integer) tasks.FightAgainst(target, duration)
    Friend Shared ApplyRef As Action(Of GTA.Tasks, GTA.Ped, Integer) = Handler

    ''' <summary>
    ''' Forwards to the slot given, not necessarily Handler.
    ''' </summary>
    Friend Shared Sub Apply(tasks As GTA.Tasks, target As GTA.Ped, duration As Integer, slot As Action(Of GTA.Tasks, GTA.Ped, Integer))
        slot(tasks, target, duration)
    End Sub
End Class
