''' <summary>Calls of the form (ModEntry, String, Integer, Vector3, Vector3): ModEntry.AddProperty(model, bone, offset, rotation).</summary>
Friend NotInheritable Class EntityFactory
    ''' <summary>
    ''' DirectCast does no conversion, so e must be a ModEntry at run time. The other four values
    ''' reach AddProperty in the same order.
    ''' </summary>
    Friend Shared kko As Action(Of Object, String, Integer, GTA.Math.Vector3, GTA.Math.Vector3) = Sub(e As Object, m As String, b As Integer, o As GTA.Math.Vector3, r As GTA.Math.Vector3) DirectCast(e, Menu2.ModManager.ModEntry).AddProperty(m, b, o, r)

    ''' <summary>
    ''' kkp adds nothing of its own; it forwards all five values to slot, whether that is kko or
    ''' another delegate of this shape.
    ''' </summary>
    Friend Shared Sub kkp(entry As Object, modelName As String, boneIndex As Integer, offset As GTA.Math.Vector3, rotation As GTA.Math.Vector3, slot As Action(Of Object, String, Integer, GTA.Math.Vector3, GTA.Math.Vector3))
        slot(entry, modelName, boneIndex, offset, rotation)
    End Sub
End Class
