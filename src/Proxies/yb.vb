''' <summary>Calls of the form (Integer, Vector3, Vector3): Game.Animation.SetEffectOffset(handle, offset, rotation).</summary>
Friend NotInheritable Class yb
    Friend Shared klp As Action(Of Integer, GTA.Math.Vector3, GTA.Math.Vector3) = AddressOf Global.Game.Animation.SetEffectOffset

    Friend Shared Sub klq(handle As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Integer, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(handle, offset, rotation)
    End Sub
End Class
