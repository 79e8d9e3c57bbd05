''' <summary>Calls of the form (Vector3, Single[, Model]) As Prop(): World.GetNearbyProps.</summary>
Friend NotInheritable Class PropSearch
    ''' <summary>
    ''' AddressOf binds to the World.GetNearbyProps overload whose parameters match this
    ''' two-argument delegate.
    ''' </summary>
    Friend Shared jqo As Func(Of GTA.Math.Vector3, Single, GTA.Prop()) = AddressOf GTA.World.GetNearbyProps
    ''' <summary>
    ''' Copied from jqo at type initialisation, which works only because jqo is declared on the line
    ''' above; without that order this field would stay Nothing.
    ''' </summary>
    Friend Shared GetPropsFn As Func(Of GTA.Math.Vector3, Single, GTA.Prop()) = jqo
    Friend Shared GetNearbyProps As Func(Of GTA.Math.Vector3, Single, GTA.Model, GTA.Prop()) = AddressOf GTA.World.GetNearbyProps

    Friend Shared Function jqp(position As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Prop())) As GTA.Prop()
        Return slot(position, radius)
    End Function

    Friend Shared Function GetProps(position As GTA.Math.Vector3, radius As Single, slot As Func(Of GTA.Math.Vector3, Single, GTA.Prop())) As GTA.Prop()
        Return slot(position, radius)
    End Function

    ''' <summary>
    ''' Unlike jqp and GetProps, this passes a model as well, so slot must be a three-argument
    ''' delegate such as GetNearbyProps.
    ''' </summary>
    Friend Shared Function Invoke(position As GTA.Math.Vector3, radius As Single, model As GTA.Model, slot As Func(Of GTA.Math.Vector3, Single, GTA.Model, GTA.Prop())) As GTA.Prop()
        Return slot(position, radius, model)
    End Function
End Class
