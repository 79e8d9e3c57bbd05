''' <summary>Calls of the form (System.Windows.Forms.Keys) As Boolean.</summary>
Friend NotInheritable Class KeyStates
    ''' <summary>
    ''' Polls whether a key is currently held through Game.IsKeyPressed; the seven fields below copy
    ''' this delegate during initialization, so all of them start out identical.
    ''' </summary>
    Friend Shared iny As Func(Of System.Windows.Forms.Keys, Boolean) = Function(a) GTA.Game.IsKeyPressed(a)
    ''' <summary>
    ''' A key that stays down reads True on every poll, not only on the first one.
    ''' </summary>
    Friend Shared HeldSlot As Func(Of System.Windows.Forms.Keys, Boolean) = iny
    Friend Shared PressedSlot As Func(Of System.Windows.Forms.Keys, Boolean) = iny
    Friend Shared IsKeyDownHandler As Func(Of System.Windows.Forms.Keys, Boolean) = iny
    Friend Shared DownRoute As Func(Of System.Windows.Forms.Keys, Boolean) = iny
    Friend Shared IsDownHandler As Func(Of System.Windows.Forms.Keys, Boolean) = iny
    Friend Shared Handler As Func(Of System.Windows.Forms.Keys, Boolean) = iny
    Friend Shared IsPressedHandler As Func(Of System.Windows.Forms.Keys, Boolean) = iny

    ''' <summary>
    ''' Check, IsDown, IsKeyDown, IsPressed and ioa share one body that passes the key to the slot;
    ''' the slot decides the test, not the wrapper's name.
    ''' </summary>
    Friend Shared Function Check(a As System.Windows.Forms.Keys, slot As Func(Of System.Windows.Forms.Keys, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function IsDown(a As System.Windows.Forms.Keys, slot As Func(Of System.Windows.Forms.Keys, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function IsKeyDown(a As System.Windows.Forms.Keys, slot As Func(Of System.Windows.Forms.Keys, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function IsPressed(a As System.Windows.Forms.Keys, slot As Func(Of System.Windows.Forms.Keys, Boolean)) As Boolean
        Return slot(a)
    End Function

    Friend Shared Function ioa(a As System.Windows.Forms.Keys, slot As Func(Of System.Windows.Forms.Keys, Boolean)) As Boolean
        Return slot(a)
    End Function
End Class
