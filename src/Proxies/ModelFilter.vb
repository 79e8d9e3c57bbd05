''' <summary>Calls of the form (Model) As Boolean: the Model class tests (IsBike, IsBicycle, IsQuadbike, IsCar, IsHelicopter, IsTrain, IsVehicle) and IsLoaded.</summary>
Friend NotInheritable Class ModelFilter
    ''' <summary>
    ''' jgq reports whether the model is loaded; every other base test in this class asks what kind
    ''' of model it is.
    ''' </summary>
    Friend Shared jgq As Func(Of GTA.Model, Boolean) = Function(m As GTA.Model) m.IsLoaded
    Friend Shared jgj As Func(Of GTA.Model, Boolean) = Function(m As GTA.Model) m.IsBike
    Friend Shared jgk As Func(Of GTA.Model, Boolean) = Function(m As GTA.Model) m.IsBicycle
    Friend Shared jgl As Func(Of GTA.Model, Boolean) = Function(m As GTA.Model) m.IsQuadbike
    Friend Shared jgi As Func(Of GTA.Model, Boolean) = Function(m As GTA.Model) m.IsVehicle
    ''' <summary>
    ''' DefaultTarget tests IsTrain, so IsMatch(m, DefaultTarget) is True only when the model
    ''' reports being a train.
    ''' </summary>
    Friend Shared DefaultTarget As Func(Of GTA.Model, Boolean) = Function(m As GTA.Model) m.IsTrain
    Friend Shared CarKind As Func(Of GTA.Model, Boolean) = Function(m As GTA.Model) m.IsCar
    Friend Shared HeliKind As Func(Of GTA.Model, Boolean) = Function(m As GTA.Model) m.IsHelicopter
    ''' <summary>
    ''' The Kind, Filter and Group aliases reuse jgj (IsBike), jgk (IsBicycle) and jgl (IsQuadbike),
    ''' which must be declared above them. FilterA and FirstGroup map to IsBicycle, while BikeKind
    ''' and FilterB map to IsBike.
    ''' </summary>
    Friend Shared BikeKind As Func(Of GTA.Model, Boolean) = jgj
    Friend Shared BicycleKind As Func(Of GTA.Model, Boolean) = jgk
    Friend Shared QuadKind As Func(Of GTA.Model, Boolean) = jgl
    Friend Shared FilterA As Func(Of GTA.Model, Boolean) = jgk
    Friend Shared FilterB As Func(Of GTA.Model, Boolean) = jgj
    Friend Shared FilterC As Func(Of GTA.Model, Boolean) = jgl
    Friend Shared FirstGroup As Func(Of GTA.Model, Boolean) = jgk
    Friend Shared SecondGroup As Func(Of GTA.Model, Boolean) = jgj
    Friend Shared ThirdGroup As Func(Of GTA.Model, Boolean) = jgl

    ''' <summary>
    ''' IsMatch, Matches and jgr forward the model to the slot and return its answer unchanged.
    ''' </summary>
    Friend Shared Function IsMatch(m As GTA.Model, slot As Func(Of GTA.Model, Boolean)) As Boolean
        Return slot(m)
    End Function

    Friend Shared Function Matches(m As GTA.Model, slot As Func(Of GTA.Model, Boolean)) As Boolean
        Return slot(m)
    End Function

    Friend Shared Function jgr(m As GTA.Model, slot As Func(Of GTA.Model, Boolean)) As Boolean
        Return slot(m)
    End Function
End Class
