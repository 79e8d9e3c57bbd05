''' <summary>Calls of the form (Model, Model) As Boolean: Model equality.</summary>
Friend NotInheritable Class Holder07
    Friend Shared Holder07Slot01 As Func(Of GTA.Model, GTA.Model, Boolean) = Function(a As GTA.Model, b As GTA.Model) a = b

    Friend Shared Function lmq(a As GTA.Model, b As GTA.Model, slot As Func(Of GTA.Model, GTA.Model, Boolean)) As Boolean
        Return slot(a, b)
    End Function
End Class
