''' <summary>Calls of the form (Boolean) As Boolean: PedBehaviorScript.TryStartup.</summary>
Friend NotInheritable Class InputQuery
    Friend Shared Handler As Func(Of Boolean, Boolean) = AddressOf App.PedBehaviorScript.TryStartup

    Friend Shared Function Query(value As Boolean, slot As Func(Of Boolean, Boolean)) As Boolean
        Return slot(value)
    End Function
End Class
