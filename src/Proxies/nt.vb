''' <summary>Calls of the form (Vector3, Color, Single, Single): a light.</summary>
Friend NotInheritable Class nt
    Friend Shared jfn As Action(Of GTA.Math.Vector3, System.Drawing.Color, Single, Single) = AddressOf GTA.World.DrawLightWithRange

    Friend Shared Sub jfo(position As GTA.Math.Vector3, color As System.Drawing.Color, range As Single, intensity As Single, slot As Action(Of GTA.Math.Vector3, System.Drawing.Color, Single, Single))
        slot(position, color, range, intensity)
    End Sub
End Class
