''' <summary>Calls of the form (Model) As Vector3: the model's dimensions; rc is another name of this class.</summary>
Friend NotInheritable Class ModelSize
    Friend Shared jqw As Func(Of GTA.Model, GTA.Math.Vector3) = Function(m) m.GetDimensions()

    Friend Shared Function jqx(model As GTA.Model, slot As Func(Of GTA.Model, GTA.Math.Vector3)) As GTA.Math.Vector3
        Return slot(model)
    End Function
End Class
