''' <summary>Calls of the form (String, String, Boolean) As Integer.</summary>
Friend NotInheritable Class NativeInput
    ''' <summary>
    ''' Uses Visual Basic's runtime string comparison: a negative, zero or positive result means a
    ''' sorts before, equal to, or after b. True selects case-insensitive text comparison, so
    ''' ("abc", "ABC", True) gives 0, while False compares binary values. Nothing compares as an
    ''' empty string.
    ''' </summary>
    Friend Shared CompareTarget As Func(Of String, String, Boolean, Integer) = Function(a, b, c) Microsoft.VisualBasic.CompilerServices.Operators.CompareString(a, b, c)
    ''' <summary>
    ''' ibg through CompareSlot are copies of CompareTarget.
    ''' </summary>
    Friend Shared ibg As Func(Of String, String, Boolean, Integer) = CompareTarget
    Friend Shared Comparer As Func(Of String, String, Boolean, Integer) = CompareTarget
    Friend Shared Comparison As Func(Of String, String, Boolean, Integer) = CompareTarget
    Friend Shared Token As Func(Of String, String, Boolean, Integer) = CompareTarget
    Friend Shared CompareSlot As Func(Of String, String, Boolean, Integer) = CompareTarget

    ''' <summary>
    ''' Compare and ibh pass a, b and c straight to slot.
    ''' </summary>
    Friend Shared Function Compare(a As String, b As String, c As Boolean, slot As Func(Of String, String, Boolean, Integer)) As Integer
        Return slot(a, b, c)
    End Function

    Friend Shared Function ibh(a As String, b As String, c As Boolean, slot As Func(Of String, String, Boolean, Integer)) As Integer
        Return slot(a, b, c)
    End Function
End Class
