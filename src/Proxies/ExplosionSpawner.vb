''' <summary>Calls of the form (Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double).</summary>
Friend NotInheritable Class ExplosionSpawner
    ''' <summary>
    ''' CType turns a into GTA.Entity before StartEffect runs: an object of another type throws
    ''' InvalidCastException here, while Nothing passes through as a null entity. Global. makes Game
    ''' resolve from the root namespace. The two vectors and two doubles pass through unchanged in
    ''' the order d, e, f, g.
    ''' </summary>
    Friend Shared izy As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = Sub(a, b, c, d, e, f, g) Global.Game.Animation.StartEffect(CType(a, GTA.Entity), b, c, d, e, f, g)
    ''' <summary>
    ''' This and the seven fields after it copy izy's reference when the class initializes, so all
    ''' eight start as the same delegate; reassigning one later changes neither the others nor izy.
    ''' </summary>
    Friend Shared SpawnSlot As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = izy
    Friend Shared StartEffectHandler As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = izy
    Friend Shared StartEffectHandle As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = izy
    Friend Shared SpawnHandle As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = izy
    Friend Shared SpawnSource As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = izy
    Friend Shared Spawning As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = izy
    Friend Shared Handler As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = izy
    Friend Shared SpawnHandler As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double) = izy

    ''' <summary>
    ''' Invoke, Run, Spawn, StartEffect and izz all hand the seven arguments to the slot given, so
    ''' the caller's choice of slot decides what happens, not the method called.
    ''' </summary>
    Friend Shared Sub Invoke(a As Object, b As String, c As String, d As GTA.Math.Vector3, e As GTA.Math.Vector3, f As Double, g As Double, slot As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(a, b, c, d, e, f, g)
    End Sub

    Friend Shared Sub Run(a As Object, b As String, c As String, d As GTA.Math.Vector3, e As GTA.Math.Vector3, f As Double, g As Double, slot As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(a, b, c, d, e, f, g)
    End Sub

    Friend Shared Sub Spawn(a As Object, b As String, c As String, d As GTA.Math.Vector3, e As GTA.Math.Vector3, f As Double, g As Double, slot As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(a, b, c, d, e, f, g)
    End Sub

    ''' <summary>
    ''' Despite its name this StartEffect takes no action of its own; it reaches
    ''' Game.Animation.StartEffect only if the slot passed is izy or one of its copies.
    ''' </summary>
    Friend Shared Sub StartEffect(a As Object, b As String, c As String, d As GTA.Math.Vector3, e As GTA.Math.Vector3, f As Double, g As Double, slot As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(a, b, c, d, e, f, g)
    End Sub

    Friend Shared Sub izz(a As Object, b As String, c As String, d As GTA.Math.Vector3, e As GTA.Math.Vector3, f As Double, g As Double, slot As Action(Of Object, String, String, GTA.Math.Vector3, GTA.Math.Vector3, Double, Double))
        slot(a, b, c, d, e, f, g)
    End Sub
End Class
