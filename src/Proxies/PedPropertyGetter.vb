''' <summary>Calls of the form (Object) As Object.</summary>
Friend NotInheritable Class PedPropertyGetter
    ''' <summary>
    ''' Calls the protected Object.MemberwiseClone through reflection, giving a shallow copy of the
    ''' same runtime type whose reference fields still point at the originals. Nothing makes GetType
    ''' throw NullReferenceException.
    ''' </summary>
    Friend Shared OwnerTarget As Func(Of Object, Object) = Function(a) a.GetType().GetMethod("MemberwiseClone", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(a, Nothing)
    ''' <summary>
    ''' Returns ActiveSpecialAttack for a PedContext, and Handler shares this instance.
    ''' </summary>
    Friend Shared GetAttackCall As Func(Of Object, Object) = Function(a) DirectCast(a, Global.App.PedBehaviorScript.PedContext).ActiveSpecialAttack()
    Friend Shared Handler As Func(Of Object, Object) = GetAttackCall

    Friend Shared Function GetAttack(a As Object, slot As Func(Of Object, Object)) As Object
        Return slot(a)
    End Function

    Friend Shared Function GetValue(a As Object, slot As Func(Of Object, Object)) As Object
        Return slot(a)
    End Function
End Class
