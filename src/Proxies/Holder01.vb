''' <summary>Calls of the form (Incidents) As String: the overlay's request addresses, expected reply and ini key names.</summary>
Friend NotInheritable Class Holder01
    ''' <summary>
    ''' Each slot casts its argument to Incidents with DirectCast, so an object of another type
    ''' throws InvalidCastException, then calls a single method and returns its text unchanged.
    ''' </summary>
    Friend Shared Holder01Slot01 As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadDescription()
    Friend Shared Holder01Slot13 As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadPath()
    Friend Shared Holder01Slot14 As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadSummary()
    Friend Shared Holder01Slot15 As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadHeader()
    Friend Shared Holder01Slot16 As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadFooter()
    Friend Shared Holder01Slot17 As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadCaption()
    Friend Shared Holder01Slot18 As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).LoadNotes()
    ''' <summary>
    ''' Slot19 shares Slot01's delegate, so both return LoadDescription; it must stay below Slot01
    ''' because shared field initializers run in declaration order.
    ''' </summary>
    Friend Shared Holder01Slot19 As Func(Of Object, String) = Holder01Slot01
    ''' <summary>
    ''' Slot20 alone calls ReadStatusText; every other slot here calls one of the Load methods.
    ''' </summary>
    Friend Shared Holder01Slot20 As Func(Of Object, String) = Function(o As Object) DirectCast(o, Menu.ScriptHost.Incidents).ReadStatusText()

    ''' <summary>
    ''' GetText, Read and lkr are interchangeable, since each only runs the slot on the object.
    ''' </summary>
    Friend Shared Function GetText(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function

    Friend Shared Function Read(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function

    Friend Shared Function lkr(o As Object, slot As Func(Of Object, String)) As String
        Return slot(o)
    End Function
End Class
