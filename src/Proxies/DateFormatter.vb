''' <summary>Calls of the form (Date) As Integer: date parts (second, millisecond, day, month, year).</summary>
Friend NotInheritable Class DateFormatter
    Friend Shared PartA As Func(Of Date, Integer) = Function(d As Date) d.Second
    Friend Shared PartB As Func(Of Date, Integer) = Function(d As Date) d.Millisecond
    Friend Shared PartC As Func(Of Date, Integer) = Function(d As Date) d.Day
    Friend Shared PartD As Func(Of Date, Integer) = Function(d As Date) d.Month
    Friend Shared PartE As Func(Of Date, Integer) = Function(d As Date) d.Year

    Friend Shared Function Part(d As Date, slot As Func(Of Date, Integer)) As Integer
        Return slot(d)
    End Function
End Class
