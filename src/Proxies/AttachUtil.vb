''' <summary>Calls of the form (Entity, Vector3, Integer, Boolean): SET_ENTITY_ROTATION.</summary>
Friend NotInheritable Class AttachUtil
    ''' <summary>
    ''' _Apply splits the rotation vector into X, Y and Z and passes them to SET_ENTITY_ROTATION,
    ''' followed by order and the Boolean. The entity becomes a native argument through the
    ''' library's conversion.
    ''' </summary>
    Private Shared _Apply As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = Sub(e, r, o, p) GTA.Native.Function.Call(GTA.Native.Hash.SET_ENTITY_ROTATION, e, r.X, r.Y, r.Z, o, p)
    ''' <summary>
    ''' The parameterless Apply returns the current private delegate. The five-argument Apply sub
    ''' below is a separate overload that calls whatever slot it is given.
    ''' </summary>
    Friend Shared Function Apply() As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean)
        Return _Apply
    End Function
    Friend Shared ApplyProc As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    ''' <summary>
    ''' _Attach starts as the same delegate as _Apply but is its own field. Only Attach() reads it,
    ''' and the public aliases below copy _Apply, not _Attach.
    ''' </summary>
    Private Shared _Attach As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    Friend Shared Function Attach() As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean)
        Return _Attach
    End Function
    ''' <summary>
    ''' Shared fields initialize in declaration order, so each alias here gets _Apply's delegate.
    ''' Moving one above _Apply's declaration would leave it Nothing.
    ''' </summary>
    Friend Shared AttachHandler As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    Friend Shared AttachSlot As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    Friend Shared PlaceCall As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    Friend Shared SetPosition As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    Friend Shared SetRotationHandler As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    Friend Shared Slot1 As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    Friend Shared Target As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply
    Friend Shared kjv As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean) = _Apply

    ''' <summary>
    ''' Apply, Attach, Invoke, Place, Run, SetRotation and kjw all forward their four values to slot
    ''' in the same order. order and p5 reach the native untouched.
    ''' </summary>
    Friend Shared Sub Apply(e As GTA.Entity, rotation As GTA.Math.Vector3, order As Integer, p5 As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean))
        slot(e, rotation, order, p5)
    End Sub

    Friend Shared Sub Attach(e As GTA.Entity, rotation As GTA.Math.Vector3, order As Integer, p5 As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean))
        slot(e, rotation, order, p5)
    End Sub

    Friend Shared Sub Invoke(e As GTA.Entity, rotation As GTA.Math.Vector3, order As Integer, p5 As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean))
        slot(e, rotation, order, p5)
    End Sub

    Friend Shared Sub Place(e As GTA.Entity, rotation As GTA.Math.Vector3, order As Integer, p5 As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean))
        slot(e, rotation, order, p5)
    End Sub

    Friend Shared Sub Run(e As GTA.Entity, rotation As GTA.Math.Vector3, order As Integer, p5 As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean))
        slot(e, rotation, order, p5)
    End Sub

    Friend Shared Sub SetRotation(e As GTA.Entity, rotation As GTA.Math.Vector3, order As Integer, p5 As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean))
        slot(e, rotation, order, p5)
    End Sub

    Friend Shared Sub kjw(e As GTA.Entity, rotation As GTA.Math.Vector3, order As Integer, p5 As Boolean, slot As Action(Of GTA.Entity, GTA.Math.Vector3, Integer, Boolean))
        slot(e, rotation, order, p5)
    End Sub
End Class
