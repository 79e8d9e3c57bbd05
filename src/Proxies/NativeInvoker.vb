''' <summary>Calls of the form (GTA.Native.Hash, GTA.Native.InputArgument()).</summary>
Friend NotInheritable Class NativeInvoker
    ''' <summary>
    ''' Runs the native named by the hash through Function.Call and discards any result; the array
    ''' is passed as it is, so its length and order must match what that native expects.
    ''' </summary>
    Friend Shared InvokeHandler As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = Sub(a, b) GTA.Native.Function.Call(a, b)
    ''' <summary>
    ''' All sixteen fields from jhc to InvokeToken start as this one delegate; each keeps its own
    ''' reference, so reassigning one does not redirect the others.
    ''' </summary>
    Friend Shared jhc As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared InvokeCall As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared Native As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared InvokeSlot As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared Invoker As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared CallTarget As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared CallOp As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared InvokeFn As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared InvokeRef As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared DefaultTarget As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared Op As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared CallFn As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared CallSlot As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared Handler As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared InvokeTarget As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler
    Friend Shared InvokeToken As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()) = InvokeHandler

    ''' <summary>
    ''' The brackets let the Visual Basic keyword Call serve as the method's name; they change
    ''' nothing about the call.
    ''' </summary>
    Friend Shared Sub [Call](a As GTA.Native.Hash, b As GTA.Native.InputArgument(), slot As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()))
        slot(a, b)
    End Sub

    ''' <summary>
    ''' Invoke, Run and jhd behave exactly like [Call]: the hash and array go to slot with no
    ''' checks, and a slot of Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Invoke(a As GTA.Native.Hash, b As GTA.Native.InputArgument(), slot As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()))
        slot(a, b)
    End Sub

    Friend Shared Sub Run(a As GTA.Native.Hash, b As GTA.Native.InputArgument(), slot As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()))
        slot(a, b)
    End Sub

    Friend Shared Sub jhd(a As GTA.Native.Hash, b As GTA.Native.InputArgument(), slot As Action(Of GTA.Native.Hash, GTA.Native.InputArgument()))
        slot(a, b)
    End Sub
End Class
