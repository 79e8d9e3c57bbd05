''' <summary>Calls of the form (AttackProfile) As Task(Of Object): the saved choice of the panel.</summary>
Friend NotInheritable Class ResultReader
    Friend Shared Read As Func(Of Object, System.Threading.Tasks.Task(Of Object)) = Function(p) DirectCast(p, Game.Animation.AttackProfile).ReadAsync()

    Friend Shared Function Invoke(profile As Object, slot As Func(Of Object, System.Threading.Tasks.Task(Of Object))) As System.Threading.Tasks.Task(Of Object)
        Return slot(profile)
    End Function
End Class
