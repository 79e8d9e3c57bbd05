''' <summary>Calls of the form (Object) As GTA.Entity.</summary>
Friend NotInheritable Class TargetProxy
    ''' <summary>
    ''' Casts to GrabController and returns its target entity; it does the same work as
    ''' TargetLookup.Grabbed.
    ''' </summary>
    Friend Shared GetTargetFn As Func(Of Object, GTA.Entity) = Function(o) DirectCast(o, Grabbing.GrabController).GetTargetEntity()

    Friend Shared Function GetTarget(o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function
End Class
