''' <summary>Calls of the form (TimeSpan) As Double.</summary>
Friend NotInheritable Class TimeSpanMath
    ''' <summary>
    ''' TotalSeconds is the whole span as a fractional count: a span of 1500 ms gives 1.5.
    ''' </summary>
    Friend Shared PartTarget As Func(Of TimeSpan, Double) = Function(a) a.TotalSeconds
    ''' <summary>
    ''' TotalMilliseconds of the same 1500 ms span gives 1500.0, so picking between the two
    ''' delegates changes results by a factor of 1000. Unlike the Milliseconds component, it is not
    ''' limited to 0 to 999.
    ''' </summary>
    Friend Shared TotalCall As Func(Of TimeSpan, Double) = Function(a) a.TotalMilliseconds
    ''' <summary>
    ''' Aliases copy their delegate at class initialisation. Only iax, Seconds, TotalSeconds and
    ''' SecondsHandler take PartTarget and yield seconds; every other alias in this class yields
    ''' milliseconds. Seconds here means total seconds, not the 0 to 59 component that
    ''' TimeSpanReader.ige reads.
    ''' </summary>
    Friend Shared iax As Func(Of TimeSpan, Double) = PartTarget
    Friend Shared iaw As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalGetter As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalMillisecondsSlot As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared MillisecondsDelegate As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared Key As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared MillisecondsHandler As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalOp As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalMillisecondsProxy As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalMillisecondsProc As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalMillisecondsCall As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalMillisecondsOp As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalMillisecondsHandler As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared Token As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared Handler As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared MeasureSlot As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared GetMillisecondsHandle As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalRef As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared DefaultTarget As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared Op As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalTarget As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared MillisecondsAccessor As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared GetTotalMillisecondsHandle As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared Slot1 As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalMillisecondsSource As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared MillisecondsReader As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared Milliseconds As Func(Of TimeSpan, Double) = TotalCall
    ''' <summary>
    ''' Seconds gives fractional total seconds: 90 s gives 90.0, not 30.
    ''' </summary>
    Friend Shared Seconds As Func(Of TimeSpan, Double) = PartTarget
    Friend Shared TotalMillisecondsFn As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared Source As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalHandler As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalMillisecondsTarget As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared MillisecondsCall As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared TotalSeconds As Func(Of TimeSpan, Double) = PartTarget
    Friend Shared Slot As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared MillisecondsSlot As Func(Of TimeSpan, Double) = TotalCall
    Friend Shared SecondsHandler As Func(Of TimeSpan, Double) = PartTarget

    ''' <summary>
    ''' Every method in this class only calls the slot it is given on the span, so Apply, Total and
    ''' GetMilliseconds return the same number for the same slot. The unit depends only on which
    ''' field is passed.
    ''' </summary>
    Friend Shared Function Apply(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Compute(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function GetMilliseconds(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function GetTotal(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function GetTotalMilliseconds(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Measure(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    ''' <summary>
    ''' Part does no splitting of its own; with PartTarget it returns total seconds, and with
    ''' TotalCall it returns milliseconds.
    ''' </summary>
    Friend Shared Function Part(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Run(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function Total(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function TotalMilliseconds(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function

    Friend Shared Function iay(a As TimeSpan, slot As Func(Of TimeSpan, Double)) As Double
        Return slot(a)
    End Function
End Class
