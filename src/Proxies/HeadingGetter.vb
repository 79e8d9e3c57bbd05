''' <summary>Calls of the form (Entity) As Single: the heading of an entity (or the speed of a vehicle).</summary>
Friend NotInheritable Class HeadingGetter
    ''' <summary>
    ''' Reads Entity.Heading; the nine fields after it up to jgt copy this delegate at type
    ''' initialization, so they must stay below it and do not follow later reassignments.
    ''' </summary>
    Friend Shared DirectionSlot As Func(Of GTA.Entity, Single) = Function(e) e.Heading
    Friend Shared GetDirectionProc As Func(Of GTA.Entity, Single) = DirectionSlot
    Friend Shared GetHeadingSlot As Func(Of GTA.Entity, Single) = DirectionSlot
    Friend Shared GetValueSlot As Func(Of GTA.Entity, Single) = DirectionSlot
    Friend Shared Heading As Func(Of GTA.Entity, Single) = DirectionSlot
    Friend Shared HeadingCall As Func(Of GTA.Entity, Single) = DirectionSlot
    Friend Shared HeadingSource As Func(Of GTA.Entity, Single) = DirectionSlot
    Friend Shared Key As Func(Of GTA.Entity, Single) = DirectionSlot
    Friend Shared Slot1 As Func(Of GTA.Entity, Single) = DirectionSlot
    Friend Shared jgt As Func(Of GTA.Entity, Single) = DirectionSlot
    ''' <summary>
    ''' Casts to Vehicle and returns its Speed, not a heading, so any call through this slot needs a
    ''' Vehicle; another entity type makes DirectCast throw InvalidCastException.
    ''' </summary>
    Friend Shared DefaultTarget As Func(Of GTA.Entity, Single) = Function(e) DirectCast(e, GTA.Vehicle).Speed
    ''' <summary>
    ''' jgs shares the speed delegate, so passing it to any getter below yields speed, even through
    ''' GetHeading.
    ''' </summary>
    Friend Shared jgs As Func(Of GTA.Entity, Single) = DefaultTarget

    ''' <summary>
    ''' The six getters differ only in name; each runs the slot on the entity.
    ''' </summary>
    Friend Shared Function [Get](e As GTA.Entity, slot As Func(Of GTA.Entity, Single)) As Single
        Return slot(e)
    End Function

    Friend Shared Function GetDirection(e As GTA.Entity, slot As Func(Of GTA.Entity, Single)) As Single
        Return slot(e)
    End Function

    Friend Shared Function GetHeading(e As GTA.Entity, slot As Func(Of GTA.Entity, Single)) As Single
        Return slot(e)
    End Function

    Friend Shared Function GetValue(e As GTA.Entity, slot As Func(Of GTA.Entity, Single)) As Single
        Return slot(e)
    End Function

    Friend Shared Function Invoke(e As GTA.Entity, slot As Func(Of GTA.Entity, Single)) As Single
        Return slot(e)
    End Function

    Friend Shared Function jgx(e As GTA.Entity, slot As Func(Of GTA.Entity, Single)) As Single
        Return slot(e)
    End Function
End Class
