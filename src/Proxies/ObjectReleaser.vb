''' <summary>Calls of the form (Object) As Integer: Marshal.ReleaseComObject for a COM object (the stand-in's graph is a plain object, which has nothing to release).</summary>
Friend NotInheritable Class ObjectReleaser
    Friend Shared ReleaseSlot As Func(Of Object, Integer) = Function(o As Object) If(o IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(o), Runtime.InteropServices.Marshal.ReleaseComObject(o), 0)

    Friend Shared Function Release(o As Object, slot As Func(Of Object, Integer)) As Integer
        Return slot(o)
    End Function
End Class
