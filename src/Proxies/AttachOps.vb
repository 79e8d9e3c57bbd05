''' <summary>Calls of the form (AttachedProp, Ped): ModEntry.AttachedProp.AttachToPed(ped).</summary>
Friend NotInheritable Class AttachOps
    ''' <summary>
    ''' lai casts prop to ModEntry.AttachedProp and attaches it to ped. Any other object throws
    ''' InvalidCastException.
    ''' </summary>
    Friend Shared lai As Action(Of Object, GTA.Ped) = Sub(p As Object, ped As GTA.Ped) DirectCast(p, Menu2.ModManager.ModEntry.AttachedProp).AttachToPed(ped)

    Friend Shared Sub laj(prop As Object, ped As GTA.Ped, slot As Action(Of Object, GTA.Ped))
        slot(prop, ped)
    End Sub
End Class
