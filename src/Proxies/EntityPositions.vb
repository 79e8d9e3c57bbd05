''' <summary>Calls of the form (Entity, Boolean) As Vector3: the native GET_ENTITY_COORDS(entity, alive). MotionPredictor is another name for this class.</summary>
Friend NotInheritable Class EntityPositions
    Friend Shared GetPositionSlot As Func(Of GTA.Entity, Boolean, GTA.Math.Vector3) = Function(e As GTA.Entity, alive As Boolean) GTA.Native.Function.Call(Of GTA.Math.Vector3)(GTA.Native.Hash.GET_ENTITY_COORDS, e, alive)
    Friend Shared PredictOp As Func(Of GTA.Entity, Boolean, GTA.Math.Vector3) = GetPositionSlot

    Friend Shared Function GetPosition(e As GTA.Entity, alive As Boolean, slot As Func(Of GTA.Entity, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, alive)
    End Function

    Friend Shared Function Predict(e As GTA.Entity, alive As Boolean, slot As Func(Of GTA.Entity, Boolean, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(e, alive)
    End Function
End Class
