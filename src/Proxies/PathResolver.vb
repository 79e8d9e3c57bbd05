''' <summary>Calls of the form () As Random: a new random generator.</summary>
Friend NotInheritable Class PathResolver
    ''' <summary>
    ''' Builds a fresh Random on every call instead of sharing one, so no generator state carries
    ''' across calls.
    ''' </summary>
    Friend Shared jpz As Func(Of Random) = Function() New Random()
    Friend Shared CurrentTarget As Func(Of Random) = jpz
    Friend Shared GetFn As Func(Of Random) = jpz

    ''' <summary>
    ''' Current, Get and jqa all invoke the passed slot and return its generator.
    ''' </summary>
    Friend Shared Function Current(slot As Func(Of Random)) As Random
        Return slot()
    End Function

    Friend Shared Function [Get](slot As Func(Of Random)) As Random
        Return slot()
    End Function

    Friend Shared Function jqa(slot As Func(Of Random)) As Random
        Return slot()
    End Function
End Class
