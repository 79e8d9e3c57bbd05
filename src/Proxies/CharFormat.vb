''' <summary>Calls of the form (Char) As String.</summary>
Friend NotInheritable Class CharFormat
    Friend Shared kbh As Func(Of Char, String) = Function(a) CStr(a)

    Friend Shared Function kbi(a As Char, slot As Func(Of Char, String)) As String
        Return slot(a)
    End Function
End Class
