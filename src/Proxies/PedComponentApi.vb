''' <summary>Calls of the form (Ped, pedDrawableID, Short, Short, Integer): sets a ped's component variation.</summary>
Friend NotInheritable Class PedComponentApi
    Friend Shared DefaultDrawableFlags As Action(Of GTA.Ped, Game.Animation.pedDrawableID, Integer, Integer, Integer) = AddressOf Game.Animation.SetPedComponentVariation

    Friend Shared Sub ApplyPedDrawable(ped As GTA.Ped, component As Game.Animation.pedDrawableID, drawable As Integer, texture As Integer, palette As Integer, slot As Action(Of GTA.Ped, Game.Animation.pedDrawableID, Integer, Integer, Integer))
        slot(ped, component, drawable, texture, palette)
    End Sub
End Class
