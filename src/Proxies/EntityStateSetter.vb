''' <summary>Calls of the form (Object, Boolean, Boolean).</summary>
Friend NotInheritable Class EntityStateSetter
    ''' <summary>
    ''' Calls the SET_ENTITY_COLLISION native on a, converted to Entity with CType, and passes b and
    ''' c unchanged as its two flags. Every alias below copies this delegate at type initialization,
    ''' so all of them make the same call and none follows a later reassignment of iui.
    ''' </summary>
    Friend Shared iui As Action(Of Object, Boolean, Boolean) = Sub(a, b, c) GTA.Native.Function.Call(GTA.Native.Hash.SET_ENTITY_COLLISION, CType(a, GTA.Entity), b, c)
    Friend Shared ApplySlot As Action(Of Object, Boolean, Boolean) = iui
    Friend Shared ApplyCall As Action(Of Object, Boolean, Boolean) = iui
    Friend Shared StateCall As Action(Of Object, Boolean, Boolean) = iui
    Friend Shared SetStateOp As Action(Of Object, Boolean, Boolean) = iui
    Friend Shared StateAccessor As Action(Of Object, Boolean, Boolean) = iui
    Friend Shared SetAction As Action(Of Object, Boolean, Boolean) = iui
    Friend Shared Op As Action(Of Object, Boolean, Boolean) = iui
    Friend Shared Handler As Action(Of Object, Boolean, Boolean) = iui
    Friend Shared ApplyHandler As Action(Of Object, Boolean, Boolean) = iui

    ''' <summary>
    ''' Apply, Run, [Set], SetState and iuk are identical: the slot passed decides the call, and the
    ''' arguments keep their order a, b, c.
    ''' </summary>
    Friend Shared Sub Apply(a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub

    Friend Shared Sub Run(a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub

    Friend Shared Sub [Set](a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub

    Friend Shared Sub SetState(a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub

    Friend Shared Sub iuk(a As Object, b As Boolean, c As Boolean, slot As Action(Of Object, Boolean, Boolean))
        slot(a, b, c)
    End Sub
End Class
