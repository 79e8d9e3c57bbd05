''' <summary>Calls of the form (TimeSpan) As Double.</summary>
Friend NotInheritable Class TimeSpanReader
    ''' <summary>
    ''' Reads the Seconds component, not the total: a 75 s span gives 15, and 3600 s gives 0. The
    ''' Integer is widened to Double, and negative spans give 0 to -59.
    ''' </summary>
    Friend Shared ige As Func(Of TimeSpan, Double) = Function(a) a.Seconds
    Friend Shared Handler As Func(Of TimeSpan, Double) = ige
    Friend Shared ReadSecondsHandler As Func(Of TimeSpan, Double) = ige

    ''' <summary>
    ''' Read, ReadSeconds and igf only invoke the slot passed in.
    ''' </summary>
    Friend Shared Function Read(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function ReadSeconds(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function igf(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function
End Class
