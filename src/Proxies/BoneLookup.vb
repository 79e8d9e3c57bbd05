''' <summary>Calls of the form (Object) As GTA.Tasks.</summary>
Friend NotInheritable Class BoneLookup
    ''' <summary>
    ''' Casts the argument to Ped and returns its Task object; an object that is not a Ped throws
    ''' InvalidCastException. Every field from FindCall to FindTarget aliases this delegate.
    ''' </summary>
    Friend Shared iwx As Func(Of Object, GTA.Tasks) = Function(a) CType(a, GTA.Ped).Task
    ''' <summary>
    ''' This is the only delegate here that returns an Integer. Only Key and GetIndexOp alias it.
    ''' </summary>
    Friend Shared GetIndexHandler As Func(Of Object, GTA.Bone, Integer) = Function(a, b) CType(a, GTA.Ped).GetBoneIndex(b)
    ''' <summary>
    ''' This field and the aliases below copy iwx in declaration order when the class initializes. A
    ''' later assignment to iwx does not reach them, so changing behaviour means reassigning each
    ''' field that callers actually pass.
    ''' </summary>
    Friend Shared FindCall As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared LookupSlot As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared ResolveCall As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared HeadOp As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared Token As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared GetTargetHandler As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared TaskRef As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared DefaultTarget As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared Resolve As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared Handler As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared Tasks As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared Op As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared Index As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared GetHandler As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared Bone As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared GetBoneHandler As Func(Of Object, GTA.Tasks) = iwx
    Friend Shared FindTarget As Func(Of Object, GTA.Tasks) = iwx
    ''' <summary>
    ''' These two must stay below GetIndexHandler: because of declaration-order initialization, if
    ''' they were placed above it they would start as Nothing.
    ''' </summary>
    Friend Shared Key As Func(Of Object, GTA.Bone, Integer) = GetIndexHandler
    Friend Shared GetIndexOp As Func(Of Object, GTA.Bone, Integer) = GetIndexHandler

    ''' <summary>
    ''' Find, [Get], GetBone, GetPed, GetTarget, GetTask, Invoke, Read and iwy are the same
    ''' forwarder for the Tasks-returning signature. Despite names such as GetBone, each returns
    ''' whatever slot returns.
    ''' </summary>
    Friend Shared Function Find(a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    Friend Shared Function [Get](a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    Friend Shared Function GetBone(a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    Friend Shared Function GetPed(a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    Friend Shared Function GetTarget(a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    Friend Shared Function GetTask(a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    Friend Shared Function Invoke(a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    Friend Shared Function Read(a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    Friend Shared Function iwy(a As Object, slot As Func(Of Object, GTA.Tasks)) As GTA.Tasks
        Return slot(a)
    End Function

    ''' <summary>
    ''' GetIndex is the single forwarder for the bone-index signature, passing a and b to slot
    ''' unchanged.
    ''' </summary>
    Friend Shared Function GetIndex(a As Object, b As GTA.Bone, slot As Func(Of Object, GTA.Bone, Integer)) As Integer
        Return slot(a, b)
    End Function
End Class
