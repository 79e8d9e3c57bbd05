''' <summary>Calls of the form (Model, Vector3, Boolean, Boolean) As Prop: World.CreateProp(Model, Vector3, dynamic, placeOnGround).</summary>
Friend NotInheritable Class PropFactory
    ''' <summary>
    ''' Casts the boxed model back with DirectCast, so m must hold a GTA.Model; any other type
    ''' raises InvalidCastException before World.CreateProp runs.
    ''' </summary>
    Friend Shared kai As Func(Of Object, GTA.Math.Vector3, Boolean, Boolean, GTA.Prop) = Function(m As Object, p As GTA.Math.Vector3, d As Boolean, g As Boolean) GTA.World.CreateProp(DirectCast(m, GTA.Model), p, d, g)
    ''' <summary>
    ''' CreateFn and Create copy the reference held in kai when the class initialises, so assigning
    ''' kai later leaves both of them unchanged.
    ''' </summary>
    Friend Shared CreateFn As Func(Of Object, GTA.Math.Vector3, Boolean, Boolean, GTA.Prop) = kai
    Friend Shared Create As Func(Of Object, GTA.Math.Vector3, Boolean, Boolean, GTA.Prop) = kai

    Friend Shared Function Invoke(m As Object, p As GTA.Math.Vector3, dynamic As Boolean, placeOnGround As Boolean, slot As Func(Of Object, GTA.Math.Vector3, Boolean, Boolean, GTA.Prop)) As GTA.Prop
        Return slot(m, p, dynamic, placeOnGround)
    End Function

    Friend Shared Function kaj(m As Object, p As GTA.Math.Vector3, dynamic As Boolean, placeOnGround As Boolean, slot As Func(Of Object, GTA.Math.Vector3, Boolean, Boolean, GTA.Prop)) As GTA.Prop
        Return slot(m, p, dynamic, placeOnGround)
    End Function
End Class
