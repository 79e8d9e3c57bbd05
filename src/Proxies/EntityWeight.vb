''' <summary>Calls of the form (Entity) As Double: a throw-force factor that falls with the size of the entity's model.</summary>
Friend NotInheritable Class EntityWeight
    Friend Shared FactorTarget As Func(Of GTA.Entity, Double) = AddressOf SizeFactor

    Friend Shared Function Factor(e As GTA.Entity, slot As Func(Of GTA.Entity, Double)) As Double
        Return slot(e)
    End Function

    ''' <summary>1 for models up to 8 cubic units, less for larger ones (8 / volume).</summary>
    Private Shared Function SizeFactor(e As GTA.Entity) As Double
        Dim size As GTA.Math.Vector3 = e.Model.GetDimensions()
        Return System.Math.Min(1.0, 8.0 / System.Math.Max(1.0, CDbl(size.X) * size.Y * size.Z))
    End Function
End Class
