''' <summary>Calls of the form (Object) As Boolean.</summary>
Friend NotInheritable Class BoolHelper
    ''' <summary>
    ''' Uses VB's CBool conversion: Nothing gives False, and any nonzero number such as 2 or -1
    ''' gives True. Strings such as "True" or "0" are parsed, and a value with no Boolean conversion
    ''' throws InvalidCastException.
    ''' </summary>
    Friend Shared ijy As Func(Of Object, Boolean) = Function(a) CBool(a)
    Friend Shared Evaluate As Func(Of Object, Boolean) = ijy
    Friend Shared ConvertAccessor As Func(Of Object, Boolean) = ijy
    Friend Shared ConvertAction As Func(Of Object, Boolean) = ijy
    Friend Shared ToBooleanHandler As Func(Of Object, Boolean) = ijy
    Friend Shared ConvertSlot As Func(Of Object, Boolean) = ijy
    Friend Shared Converter As Func(Of Object, Boolean) = ijy
    Friend Shared BoolSlot As Func(Of Object, Boolean) = ijy

    ''' <summary>
    ''' Check, Convert, ToBool, ToBoolean and ijz each just invoke slot, so the conversion rules
    ''' above hold only when slot is ijy or one of its copies.
    ''' </summary>
    Friend Shared Function Check(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function Convert(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function ToBool(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function ToBoolean(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function ijz(a As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(a)
    End Function
End Class
