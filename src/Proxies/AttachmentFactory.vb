''' <summary>Calls of the form (GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String) As Global.Game.Animation.AttachmentData.</summary>
Friend NotInheritable Class AttachmentFactory
    ''' <summary>
    ''' _ApplyForce passes its five arguments in order to AttachmentData.Create and returns the new
    ''' AttachmentData. It is private, so it is reached only through the ApplyForce() accessor and
    ''' the fields initialized from it.
    ''' </summary>
    Private Shared _ApplyForce As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData) = Function(e, f, d, b, t) Global.Game.Animation.AttachmentData.Create(e, f, d, b, t)
    Friend Shared Function ApplyForce() As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData)
        Return _ApplyForce
    End Function
    ''' <summary>
    ''' The six public fields copy _ApplyForce when the class initializes. Reassigning one of them,
    ''' for example CreateOp, changes what that field yields but not what ApplyForce() returns.
    ''' </summary>
    Friend Shared ApplySource As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData) = _ApplyForce
    Friend Shared CreateHandler As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData) = _ApplyForce
    Friend Shared CreateOp As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData) = _ApplyForce
    Friend Shared CreateSlot As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData) = _ApplyForce
    Friend Shared Token As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData) = _ApplyForce
    Friend Shared kho As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData) = _ApplyForce

    ''' <summary>
    ''' Apply, the six-argument ApplyForce and Create, Invoke and khp pass e, force, duration, bone
    ''' and tag unchanged to the slot and return its result. The parameterless ApplyForce is a
    ''' different overload.
    ''' </summary>
    Friend Shared Function Apply(e As GTA.Entity, force As GTA.Math.Vector3, duration As Integer, bone As GTA.Bone, tag As String, slot As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData)) As Global.Game.Animation.AttachmentData
        Return slot(e, force, duration, bone, tag)
    End Function

    Friend Shared Function ApplyForce(e As GTA.Entity, force As GTA.Math.Vector3, duration As Integer, bone As GTA.Bone, tag As String, slot As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData)) As Global.Game.Animation.AttachmentData
        Return slot(e, force, duration, bone, tag)
    End Function

    Friend Shared Function Create(e As GTA.Entity, force As GTA.Math.Vector3, duration As Integer, bone As GTA.Bone, tag As String, slot As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData)) As Global.Game.Animation.AttachmentData
        Return slot(e, force, duration, bone, tag)
    End Function

    Friend Shared Function Invoke(e As GTA.Entity, force As GTA.Math.Vector3, duration As Integer, bone As GTA.Bone, tag As String, slot As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData)) As Global.Game.Animation.AttachmentData
        Return slot(e, force, duration, bone, tag)
    End Function

    Friend Shared Function khp(e As GTA.Entity, force As GTA.Math.Vector3, duration As Integer, bone As GTA.Bone, tag As String, slot As Func(Of GTA.Entity, GTA.Math.Vector3, Integer, GTA.Bone, String, Global.Game.Animation.AttachmentData)) As Global.Game.Animation.AttachmentData
        Return slot(e, force, duration, bone, tag)
    End Function

    ''' <summary>
    ''' This Create overload takes no slot and calls the current CreateOp field. Code that reassigns
    ''' CreateOp therefore redirects every call made through it, and a CreateOp set to Nothing
    ''' throws NullReferenceException here. Overload resolution picks by argument count: five
    ''' arguments land here, and six go to the Create above.
    ''' </summary>
    Friend Shared Function Create(e As GTA.Entity, force As GTA.Math.Vector3, duration As Integer, bone As GTA.Bone, tag As String) As Global.Game.Animation.AttachmentData
        Return CreateOp(e, force, duration, bone, tag)
    End Function
End Class
