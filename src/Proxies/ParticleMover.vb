''' <summary>Calls of the form (Integer, Vector3, Vector3): a looped particle effect is moved.</summary>
Friend NotInheritable Class ParticleMover
    ''' <summary>
    ''' Binds SetEffectOffset directly: the Integer is the handle of a looped effect, and the offset
    ''' and rotation follow it.
    ''' </summary>
    Friend Shared Target As Action(Of Integer, GTA.Math.Vector3, GTA.Math.Vector3) = AddressOf Game.Animation.SetEffectOffset
    ''' <summary>
    ''' Initialized after Target because shared initializers run in declaration order; placed before
    ''' Target it would copy Nothing.
    ''' </summary>
    Friend Shared SetOffsetHandle As Action(Of Integer, GTA.Math.Vector3, GTA.Math.Vector3) = Target

    ''' <summary>
    ''' Invoke and SetOffset behave alike: each forwards to the slot argument, not to the shared
    ''' fields.
    ''' </summary>
    Friend Shared Sub Invoke(handle As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Integer, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(handle, offset, rotation)
    End Sub

    Friend Shared Sub SetOffset(handle As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Integer, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(handle, offset, rotation)
    End Sub
End Class
