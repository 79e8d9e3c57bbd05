''' <summary>Calls of the form (GTA.Math.Vector3, GTA.Math.Vector3) As GTA.Math.Vector3.</summary>
Friend NotInheritable Class VectorOps
    ''' <summary>
    ''' Adds component by component through Vector3's + operator, so (1,2,3) and (4,5,6) give
    ''' (5,7,9). Every add-named field below copies this delegate.
    ''' </summary>
    Friend Shared isj As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = Function(a, b) a + b
    ''' <summary>
    ''' Shared initialisers run in declaration order, so isj must stay above this line. Otherwise
    ''' _Add and the other copies would start as Nothing.
    ''' </summary>
    Private Shared _Add As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    ''' <summary>
    ''' This parameterless overload returns the private delegate itself rather than a sum, so
    ''' outside code can read _Add but cannot replace it.
    ''' </summary>
    Friend Shared Function Add() As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)
        Return _Add
    End Function
    ''' <summary>
    ''' The fields from here to Token are separate copies of isj. Reassigning one changes neither
    ''' isj nor the other copies.
    ''' </summary>
    Friend Shared AddAccessor As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared AddFn As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared AddHandle As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared [AddHandler] As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared AddOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared Addition As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared CombineCall As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared CombineHandler As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared CombineSlot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared CombineSlot1 As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared OpA As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    ''' <summary>
    ''' SecondOperation adds, while FirstOperation further down subtracts.
    ''' </summary>
    Friend Shared SecondOperation As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared Slot1 As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared SumHandler As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    Friend Shared Token As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isj
    ''' <summary>
    ''' Subtracts b from a component by component, so order matters. (5,7,9) minus (4,5,6) gives
    ''' (1,2,3); swapping the arguments gives (-1,-2,-3).
    ''' </summary>
    Friend Shared isk As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = Function(a, b) a - b
    ''' <summary>
    ''' Kept private like _Add and read only through the parameterless Subtract(); it depends on isk
    ''' being declared first.
    ''' </summary>
    Private Shared _Subtract As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared Function Subtract() As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)
        Return _Subtract
    End Function
    Friend Shared SubtractAccessor As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared SubtractFn As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared SubtractOp As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared SubtractProc As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared SubtractSlot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared SubtractTarget As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared Subtraction As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    ''' <summary>
    ''' CombineSlot2 holds the subtraction, unlike CombineSlot and CombineSlot1. A Combine-named
    ''' slot's name therefore does not tell which operation it performs.
    ''' </summary>
    Friend Shared CombineSlot2 As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared DifferenceHandler As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared FirstOperation As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    ''' <summary>
    ''' Key and Target also subtract despite their generic names.
    ''' </summary>
    Friend Shared Key As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared OpB As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared Slot2 As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk
    Friend Shared Target As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3) = isk

    ''' <summary>
    ''' This overload does not add by itself; it returns whatever slot computes, so Add(a, b, isk)
    ''' subtracts.
    ''' </summary>
    Friend Shared Function Add(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' Has the same body as Add: the slot alone decides the operation.
    ''' </summary>
    Friend Shared Function Apply(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' Forwards to slot; a slot of Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Function Combine(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' Has the same body as Apply and Combine.
    ''' </summary>
    Friend Shared Function Invoke(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' Has the same body; the result comes only from the slot.
    ''' </summary>
    Friend Shared Function Run(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' Subtracts only when given isk or one of its copies; passing isj makes it add.
    ''' </summary>
    Friend Shared Function Subtract(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(a, b)
    End Function

    ''' <summary>
    ''' Has the same body as the other forwarding methods in this class.
    ''' </summary>
    Friend Shared Function isl(a As GTA.Math.Vector3, b As GTA.Math.Vector3, slot As Func(Of GTA.Math.Vector3, GTA.Math.Vector3, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(a, b)
    End Function
End Class
