''' <summary>Calls of the form (Integer, Integer) As Integer.</summary>
Friend NotInheritable Class IndexPicker
    ''' <summary>
    ''' Returns the smaller value, so (3, 7) gives 3; BeforeLast below returns the larger value, 7.
    ''' </summary>
    Friend Shared AfterFirst As Func(Of Integer, Integer, Integer) = Function(a, b) Math.Min(a, b)
    Friend Shared BeforeLast As Func(Of Integer, Integer, Integer) = Function(a, b) Math.Max(a, b)

    Friend Shared Function Pick(a As Integer, b As Integer, slot As Func(Of Integer, Integer, Integer)) As Integer
        Return slot(a, b)
    End Function
End Class
