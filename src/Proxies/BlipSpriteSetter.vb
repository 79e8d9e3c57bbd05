''' <summary>Calls of the form (Blip, BlipSprite): the Blip.Sprite setter.</summary>
Friend NotInheritable Class BlipSpriteSetter
    Friend Shared Target01 As Action(Of GTA.Blip, GTA.BlipSprite) = Sub(b, s) b.Sprite = s

    Friend Shared Sub Run(b As GTA.Blip, sprite As GTA.BlipSprite, slot As Action(Of GTA.Blip, GTA.BlipSprite))
        slot(b, sprite)
    End Sub
End Class
