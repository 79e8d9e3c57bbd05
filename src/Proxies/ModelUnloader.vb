''' <summary>Calls of the form (Model): Model.Request().</summary>
Friend NotInheritable Class ModelUnloader
    ''' <summary>
    ''' DirectCast requires the argument to be a GTA.Model, so any other value throws
    ''' InvalidCastException; Request is called without a timeout.
    ''' </summary>
    Friend Shared iua As Action(Of Object) = Sub(m As Object) DirectCast(m, GTA.Model).Request()
    ''' <summary>
    ''' ApplyFn, ReleaseAction and RequestAccessor each copy the iua reference at type
    ''' initialisation, so assigning a new delegate to iua later leaves them unchanged.
    ''' </summary>
    Friend Shared ApplyFn As Action(Of Object) = iua
    Friend Shared ReleaseAction As Action(Of Object) = iua
    Friend Shared RequestAccessor As Action(Of Object) = iua

    ''' <summary>
    ''' Apply, Release, Request and iuc all just invoke the slot they are handed, so the slot alone
    ''' decides what happens to the model.
    ''' </summary>
    Friend Shared Sub Apply(m As Object, slot As Action(Of Object))
        slot(m)
    End Sub

    Friend Shared Sub Release(m As Object, slot As Action(Of Object))
        slot(m)
    End Sub

    Friend Shared Sub Request(m As Object, slot As Action(Of Object))
        slot(m)
    End Sub

    Friend Shared Sub iuc(m As Object, slot As Action(Of Object))
        slot(m)
    End Sub
End Class
