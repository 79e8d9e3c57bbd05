''' <summary>Calls of the form (PedContext, Entity, Bone) [As Boolean]: PedContext.AttachRagdoll(victim, bone), the victim held at the prop on the attacker's hand.</summary>
Friend NotInheritable Class Holder32
    Friend Shared Holder32Slot01 As Func(Of Object, GTA.Entity, GTA.Bone, Boolean) = Function(c, v, b) DirectCast(c, App.PedBehaviorScript.PedContext).AttachRagdoll(v, b)

    Friend Shared Function Invoke(context As Object, victim As GTA.Entity, bone As GTA.Bone, slot As Func(Of Object, GTA.Entity, GTA.Bone, Boolean)) As Boolean
        Return slot(context, victim, bone)
    End Function
End Class
