''' <summary>Calls of the form (Object) As GTA.Entity.</summary>
Friend NotInheritable Class PedAccess
    ''' <summary>
    ''' DirectCast requires a GrabAnimator, and GetTargetEntity's result is returned as is.
    ''' </summary>
    Friend Shared Character As Func(Of Object, GTA.Entity) = Function(o) DirectCast(o, Grabbing.GrabController.GrabAnimator).GetTargetEntity()

    Friend Shared Function Invoke(o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function
End Class
