''' <summary>Calls of the form (Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean).</summary>
Friend NotInheritable Class PedRagdoll
    ''' <summary>
    ''' The only delegate in this class with its own body. It converts the first argument to GTA.Ped
    ''' with CType and passes all seven values to Game.Animation.Ragdoll in the same order. A
    ''' non-Ped object throws InvalidCastException at the conversion, before Ragdoll is reached.
    ''' </summary>
    Friend Shared StartHandler As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = Sub(a, b, c, d, e, f, g) Global.Game.Animation.Ragdoll(CType(a, GTA.Ped), b, c, d, e, f, g)
    ''' <summary>
    ''' Every field from here to SetRagdollToken copies StartHandler when the class initializes, so
    ''' all of them call Ragdoll. Because initializers run in textual order, StartHandler must stay
    ''' first or these fields would hold Nothing.
    ''' </summary>
    Friend Shared StartCall As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared ApplyCall As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared Target As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared StartSlot As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared Key As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared ApplySlot As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared RagdollHandler As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared ApplyOp As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared jgd As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    ''' <summary>
    ''' Reassigning StartHandler after initialization leaves these copies unchanged; to redirect one
    ''' caller, assign the particular alias that caller passes.
    ''' </summary>
    Friend Shared Token As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared ApplyRef As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared DefaultTarget As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared Ragdoll As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared Op As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared ApplyHandler As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared ApplyFn As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared Field As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared StartTarget As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared ApplyTarget As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler
    Friend Shared SetRagdollToken As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean) = StartHandler

    ''' <summary>
    ''' Apply, Invoke, Run, SetRagdoll, Start and jge are identical: each forwards its seven values
    ''' to slot unchanged and returns nothing. A slot of Nothing throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub Apply(a As Object, b As Integer, c As Integer, d As Global.Game.Animation.TRagdollType, e As Boolean, f As Boolean, g As Boolean, slot As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean))
        slot(a, b, c, d, e, f, g)
    End Sub

    ''' <summary>
    ''' b and c are both Integer, and e, f and g are all Boolean. A call that swaps two of them
    ''' still compiles but hands Ragdoll different values, so the positional order must match
    ''' Game.Animation.Ragdoll.
    ''' </summary>
    Friend Shared Sub Invoke(a As Object, b As Integer, c As Integer, d As Global.Game.Animation.TRagdollType, e As Boolean, f As Boolean, g As Boolean, slot As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean))
        slot(a, b, c, d, e, f, g)
    End Sub

    Friend Shared Sub Run(a As Object, b As Integer, c As Integer, d As Global.Game.Animation.TRagdollType, e As Boolean, f As Boolean, g As Boolean, slot As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean))
        slot(a, b, c, d, e, f, g)
    End Sub

    ''' <summary>
    ''' SetRagdoll does not pick the ragdoll delegate itself; the caller's slot decides, so passing
    ''' any alias above gives the same result.
    ''' </summary>
    Friend Shared Sub SetRagdoll(a As Object, b As Integer, c As Integer, d As Global.Game.Animation.TRagdollType, e As Boolean, f As Boolean, g As Boolean, slot As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean))
        slot(a, b, c, d, e, f, g)
    End Sub

    Friend Shared Sub Start(a As Object, b As Integer, c As Integer, d As Global.Game.Animation.TRagdollType, e As Boolean, f As Boolean, g As Boolean, slot As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean))
        slot(a, b, c, d, e, f, g)
    End Sub

    ''' <summary>
    ''' jge behaves exactly like Start; choosing among these six only changes the name at the call
    ''' site.
    ''' </summary>
    Friend Shared Sub jge(a As Object, b As Integer, c As Integer, d As Global.Game.Animation.TRagdollType, e As Boolean, f As Boolean, g As Boolean, slot As Action(Of Object, Integer, Integer, Global.Game.Animation.TRagdollType, Boolean, Boolean, Boolean))
        slot(a, b, c, d, e, f, g)
    End Sub
End Class
