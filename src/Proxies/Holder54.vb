''' <summary>Calls of the form (FieldInfo, Object, Object) with no result.</summary>
Friend NotInheritable Class Holder54
    Friend Shared Holder54Slot01 As Action(Of Reflection.FieldInfo, Object, Object) = Sub(f, target, value) f.SetValue(target, value)

    Friend Shared Sub Invoke(f As Reflection.FieldInfo, target As Object, value As Object, slot As Action(Of Reflection.FieldInfo, Object, Object))
        slot(f, target, value)
    End Sub
End Class
