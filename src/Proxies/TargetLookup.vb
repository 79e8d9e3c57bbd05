''' <summary>Calls of the form (Object) As GTA.Entity.</summary>
Friend NotInheritable Class TargetLookup
    ''' <summary>
    ''' Field casts to GrabAnimator and Grabbed casts to GrabController. Both call GetTargetEntity,
    ''' so passing the wrong owner type throws InvalidCastException.
    ''' </summary>
    Friend Shared Field As Func(Of Object, GTA.Entity) = Function(o) DirectCast(o, Grabbing.GrabController.GrabAnimator).GetTargetEntity()
    Friend Shared Grabbed As Func(Of Object, GTA.Entity) = Function(o) DirectCast(o, Grabbing.GrabController).GetTargetEntity()

    Friend Shared Function Find(o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function

    ''' <summary>
    ''' The brackets let the keyword Get be used as a method name; it behaves exactly like Find.
    ''' </summary>
    Friend Shared Function [Get](o As Object, slot As Func(Of Object, GTA.Entity)) As GTA.Entity
        Return slot(o)
    End Function
End Class
