''' <summary>Calls of the form (Boolean): stops the gameplay camera's shaking.</summary>
Friend NotInheritable Class ControlHelper
    ''' <summary>
    ''' Bound with AddressOf to the shared StopGameplayCamShaking. Enable and SetEnabledHandle copy
    ''' it, so whatever their names, they pass the Boolean on as the stop-immediately flag.
    ''' </summary>
    Friend Shared ijk As Action(Of Boolean) = AddressOf Game.Animation.StopGameplayCamShaking
    Friend Shared Enable As Action(Of Boolean) = ijk
    Friend Shared SetEnabledHandle As Action(Of Boolean) = ijk

    Friend Shared Sub ijm(stopImmediately As Boolean, slot As Action(Of Boolean))
        slot(stopImmediately)
    End Sub

    Friend Shared Sub Run(stopImmediately As Boolean, slot As Action(Of Boolean))
        slot(stopImmediately)
    End Sub

    Friend Shared Sub SetEnabled(stopImmediately As Boolean, slot As Action(Of Boolean))
        slot(stopImmediately)
    End Sub
End Class
