''' <summary>Calls of the form (Integer) As Boolean: True once in n calls at random.</summary>
Friend NotInheritable Class RandomChance
    ''' <summary>
    ''' OneIn, RollProxy and RollHandler copy this same delegate, so all four fields call
    ''' Game.Animation.OneIn until one of them is reassigned.
    ''' </summary>
    Friend Shared jls As Func(Of Integer, Boolean) = AddressOf Game.Animation.OneIn
    Friend Shared OneIn As Func(Of Integer, Boolean) = jls
    Friend Shared RollProxy As Func(Of Integer, Boolean) = jls
    Friend Shared RollHandler As Func(Of Integer, Boolean) = jls

    ''' <summary>
    ''' Invoke, Roll and jlw all run whichever slot they are given with n, not the fields above.
    ''' </summary>
    Friend Shared Function Invoke(n As Integer, slot As Func(Of Integer, Boolean)) As Boolean
        Return slot(n)
    End Function

    Friend Shared Function Roll(n As Integer, slot As Func(Of Integer, Boolean)) As Boolean
        Return slot(n)
    End Function

    Friend Shared Function jlw(n As Integer, slot As Func(Of Integer, Boolean)) As Boolean
        Return slot(n)
    End Function
End Class
