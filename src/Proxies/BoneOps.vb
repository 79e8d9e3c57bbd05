''' <summary>Calls of the form (GTA.Entity, GTA.Math.Vector3) As GTA.Math.Vector3.</summary>
Friend NotInheritable Class BoneOps
    ''' <summary>
    ''' Maps a position given relative to the entity into world coordinates. For example, an offset
    ''' of (0, 2, 0) gives the world point 2 units along the entity's local Y axis.
    ''' </summary>
    Friend Shared isg As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = Function(e, v) e.GetOffsetInWorldCoords(v)
    ''' <summary>
    ''' Every field from here down to Target starts as this same delegate, including the private
    ''' _OffsetPosition.
    ''' </summary>
    Friend Shared GetOffsetPositionTarget As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    Friend Shared GetOffsetSlot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    Friend Shared Key As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    Friend Shared OffsetHandler As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    ''' <summary>
    ''' This field is Private, so outside code can read it only through the parameterless
    ''' OffsetPosition function below and cannot reassign it. The three-argument OffsetPosition
    ''' further down is a separate overload.
    ''' </summary>
    Private Shared _OffsetPosition As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    ''' <summary>
    ''' Returns the delegate itself rather than the result of calling it. A caller then passes that
    ''' delegate as the slot argument to one of the forwarders below.
    ''' </summary>
    Friend Shared Function OffsetPosition() As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)
        Return _OffsetPosition
    End Function
    Friend Shared OffsetToWorld As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    Friend Shared Op As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    Friend Shared SecondSlot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    Friend Shared ToWorldOp As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    Friend Shared Token As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    Friend Shared Target As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = isg
    ''' <summary>
    ''' The inverse of isg: turns a world position into an offset relative to the entity. For an
    ''' entity that has not moved between the calls, ish(e, isg(e, v)) gives back v up to
    ''' floating-point rounding.
    ''' </summary>
    Friend Shared ish As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = Function(e, v) e.GetOffsetFromWorldCoords(v)
    ''' <summary>
    ''' Every field from here through OffsetFromWorld aliases ish. The names do not reliably show
    ''' direction: SecondSlot maps to world coordinates, while FirstSlot maps from world
    ''' coordinates.
    ''' </summary>
    Friend Shared GetOffsetFn As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish
    Friend Shared GetOffsetHandle As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish
    Friend Shared GetOffsetHandler As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish
    Friend Shared GetOffsetProc As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish
    Friend Shared OffsetSlot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish
    Friend Shared Slot1 As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish
    Friend Shared WorldToLocal As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish
    Friend Shared FirstSlot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish
    Friend Shared OffsetFromWorld As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3) = ish

    ''' <summary>
    ''' GetOffset, GetOffsetPosition, Invoke, Offset, OffsetPosition, Run, ToWorld, Transform and
    ''' isi all pass e and v to slot unchanged. The direction of the conversion comes only from the
    ''' slot, so ToWorld given an ish-based slot converts from world coordinates despite its name.
    ''' </summary>
    Friend Shared Function GetOffset(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function

    Friend Shared Function GetOffsetPosition(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function

    Friend Shared Function Invoke(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function

    Friend Shared Function Offset(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function

    Friend Shared Function OffsetPosition(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function

    Friend Shared Function Run(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function

    Friend Shared Function ToWorld(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function

    Friend Shared Function Transform(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function

    Friend Shared Function isi(e As GTA.Entity, v As GTA.Math.Vector3, slot As Func(Of GTA.Entity, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, v)
    End Function
End Class
