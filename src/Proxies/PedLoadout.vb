''' <summary>Calls of the form (ModEntry, Ped, Boolean x4, Integer) As Boolean: ModEntry.AttachProps, the preset put on the ped.</summary>
Friend NotInheritable Class PedLoadout
    ''' <summary>
    ''' Casts to ModEntry and returns the Boolean from AttachProps, with the ped and the five
    ''' remaining arguments kept in order.
    ''' </summary>
    Friend Shared ApplyCall As Func(Of Object, GTA.Ped, Boolean, Boolean, Boolean, Boolean, Integer, Boolean) = Function(en, p, r, s, w, rp, d) DirectCast(en, Menu2.ModManager.ModEntry).AttachProps(p, r, s, w, rp, d)

    Friend Shared Function Apply(entry As Object, ped As GTA.Ped, refresh As Boolean, settle As Boolean, waitAfter As Boolean, releasePlayer As Boolean, delay As Integer, slot As Func(Of Object, GTA.Ped, Boolean, Boolean, Boolean, Boolean, Integer, Boolean)) As Boolean
        Return slot(entry, ped, refresh, settle, waitAfter, releasePlayer, delay)
    End Function

    ''' <summary>
    ''' Without a slot, this overload uses ApplyCall as it stands at call time, so reassigning
    ''' ApplyCall changes what it runs.
    ''' </summary>
    Friend Shared Function Apply(entry As Object, ped As GTA.Ped, refresh As Boolean, settle As Boolean, waitAfter As Boolean, releasePlayer As Boolean, delay As Integer) As Boolean
        Return ApplyCall(entry, ped, refresh, settle, waitAfter, releasePlayer, delay)
    End Function
End Class
