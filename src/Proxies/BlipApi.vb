''' <summary>Calls of the form (String, Entity, Boolean, Double, Double, Boolean, Boolean, Double) As br: a sound file played at an entity.</summary>
Friend NotInheritable Class BlipApi
    ''' <summary>
    ''' ihb forwards its eight arguments to Game.Animation.PlaySoundFile in the same order and
    ''' returns the resulting br. A call through any field here is therefore a direct PlaySoundFile
    ''' call.
    ''' </summary>
    Friend Shared ihb As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = Function(p, e, l, v, r, i, f, d) Game.Animation.PlaySoundFile(p, e, l, v, r, i, f, d)
    ''' <summary>
    ''' Key and the eight fields after it hold the delegate ihb had when the class initialized.
    ''' Assigning a new delegate to ihb later does not reach them.
    ''' </summary>
    Friend Shared Key As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb
    Friend Shared PlaySound As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb
    Friend Shared CreateSlot As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb
    Friend Shared Invoker As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb
    Friend Shared AttachFn As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb
    Friend Shared AttachHandle As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb
    Friend Shared Target As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb
    Friend Shared PlayAccessor As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb
    Friend Shared PlayHandle As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br) = ihb

    ''' <summary>
    ''' ihc, Play, Run, Invoke, Attach and Show are identical: each returns the slot's br for the
    ''' given arguments without checking or changing any of them. A Nothing slot throws
    ''' NullReferenceException.
    ''' </summary>
    Friend Shared Function ihc(path As String, entity As GTA.Entity, looped As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double, slot As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br)) As Game.Animation.br
        Return slot(path, entity, looped, volume, range, ignoreDistance, fadeIn, duration)
    End Function

    ''' <summary>
    ''' volume and range are both Doubles, ignoreDistance and fadeIn are both Booleans, and duration
    ''' is a Double too, so swapping two of them still compiles. With the default slot, Play(path,
    ''' ped, False, 1.0, 30.0, False, True, 0.0, PlaySound) reaches PlaySoundFile with exactly those
    ''' values in that order.
    ''' </summary>
    Friend Shared Function Play(path As String, entity As GTA.Entity, looped As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double, slot As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br)) As Game.Animation.br
        Return slot(path, entity, looped, volume, range, ignoreDistance, fadeIn, duration)
    End Function

    Friend Shared Function Run(path As String, entity As GTA.Entity, looped As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double, slot As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br)) As Game.Animation.br
        Return slot(path, entity, looped, volume, range, ignoreDistance, fadeIn, duration)
    End Function

    Friend Shared Function Invoke(path As String, entity As GTA.Entity, looped As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double, slot As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br)) As Game.Animation.br
        Return slot(path, entity, looped, volume, range, ignoreDistance, fadeIn, duration)
    End Function

    ''' <summary>
    ''' Attach and Show behave exactly like Play; their names add no behavior.
    ''' </summary>
    Friend Shared Function Attach(path As String, entity As GTA.Entity, looped As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double, slot As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br)) As Game.Animation.br
        Return slot(path, entity, looped, volume, range, ignoreDistance, fadeIn, duration)
    End Function

    Friend Shared Function Show(path As String, entity As GTA.Entity, looped As Boolean, volume As Double, range As Double, ignoreDistance As Boolean, fadeIn As Boolean, duration As Double, slot As Func(Of String, GTA.Entity, Boolean, Double, Double, Boolean, Boolean, Double, Game.Animation.br)) As Game.Animation.br
        Return slot(path, entity, looped, volume, range, ignoreDistance, fadeIn, duration)
    End Function
End Class
