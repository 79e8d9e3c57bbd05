''' <summary>Calls of the form (Object) As String: Conversions.ToString(Object).</summary>
Friend NotInheritable Class TextFormatter
    ''' <summary>
    ''' Conversions.ToString applies Visual Basic conversion rules, so a boxed Integer 42 becomes
    ''' "42".
    ''' </summary>
    Friend Shared itr As Func(Of Object, String) = Function(o As Object) Microsoft.VisualBasic.CompilerServices.Conversions.ToString(o)
    ''' <summary>
    ''' AsTextTarget, FormatAction, FormatSlot and Target01 copy itr at initialization and must stay
    ''' below it.
    ''' </summary>
    Friend Shared AsTextTarget As Func(Of Object, String) = itr
    Friend Shared FormatAction As Func(Of Object, String) = itr
    Friend Shared FormatSlot As Func(Of Object, String) = itr
    Friend Shared Target01 As Func(Of Object, String) = itr

    ''' <summary>
    ''' AsText, Format, Run and its are identical forwarders to the slot.
    ''' </summary>
    Friend Shared Function AsText(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function

    Friend Shared Function Format(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function

    Friend Shared Function Run(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function

    Friend Shared Function its(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function
End Class
