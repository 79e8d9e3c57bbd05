''' <summary>Calls of the form (Blip, BlipColor): the Blip.Color setter.</summary>
Friend NotInheritable Class BlipColorSetter
    Friend Shared Target01 As Action(Of GTA.Blip, GTA.BlipColor) = Sub(b, c) b.Color = c

    Friend Shared Sub Run(b As GTA.Blip, color As GTA.BlipColor, slot As Action(Of GTA.Blip, GTA.BlipColor))
        slot(b, color)
    End Sub
End Class
