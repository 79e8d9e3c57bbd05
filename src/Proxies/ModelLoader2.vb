''' <summary>Calls of the form (Entity) As Model: Entity.Model.</summary>
Friend NotInheritable Class ModelLoader2
    ''' <summary>
    ''' Casts to Entity and reads its Model. A non-Entity argument throws InvalidCastException, and
    ''' Nothing throws NullReferenceException. The seven aliases below share this delegate.
    ''' </summary>
    Friend Shared ivt As Func(Of Object, GTA.Model) = Function(e As Object) DirectCast(e, GTA.Entity).Model
    Friend Shared DefaultTarget As Func(Of Object, GTA.Model) = ivt
    Friend Shared GetModelFn As Func(Of Object, GTA.Model) = ivt
    Friend Shared GetModelHandler As Func(Of Object, GTA.Model) = ivt
    Friend Shared Model As Func(Of Object, GTA.Model) = ivt
    Friend Shared ModelOp As Func(Of Object, GTA.Model) = ivt
    Friend Shared ModelToken As Func(Of Object, GTA.Model) = ivt
    Friend Shared Op As Func(Of Object, GTA.Model) = ivt

    ''' <summary>
    ''' GetModel, Invoke, Load and ivv are identical forwarders. Load performs no loading; it only
    ''' returns whatever the slot yields.
    ''' </summary>
    Friend Shared Function GetModel(e As Object, slot As Func(Of Object, GTA.Model)) As GTA.Model
        Return slot(e)
    End Function

    Friend Shared Function Invoke(e As Object, slot As Func(Of Object, GTA.Model)) As GTA.Model
        Return slot(e)
    End Function

    Friend Shared Function Load(e As Object, slot As Func(Of Object, GTA.Model)) As GTA.Model
        Return slot(e)
    End Function

    Friend Shared Function ivv(e As Object, slot As Func(Of Object, GTA.Model)) As GTA.Model
        Return slot(e)
    End Function
End Class
