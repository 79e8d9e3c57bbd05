''' <summary>Calls of the form (Vector3, TDecalTypes, Double x7): a decal on the ground.</summary>
Friend NotInheritable Class DecalEmitter
    ''' <summary>
    ''' The next four fields copy this delegate when the class initializes, so they stay bound to
    ''' Game.Animation.AddDecal even if jue is assigned a new delegate later.
    ''' </summary>
    Friend Shared jue As Action(Of GTA.Math.Vector3, Game.Animation.TDecalTypes, Double, Double, Double, Double, Double, Double, Double) = AddressOf Game.Animation.AddDecal
    Friend Shared AddDecalHandler As Action(Of GTA.Math.Vector3, Game.Animation.TDecalTypes, Double, Double, Double, Double, Double, Double, Double) = jue
    Friend Shared AddDecalHandle As Action(Of GTA.Math.Vector3, Game.Animation.TDecalTypes, Double, Double, Double, Double, Double, Double, Double) = jue
    Friend Shared EmitHandle As Action(Of GTA.Math.Vector3, Game.Animation.TDecalTypes, Double, Double, Double, Double, Double, Double, Double) = jue
    Friend Shared Emission As Action(Of GTA.Math.Vector3, Game.Animation.TDecalTypes, Double, Double, Double, Double, Double, Double, Double) = jue

    ''' <summary>
    ''' Arguments go to the slot unchanged and in this order: position, type, width, height,
    ''' timeout, alpha, then r, g and b. Swapping two Double arguments still compiles but changes
    ''' the decal.
    ''' </summary>
    Friend Shared Sub AddDecal(position As GTA.Math.Vector3, type As Game.Animation.TDecalTypes, width As Double, height As Double, timeout As Double, alpha As Double, r As Double, g As Double, b As Double, slot As Action(Of GTA.Math.Vector3, Game.Animation.TDecalTypes, Double, Double, Double, Double, Double, Double, Double))
        slot(position, type, width, height, timeout, alpha, r, g, b)
    End Sub

    ''' <summary>
    ''' juf has the same body as the slot-taking AddDecal overload, so it makes no difference which
    ''' one a caller uses.
    ''' </summary>
    Friend Shared Sub juf(position As GTA.Math.Vector3, type As Game.Animation.TDecalTypes, width As Double, height As Double, timeout As Double, alpha As Double, r As Double, g As Double, b As Double, slot As Action(Of GTA.Math.Vector3, Game.Animation.TDecalTypes, Double, Double, Double, Double, Double, Double, Double))
        slot(position, type, width, height, timeout, alpha, r, g, b)
    End Sub

    ''' <summary>
    ''' Emit is a third identical forwarder; it adds no checks of its own.
    ''' </summary>
    Friend Shared Sub Emit(position As GTA.Math.Vector3, type As Game.Animation.TDecalTypes, width As Double, height As Double, timeout As Double, alpha As Double, r As Double, g As Double, b As Double, slot As Action(Of GTA.Math.Vector3, Game.Animation.TDecalTypes, Double, Double, Double, Double, Double, Double, Double))
        slot(position, type, width, height, timeout, alpha, r, g, b)
    End Sub

    ''' <summary>
    ''' This overload reads jue each time it is called instead of taking a slot. Reassigning jue
    ''' therefore redirects this overload, while AddDecalHandler, AddDecalHandle, EmitHandle and
    ''' Emission keep the original AddDecal target.
    ''' </summary>
    Friend Shared Sub AddDecal(position As GTA.Math.Vector3, type As Game.Animation.TDecalTypes, width As Double, height As Double, timeout As Double, alpha As Double, r As Double, g As Double, b As Double)
        jue(position, type, width, height, timeout, alpha, r, g, b)
    End Sub
End Class
