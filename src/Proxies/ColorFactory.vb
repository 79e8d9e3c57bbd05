''' <summary>Calls of the form () As System.Drawing.Color.</summary>
Friend NotInheritable Class ColorFactory
    Friend Shared Handler As Func(Of System.Drawing.Color) = Function() System.Drawing.Color.White
    Friend Shared HighlightTarget As Func(Of System.Drawing.Color) = Function() System.Drawing.Color.Black
    Friend Shared iep As Func(Of System.Drawing.Color) = Function() System.Drawing.Color.Gray
    ''' <summary>
    ''' ien, DefaultColor and CreateHandler copy Handler and so yield White, while ieq copies
    ''' HighlightTarget and yields Black. These copies are fixed at initialisation and do not follow
    ''' later reassignment of their sources.
    ''' </summary>
    Friend Shared ien As Func(Of System.Drawing.Color) = Handler
    Friend Shared ieq As Func(Of System.Drawing.Color) = HighlightTarget
    Friend Shared DefaultColor As Func(Of System.Drawing.Color) = Handler
    Friend Shared CreateHandler As Func(Of System.Drawing.Color) = Handler

    Friend Shared Function Create(slot As Func(Of System.Drawing.Color)) As System.Drawing.Color
        Return slot()
    End Function

    Friend Shared Function GetColor(slot As Func(Of System.Drawing.Color)) As System.Drawing.Color
        Return slot()
    End Function

    Friend Shared Function iet(slot As Func(Of System.Drawing.Color)) As System.Drawing.Color
        Return slot()
    End Function

    ''' <summary>
    ''' Unlike the other readers, this takes no slot and reads DefaultColor directly. Reassigning
    ''' DefaultColor therefore changes the marker colour for every caller; the default is White.
    ''' </summary>
    Friend Shared Function GetMarkerColor() As System.Drawing.Color
        Return DefaultColor()
    End Function
End Class
