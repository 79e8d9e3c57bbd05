''' <summary>Calls of the form (GTA.Ped, Global.Game.Animation.TPainType).</summary>
Friend NotInheritable Class PainPlayer
    ''' <summary>
    ''' Wraps Game.Animation.PlayPain in a lambda, so the ped and pain type pass through unchanged.
    ''' </summary>
    Friend Shared PlayHandler As Action(Of GTA.Ped, Global.Game.Animation.TPainType) = Sub(p, t) Global.Game.Animation.PlayPain(p, t)
    ''' <summary>
    ''' Copies the delegate reference during shared initialization, so assigning PlayHandler later
    ''' leaves this field on the old target.
    ''' </summary>
    Friend Shared PlayPain As Action(Of GTA.Ped, Global.Game.Animation.TPainType) = PlayHandler

    Friend Shared Sub Invoke(ped As GTA.Ped, pain As Global.Game.Animation.TPainType, slot As Action(Of GTA.Ped, Global.Game.Animation.TPainType))
        slot(ped, pain)
    End Sub

    Friend Shared Sub Play(ped As GTA.Ped, pain As Global.Game.Animation.TPainType, slot As Action(Of GTA.Ped, Global.Game.Animation.TPainType))
        slot(ped, pain)
    End Sub
End Class
