''' <summary>Calls of the form () As Date.</summary>
Friend NotInheritable Class Clock
    ''' <summary>
    ''' DateTime.Now is read on each invocation, not once at initialisation, so repeated calls
    ''' return advancing local times.
    ''' </summary>
    Friend Shared NowTarget As Func(Of Date) = Function() DateTime.Now
    ''' <summary>
    ''' Every field below starts from NowTarget, which works because shared initialisers run in
    ''' declaration order. Each holds its own reference, so replacing NowTarget at run time does not
    ''' redirect them.
    ''' </summary>
    Friend Shared GetNowCall As Func(Of Date) = NowTarget
    Friend Shared ias As Func(Of Date) = NowTarget
    Friend Shared NowGetter As Func(Of Date) = NowTarget
    Friend Shared Source As Func(Of Date) = NowTarget
    Friend Shared Key As Func(Of Date) = NowTarget
    Friend Shared Current As Func(Of Date) = NowTarget
    Friend Shared GetTimeOp As Func(Of Date) = NowTarget
    Friend Shared TimeOp As Func(Of Date) = NowTarget
    Friend Shared GameTime As Func(Of Date) = NowTarget
    Friend Shared NowOp As Func(Of Date) = NowTarget
    Friend Shared NowHandler As Func(Of Date) = NowTarget
    Friend Shared GetNowSlot As Func(Of Date) = NowTarget
    Friend Shared Token As Func(Of Date) = NowTarget
    Friend Shared NowSlot As Func(Of Date) = NowTarget
    Friend Shared NowSource As Func(Of Date) = NowTarget
    Friend Shared TimeAction As Func(Of Date) = NowTarget
    Friend Shared NowCall As Func(Of Date) = NowTarget
    Friend Shared TimeSource As Func(Of Date) = NowTarget
    Friend Shared Handler As Func(Of Date) = NowTarget
    Friend Shared CurrentTime As Func(Of Date) = NowTarget
    Friend Shared NowFn As Func(Of Date) = NowTarget
    Friend Shared Slot As Func(Of Date) = NowTarget
    Friend Shared NowHandle As Func(Of Date) = NowTarget
    Friend Shared GetNowProxy As Func(Of Date) = NowTarget
    Friend Shared GetNowProc As Func(Of Date) = NowTarget
    Friend Shared Target01 As Func(Of Date) = NowTarget
    Friend Shared GetNowHandle As Func(Of Date) = NowTarget
    Friend Shared NowRef As Func(Of Date) = NowTarget
    Friend Shared NowAccessor As Func(Of Date) = NowTarget
    Friend Shared Slot1 As Func(Of Date) = NowTarget
    Friend Shared TimeReader As Func(Of Date) = NowTarget

    ''' <summary>
    ''' All eight readers below do the same thing: invoke the supplied slot with no arguments and
    ''' return its Date. Passing another Func(Of Date) changes the time returned without touching
    ''' this class, and a Nothing slot throws NullReferenceException.
    ''' </summary>
    Friend Shared Function GetNow(slot As Func(Of Date)) As Date
        Return slot()
    End Function

    Friend Shared Function GetTime(slot As Func(Of Date)) As Date
        Return slot()
    End Function

    Friend Shared Function Invoke(slot As Func(Of Date)) As Date
        Return slot()
    End Function

    Friend Shared Function Now(slot As Func(Of Date)) As Date
        Return slot()
    End Function

    Friend Shared Function Read(slot As Func(Of Date)) As Date
        Return slot()
    End Function

    Friend Shared Function ReadTime(slot As Func(Of Date)) As Date
        Return slot()
    End Function

    Friend Shared Function Run(slot As Func(Of Date)) As Date
        Return slot()
    End Function

    ''' <summary>
    ''' iat behaves exactly like GetNow and the other readers above.
    ''' </summary>
    Friend Shared Function iat(slot As Func(Of Date)) As Date
        Return slot()
    End Function
End Class
