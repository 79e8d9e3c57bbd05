''' <summary>Calls of the form (Integer) As GTA.Native.InputArgument.</summary>
Friend NotInheritable Class re
    ''' <summary>
    ''' Converts the Integer directly, with no widening step.
    ''' </summary>
    Friend Shared jrd As Func(Of Integer, GTA.Native.InputArgument) = Function(a) CType(a, GTA.Native.InputArgument)

    ''' <summary>
    ''' Returns the slot's conversion.
    ''' </summary>
    Friend Shared Function jre(a As Integer, slot As Func(Of Integer, GTA.Native.InputArgument)) As GTA.Native.InputArgument
        Return slot(a)
    End Function
End Class
