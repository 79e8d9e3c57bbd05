''' <summary>Calls of the form (DateTime, TimeSpan) As DateTime.</summary>
Friend NotInheritable Class TimerFactory
    ''' <summary>
    ''' Moves the time forward by the span: 10:00:00 plus 90 s gives 10:01:30. A negative span moves
    ''' it back, and a result outside DateTime's range throws ArgumentOutOfRangeException.
    ''' </summary>
    Friend Shared Add As Func(Of DateTime, TimeSpan, DateTime) = Function(t, s) t.Add(s)
    ''' <summary>
    ''' Moves the time back by the span. The three aliases below copy this delegate once, at class
    ''' initialisation.
    ''' </summary>
    Friend Shared jqj As Func(Of DateTime, TimeSpan, DateTime) = Function(t, s) t.Subtract(s)
    Friend Shared SubtractDelegate As Func(Of DateTime, TimeSpan, DateTime) = jqj
    Friend Shared SubtractSpanProxy As Func(Of DateTime, TimeSpan, DateTime) = jqj
    Friend Shared Shifter As Func(Of DateTime, TimeSpan, DateTime) = jqj

    ''' <summary>
    ''' Run, SubtractSpan, Shift and jql differ only in name: the direction comes from the slot, so
    ''' Shift with Add moves forward.
    ''' </summary>
    Friend Shared Function Run(time As DateTime, span As TimeSpan, slot As Func(Of DateTime, TimeSpan, DateTime)) As DateTime
        Return slot(time, span)
    End Function

    Friend Shared Function SubtractSpan(time As DateTime, span As TimeSpan, slot As Func(Of DateTime, TimeSpan, DateTime)) As DateTime
        Return slot(time, span)
    End Function

    Friend Shared Function Shift(time As DateTime, span As TimeSpan, slot As Func(Of DateTime, TimeSpan, DateTime)) As DateTime
        Return slot(time, span)
    End Function

    Friend Shared Function jql(time As DateTime, span As TimeSpan, slot As Func(Of DateTime, TimeSpan, DateTime)) As DateTime
        Return slot(time, span)
    End Function
End Class
