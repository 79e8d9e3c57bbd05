''' <summary>Calls of the form (Integer) As Integer: the money of a character (-1 the current one).</summary>
Friend NotInheritable Class Holder16
    Friend Shared Holder16Slot01 As Func(Of Integer, Integer) = AddressOf Game.Animation.GetMoney

    Friend Shared Function lqp(character As Integer, slot As Func(Of Integer, Integer)) As Integer
        Return slot(character)
    End Function
End Class
