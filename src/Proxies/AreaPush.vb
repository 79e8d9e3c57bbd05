''' <summary>Calls of the form (Integer, Double, Vector3, Double): Game.Animation.ShakeCameraNear(shakeType, amplitude, position, range), a camera shake felt near a position.</summary>
Friend NotInheritable Class AreaPush
    ''' <summary>
    ''' lao is bound with AddressOf straight to the shared ShakeCameraNear method. The four aliases
    ''' below copy this delegate when the class initializes and do not follow later reassignments of
    ''' lao.
    ''' </summary>
    Friend Shared lao As Action(Of Integer, Double, GTA.Math.Vector3, Double) = AddressOf Global.Game.Animation.ShakeCameraNear
    Friend Shared Slot1 As Action(Of Integer, Double, GTA.Math.Vector3, Double) = lao
    Friend Shared PushHandler As Action(Of Integer, Double, GTA.Math.Vector3, Double) = lao
    Friend Shared PushProc As Action(Of Integer, Double, GTA.Math.Vector3, Double) = lao
    Friend Shared PushSlot As Action(Of Integer, Double, GTA.Math.Vector3, Double) = lao

    ''' <summary>
    ''' lap, Invoke and Push are identical: each forwards shakeType, amplitude, position and range
    ''' unchanged to the slot it receives.
    ''' </summary>
    Friend Shared Sub lap(shakeType As Integer, amplitude As Double, position As GTA.Math.Vector3, range As Double, slot As Action(Of Integer, Double, GTA.Math.Vector3, Double))
        slot(shakeType, amplitude, position, range)
    End Sub

    Friend Shared Sub Invoke(shakeType As Integer, amplitude As Double, position As GTA.Math.Vector3, range As Double, slot As Action(Of Integer, Double, GTA.Math.Vector3, Double))
        slot(shakeType, amplitude, position, range)
    End Sub

    Friend Shared Sub Push(shakeType As Integer, amplitude As Double, position As GTA.Math.Vector3, range As Double, slot As Action(Of Integer, Double, GTA.Math.Vector3, Double))
        slot(shakeType, amplitude, position, range)
    End Sub
End Class
