''' <summary>Calls of the form (Ped, TPainType): Game.Animation.PlayPain. PainSounds is another name for this class.</summary>
Friend NotInheritable Class PainEffects
    Friend Shared ApplySlot As Action(Of GTA.Ped, Global.Game.Animation.TPainType) = AddressOf Global.Game.Animation.PlayPain
    Friend Shared PlayPainHandler As Action(Of GTA.Ped, Global.Game.Animation.TPainType) = ApplySlot

    Friend Shared Sub Apply(ped As GTA.Ped, pain As Global.Game.Animation.TPainType, slot As Action(Of GTA.Ped, Global.Game.Animation.TPainType))
        slot(ped, pain)
    End Sub

    Friend Shared Sub PlayPain(ped As GTA.Ped, pain As Global.Game.Animation.TPainType, slot As Action(Of GTA.Ped, Global.Game.Animation.TPainType))
        slot(ped, pain)
    End Sub
End Class
