''' <summary>Calls of the form (Ped): clearing a ped's tasks (all, at once, secondary) and the writhe task.</summary>
Friend NotInheritable Class PedTasks2
    ''' <summary>
    ''' ClearToken, RunSecond, FallTask, Start, TargetA and kns copy this delegate at
    ''' initialization. It calls ClearAllImmediately, unlike ClearHandler, which calls ClearAll, and
    ''' RunFirst, which calls ClearSecondary.
    ''' </summary>
    Friend Shared ClearAllHandler As Action(Of GTA.Ped) = Sub(p As GTA.Ped) p.Task.ClearAllImmediately()
    Friend Shared ClearToken As Action(Of GTA.Ped) = ClearAllHandler
    Friend Shared RunSecond As Action(Of GTA.Ped) = ClearAllHandler
    Friend Shared RunFirst As Action(Of GTA.Ped) = Sub(p As GTA.Ped) p.Task.ClearSecondary()
    Friend Shared ClearHandler As Action(Of GTA.Ped) = Sub(p As GTA.Ped) p.Task.ClearAll()
    Friend Shared FallTask As Action(Of GTA.Ped) = ClearAllHandler
    ''' <summary>
    ''' Issues the TASK_WRITHE native with the player's current character, read at call time, as the
    ''' second argument, followed by the constants -1 and 0.
    ''' </summary>
    Friend Shared WritheTask As Action(Of GTA.Ped) = Sub(p As GTA.Ped) GTA.Native.Function.Call(GTA.Native.Hash.TASK_WRITHE, p, GTA.Game.Player.Character, -1, 0)
    Friend Shared Start As Action(Of GTA.Ped) = ClearAllHandler
    Friend Shared TargetA As Action(Of GTA.Ped) = ClearAllHandler
    Friend Shared Finish As Action(Of GTA.Ped) = ClearHandler
    Friend Shared TargetB As Action(Of GTA.Ped) = ClearHandler
    Friend Shared knm As Action(Of GTA.Ped) = ClearHandler
    Friend Shared knn As Action(Of GTA.Ped) = RunFirst
    Friend Shared kns As Action(Of GTA.Ped) = ClearAllHandler

    ''' <summary>
    ''' Clear, ClearAll, ClearTasks, Run and knu all run slot(p). The method name does not choose
    ''' how tasks are cleared; the slot does.
    ''' </summary>
    Friend Shared Sub Clear(p As GTA.Ped, slot As Action(Of GTA.Ped))
        slot(p)
    End Sub

    Friend Shared Sub ClearAll(p As GTA.Ped, slot As Action(Of GTA.Ped))
        slot(p)
    End Sub

    Friend Shared Sub ClearTasks(p As GTA.Ped, slot As Action(Of GTA.Ped))
        slot(p)
    End Sub

    Friend Shared Sub Run(p As GTA.Ped, slot As Action(Of GTA.Ped))
        slot(p)
    End Sub

    Friend Shared Sub knu(p As GTA.Ped, slot As Action(Of GTA.Ped))
        slot(p)
    End Sub
End Class
