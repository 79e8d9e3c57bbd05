''' <summary>Calls of the form () As Boolean.</summary>
Friend NotInheritable Class ModelLoader
    ''' <summary>
    ''' ikm and the eight aliases through Readiness share one delegate bound to
    ''' Game.Animation.EffectsLoaded. EffectsLoaded below reads ikm at call time, so reassigning ikm
    ''' changes that method too.
    ''' </summary>
    Friend Shared ikm As Func(Of Boolean) = AddressOf Game.Animation.EffectsLoaded
    Friend Shared IsLoaded As Func(Of Boolean) = ikm
    Friend Shared ReadyHandler As Func(Of Boolean) = ikm
    Friend Shared LoadSlot As Func(Of Boolean) = ikm
    Friend Shared Loader As Func(Of Boolean) = ikm
    Friend Shared LoadAccessor As Func(Of Boolean) = ikm
    Friend Shared IsReadyHandle As Func(Of Boolean) = ikm
    Friend Shared IsReadySource As Func(Of Boolean) = ikm
    Friend Shared Readiness As Func(Of Boolean) = ikm
    ''' <summary>
    ''' The lambda calls TryStartup again on every invocation and caches no result.
    ''' </summary>
    Friend Shared IsActiveHandler As Func(Of Boolean) = Function() App.PedBehaviorScript.TryStartup()
    ''' <summary>
    ''' Returns True while the game screen is faded out.
    ''' </summary>
    Friend Shared BusyAction As Func(Of Boolean) = Function() GTA.Game.IsScreenFadedOut
    ''' <summary>
    ''' Target01 to Target03 are input checks bound once to Game.Animation members.
    ''' </summary>
    Friend Shared Target01 As Func(Of Boolean) = AddressOf Game.Animation.IsUsingGamepad
    Friend Shared Target02 As Func(Of Boolean) = AddressOf Game.Animation.IsMenuComboJustPressed
    Friend Shared Target03 As Func(Of Boolean) = AddressOf Game.Animation.IsAcceptJustPressed

    ''' <summary>
    ''' Run, iks, IsReady, Invoke, IsActive, Load and IsBusy all return what the slot returns. For
    ''' example, IsBusy(Target03) reports the accept press, not a busy state.
    ''' </summary>
    Friend Shared Function Run(slot As Func(Of Boolean)) As Boolean
        Return slot()
    End Function

    Friend Shared Function iks(slot As Func(Of Boolean)) As Boolean
        Return slot()
    End Function

    Friend Shared Function IsReady(slot As Func(Of Boolean)) As Boolean
        Return slot()
    End Function

    Friend Shared Function Invoke(slot As Func(Of Boolean)) As Boolean
        Return slot()
    End Function

    Friend Shared Function IsActive(slot As Func(Of Boolean)) As Boolean
        Return slot()
    End Function

    Friend Shared Function Load(slot As Func(Of Boolean)) As Boolean
        Return slot()
    End Function

    Friend Shared Function IsBusy(slot As Func(Of Boolean)) As Boolean
        Return slot()
    End Function

    ''' <summary>
    ''' Uses the shared ikm field instead of a slot parameter.
    ''' </summary>
    Friend Shared Function EffectsLoaded() As Boolean
        Return ikm()
    End Function
End Class
