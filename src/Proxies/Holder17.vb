''' <summary>Calls of the form (Integer, Integer): sets the money of a character (-1 the current one).</summary>
Friend NotInheritable Class Holder17
    Friend Shared Holder17Slot01 As Action(Of Integer, Integer) = AddressOf Game.Animation.SetMoney

    Friend Shared Sub lqr(amount As Integer, character As Integer, slot As Action(Of Integer, Integer))
        slot(amount, character)
    End Sub
End Class
