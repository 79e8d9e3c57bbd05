''' <summary>Calls of the form (Object) As String.</summary>
Friend NotInheritable Class Converter
    ''' <summary>
    ''' CType throws InvalidCastException when a is not an Exception. TextGetter, idi, DescribeOp,
    ''' Target01 and DescribeAction all hold this same delegate, copied when the class initializes.
    ''' </summary>
    Friend Shared ExceptionText As Func(Of Object, String) = Function(a) CType(a, Exception).Message
    Friend Shared ObjectText As Func(Of Object, String) = Function(a) CStr(a)
    Friend Shared idq As Func(Of Object, String) = Function(a) DirectCast(a, Global.Menu.ScriptHost.MenuItem).Text
    ''' <summary>
    ''' CStr runs first, then ToLower, which uses the current culture. Primary copies this delegate,
    ''' so text passed through Primary comes back lowercased.
    ''' </summary>
    Friend Shared idd As Func(Of Object, String) = Function(a) CStr(a).ToLower()
    Friend Shared ide As Func(Of Object, String) = Function(a) CType(a, IO.FileInfo).FullName
    Friend Shared Secondary As Func(Of Object, String) = ide ' the preset's full path, the form ModManager.FindByName matches (FilePath)
    ''' <summary>
    ''' Each call reads one line from the reader, so using this slot twice moves the stream forward
    ''' twice. ReadLine returns Nothing at the end of the stream.
    ''' </summary>
    Friend Shared ReaderSlot As Func(Of Object, String) = Function(a) CType(a, IO.StreamReader).ReadLine()
    Friend Shared TextGetter As Func(Of Object, String) = ExceptionText
    Friend Shared idi As Func(Of Object, String) = ExceptionText
    Friend Shared DescribeOp As Func(Of Object, String) = ExceptionText
    Friend Shared Target01 As Func(Of Object, String) = ExceptionText
    Friend Shared Primary As Func(Of Object, String) = idd
    Friend Shared DescribeAction As Func(Of Object, String) = ExceptionText
    Friend Shared ConvertSlot As Func(Of Object, String) = ObjectText
    Friend Shared TextSlot As Func(Of Object, String) = ObjectText
    Friend Shared LabelSlot As Func(Of Object, String) = ObjectText
    Friend Shared FileSlot As Func(Of Object, String) = ide

    ''' <summary>
    ''' Apply, Convert, Describe, Run, ToText and idx are identical: each returns slot(a) and adds
    ''' no checks. The result depends only on which field is passed as the slot.
    ''' </summary>
    Friend Shared Function Apply(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function Convert(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function Describe(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function ToText(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function idx(a As Object, slot As Func(Of Object, String)) As String
        Return slot(a)
    End Function
End Class
