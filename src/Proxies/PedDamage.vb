''' <summary>Calls of the form (PedContext, Ped, Integer, Ped, Boolean, Double): the character damages a ped.</summary>
Friend NotInheritable Class PedDamage
    ''' <summary>
    ''' DirectCast needs a PedContext, so any other object throws InvalidCastException. The ped,
    ''' amount, attacker, force flag and force value then go to ApplyDamage in the same order.
    ''' </summary>
    Friend Shared kmw As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = Sub(c, p, a, at, f, fl) DirectCast(c, App.PedBehaviorScript.PedContext).ApplyDamage(p, a, at, f, fl)
    ''' <summary>
    ''' kmx and the aliases after it copy kmw's reference at class initialization, so later
    ''' assignments to kmw do not reach them.
    ''' </summary>
    Friend Shared kmx As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = kmw
    Friend Shared Key As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = kmw
    Friend Shared Damage As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = kmw
    Friend Shared ApplyDamageHandler As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = kmw
    Friend Shared ApplyOp As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = kmw
    Friend Shared ApplySlot As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = kmw
    Friend Shared Target As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = kmw
    Friend Shared ApplyHandle As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double) = kmw

    ''' <summary>
    ''' This Apply and the Run, ApplyDamage, kmy and Invoke methods that follow all call the given
    ''' slot with the arguments unchanged.
    ''' </summary>
    Friend Shared Sub Apply(context As Object, ped As GTA.Ped, amount As Integer, attacker As GTA.Ped, applyForce As Boolean, force As Double, slot As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double))
        slot(context, ped, amount, attacker, applyForce, force)
    End Sub

    Friend Shared Sub Run(context As Object, ped As GTA.Ped, amount As Integer, attacker As GTA.Ped, applyForce As Boolean, force As Double, slot As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double))
        slot(context, ped, amount, attacker, applyForce, force)
    End Sub

    Friend Shared Sub ApplyDamage(context As Object, ped As GTA.Ped, amount As Integer, attacker As GTA.Ped, applyForce As Boolean, force As Double, slot As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double))
        slot(context, ped, amount, attacker, applyForce, force)
    End Sub

    Friend Shared Sub kmy(context As Object, ped As GTA.Ped, amount As Integer, attacker As GTA.Ped, applyForce As Boolean, force As Double, slot As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double))
        slot(context, ped, amount, attacker, applyForce, force)
    End Sub

    Friend Shared Sub Invoke(context As Object, ped As GTA.Ped, amount As Integer, attacker As GTA.Ped, applyForce As Boolean, force As Double, slot As Action(Of Object, GTA.Ped, Integer, GTA.Ped, Boolean, Double))
        slot(context, ped, amount, attacker, applyForce, force)
    End Sub

    ''' <summary>
    ''' Unlike the other Apply overload, this one reads kmw at call time, so replacing kmw changes
    ''' what it runs. Which overload a caller gets depends only on whether a slot argument is given.
    ''' </summary>
    Friend Shared Sub Apply(context As Object, ped As GTA.Ped, amount As Integer, attacker As GTA.Ped, applyForce As Boolean, force As Double)
        kmw(context, ped, amount, attacker, applyForce, force)
    End Sub
End Class
