''' <summary>Calls of the form (Object, GTA.Entity) As GTA.Math.Vector3.</summary>
Friend NotInheritable Class BoneRelay
    ''' <summary>
    ''' Casts o to GrabController, throwing InvalidCastException for any other type, and returns its
    ''' GetBonePosition result for entity e.
    ''' </summary>
    Friend Shared khc As Func(Of Object, GTA.Entity, GTA.Math.Vector3) = Function(o, e) DirectCast(o, Grabbing.GrabController).GetBonePosition(e)

    Friend Shared Function khd(o As Object, e As GTA.Entity, slot As Func(Of Object, GTA.Entity, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(o, e)
    End Function
End Class
