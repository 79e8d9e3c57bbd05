''' <summary>Calls of the form (Integer) As String.</summary>
Friend NotInheritable Class HashLookup
    ''' <summary>
    ''' Prefixes the number with a hash sign by string concatenation, so 42 gives "#42" and 0 gives
    ''' "#0".
    ''' </summary>
    Friend Shared iag As Func(Of Integer, String) = Function(a) "#" & a
    ''' <summary>
    ''' CStr gives the bare number, so 42 becomes "42"; slots bound here differ from the iag ones
    ''' only by the missing hash sign.
    ''' </summary>
    Friend Shared NumberText As Func(Of Integer, String) = Function(a) CStr(a)
    ''' <summary>
    ''' Every field from here to Entries copies either iag or NumberText as the type initializes in
    ''' declaration order, so both sources must stay above them; later assignments to iag or
    ''' NumberText do not reach these copies.
    ''' </summary>
    Friend Shared Decoder As Func(Of Integer, String) = iag
    Friend Shared Table As Func(Of Integer, String) = iag
    Friend Shared StringTable As Func(Of Integer, String) = iag
    ''' <summary>
    ''' iah and the fields built from NumberText (NumberOp, SecondaryTable, NumberSlot, Formatter,
    ''' NumberResolver, NumberTarget, NumberTextHandle) give the plain form; all the rest give the
    ''' hash-prefixed form.
    ''' </summary>
    Friend Shared iah As Func(Of Integer, String) = NumberText
    Friend Shared Key As Func(Of Integer, String) = iag
    Friend Shared Text As Func(Of Integer, String) = iag
    Friend Shared Source As Func(Of Integer, String) = iag
    Friend Shared TextOp As Func(Of Integer, String) = iag
    Friend Shared NumberOp As Func(Of Integer, String) = NumberText
    Friend Shared PrimaryTable As Func(Of Integer, String) = iag
    Friend Shared SecondaryTable As Func(Of Integer, String) = NumberText
    Friend Shared TextDecoder As Func(Of Integer, String) = iag
    Friend Shared DecodeOp As Func(Of Integer, String) = iag
    Friend Shared LookupSlot As Func(Of Integer, String) = iag
    Friend Shared Token As Func(Of Integer, String) = iag
    Friend Shared GetStringHandler As Func(Of Integer, String) = iag
    Friend Shared GetTextFn As Func(Of Integer, String) = iag
    Friend Shared TextSlot As Func(Of Integer, String) = iag
    Friend Shared NumberSlot As Func(Of Integer, String) = NumberText
    Friend Shared GetTextHandler As Func(Of Integer, String) = iag
    Friend Shared Decode As Func(Of Integer, String) = iag
    Friend Shared TextTable As Func(Of Integer, String) = iag
    Friend Shared GetHandler As Func(Of Integer, String) = iag
    ''' <summary>
    ''' ModelNames looks nothing up: it yields the same "#"-prefixed number as iag.
    ''' </summary>
    Friend Shared ModelNames As Func(Of Integer, String) = iag
    Friend Shared GetStringTarget As Func(Of Integer, String) = iag
    Friend Shared StringCall As Func(Of Integer, String) = iag
    Friend Shared Formatter As Func(Of Integer, String) = NumberText
    Friend Shared TableSlot As Func(Of Integer, String) = iag
    Friend Shared TextResolver As Func(Of Integer, String) = iag
    Friend Shared NumberResolver As Func(Of Integer, String) = NumberText
    Friend Shared GetTextTarget As Func(Of Integer, String) = iag
    Friend Shared TextToken As Func(Of Integer, String) = iag
    Friend Shared Target As Func(Of Integer, String) = iag
    Friend Shared TableKey As Func(Of Integer, String) = iag
    Friend Shared GetTextProxy As Func(Of Integer, String) = iag
    Friend Shared GetStringProc As Func(Of Integer, String) = iag
    Friend Shared Target01 As Func(Of Integer, String) = iag
    Friend Shared TextTarget As Func(Of Integer, String) = iag
    Friend Shared NumberTarget As Func(Of Integer, String) = NumberText
    Friend Shared Reader As Func(Of Integer, String) = iag
    Friend Shared TextAccessor As Func(Of Integer, String) = iag
    Friend Shared GetTextHandle As Func(Of Integer, String) = iag
    Friend Shared NumberTextHandle As Func(Of Integer, String) = NumberText
    Friend Shared Slot1 As Func(Of Integer, String) = iag
    Friend Shared Data As Func(Of Integer, String) = iag
    Friend Shared TextSource As Func(Of Integer, String) = iag
    Friend Shared Entries As Func(Of Integer, String) = iag

    ''' <summary>
    ''' Get, GetString, GetText, Invoke, Lookup, Resolve, Run and iaj all pass the number straight
    ''' to the slot, so the format depends only on the field handed in; for example, Run(5,
    ''' Formatter) gives "5" and Run(5, Token) gives "#5".
    ''' </summary>
    Friend Shared Function [Get](a As Integer, slot As Func(Of Integer, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function GetString(a As Integer, slot As Func(Of Integer, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function GetText(a As Integer, slot As Func(Of Integer, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Integer, slot As Func(Of Integer, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function Lookup(a As Integer, slot As Func(Of Integer, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function Resolve(a As Integer, slot As Func(Of Integer, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function Run(a As Integer, slot As Func(Of Integer, String)) As String
        Return slot(a)
    End Function

    Friend Shared Function iaj(a As Integer, slot As Func(Of Integer, String)) As String
        Return slot(a)
    End Function

    ''' <summary>
    ''' The one-argument GetText overload skips the slot and always applies iag, read at call time,
    ''' so a reassigned iag reaches here but not the copied fields.
    ''' </summary>
    Friend Shared Function GetText(a As Integer) As String
        Return iag(a)
    End Function
End Class
