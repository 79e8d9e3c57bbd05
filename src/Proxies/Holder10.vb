''' <summary>Calls of the form (Crowds) As Boolean: the crowd's flags that leave the player out of picks.</summary>
Friend NotInheritable Class Holder10
    Friend Shared Holder10Slot19 As Func(Of Object, Boolean) = Function(crowds As Object) DirectCast(crowds, PedTracking.PedSystem.Crowds).SparesPlayerFromEnemies()
    Friend Shared Holder10Slot20 As Func(Of Object, Boolean) = Function(crowds As Object) DirectCast(crowds, PedTracking.PedSystem.Crowds).SparesPlayerFromKillers()

    Friend Shared Function Read(crowds As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(crowds)
    End Function

    Friend Shared Function Invoke(crowds As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(crowds)
    End Function
End Class
