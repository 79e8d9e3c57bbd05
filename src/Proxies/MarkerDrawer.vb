''' <summary>Calls of the form (Vector3, Vector3, Color, Single, Single, Single, Single, Single): World.DrawSpotLight.</summary>
Friend NotInheritable Class MarkerDrawer
    ''' <summary>
    ''' Matches World.DrawSpotLight parameter for parameter, so a field of this type can point at
    ''' that method or at any replacement with the same eight arguments.
    ''' </summary>
    Friend Delegate Sub SpotLightDrawer(position As GTA.Math.Vector3, direction As GTA.Math.Vector3, color As System.Drawing.Color, distance As Single, brightness As Single, roundness As Single, radius As Single, fadeout As Single)

    ''' <summary>
    ''' This is the default target. Reassigning this shared field reroutes every caller that passes
    ''' DrawFunc to Draw.
    ''' </summary>
    Friend Shared DrawFunc As SpotLightDrawer = AddressOf GTA.World.DrawSpotLight

    Friend Shared Sub Draw(position As GTA.Math.Vector3, direction As GTA.Math.Vector3, color As System.Drawing.Color, distance As Single, brightness As Single, roundness As Single, radius As Single, fadeout As Single, slot As SpotLightDrawer)
        ' Forwards all eight arguments unchanged and in order to the given delegate. A Nothing
        ' slot throws NullReferenceException before anything is drawn.
        slot(position, direction, color, distance, brightness, roundness, radius, fadeout)
    End Sub
End Class
