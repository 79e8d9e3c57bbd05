''' <summary>Calls of the form (Object, Object) As Boolean.</summary>
Friend NotInheritable Class EntityComparer
    ''' <summary>
    ''' VB allows = between class instances only through an overloaded operator. This comparison
    ''' therefore uses the equality GTA.Entity defines, not reference identity of the two Object
    ''' arguments. Both arguments must convert to GTA.Entity.
    ''' </summary>
    Friend Shared AreSameHandler As Func(Of Object, Object, Boolean) = Function(a, b) CType(a, GTA.Entity) = CType(b, GTA.Entity)
    ''' <summary>
    ''' The arguments are used in reverse order: Relates(a, b) asks whether b is in combat against
    ''' a. So Relates(player, guard) is True when the guard is fighting the player. Both arguments
    ''' must be GTA.Ped.
    ''' </summary>
    Friend Shared Relates As Func(Of Object, Object, Boolean) = Function(a, b) CType(b, GTA.Ped).IsInCombatAgainst(CType(a, GTA.Ped))
    ''' <summary>
    ''' Every field from here to AreSameToken copies AreSameHandler at type initialization.
    ''' Assigning a new delegate to AreSameHandler later does not change these copies, which keep
    ''' the original delegate.
    ''' </summary>
    Friend Shared iml As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared DefaultMode As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared SameOp As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared Comparer As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared EntityEquals As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared PedEquals As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared EqualFunc As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared EqualCall As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared AreSameHandle As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared SameRef As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared AreEqualHandle As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared IsEqual As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared SameCheck As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared Comparison As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared Handler As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared Op As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared Token As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared SameFn As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared MatchesTarget As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared EqualsSlot As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared [Default] As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared Matches As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared Slot As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared DefaultKey As Func(Of Object, Object, Boolean) = AreSameHandler
    Friend Shared AreSameToken As Func(Of Object, Object, Boolean) = AreSameHandler

    ''' <summary>
    ''' All eight functions return slot(a, b) unchanged, and the function name does not choose the
    ''' test. For example, IsNear(a, b, Relates) and AreEqual(a, b, Relates) both run the combat
    ''' check.
    ''' </summary>
    Friend Shared Function AreEqual(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function AreSame(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Compare(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Equal(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Invoke(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function IsNear(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    Friend Shared Function Same(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' imp works like the others: a Nothing slot throws NullReferenceException before any cast
    ''' inside the delegate runs.
    ''' </summary>
    Friend Shared Function imp(a As Object, b As Object, slot As Func(Of Object, Object, Boolean)) As Boolean
        Return slot(a, b)
    End Function
End Class
