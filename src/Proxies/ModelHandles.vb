''' <summary>Calls of the form (Model) As Integer: Model.Hash.</summary>
Friend NotInheritable Class ModelHandles
    ''' <summary>
    ''' Model.Hash is read as a signed Integer, so a hash with its top bit set comes back negative.
    ''' </summary>
    Friend Shared ivw As Func(Of GTA.Model, Integer) = Function(m As GTA.Model) m.Hash
    Friend Shared GetHashFn As Func(Of GTA.Model, Integer) = ivw
    Friend Shared GetHashHandler As Func(Of GTA.Model, Integer) = ivw

    ''' <summary>
    ''' GetHash and ivx just invoke the slot; GetHashFn and GetHashHandler share ivw's delegate.
    ''' </summary>
    Friend Shared Function GetHash(m As GTA.Model, slot As Func(Of GTA.Model, Integer)) As Integer
        Return slot(m)
    End Function

    Friend Shared Function ivx(m As GTA.Model, slot As Func(Of GTA.Model, Integer)) As Integer
        Return slot(m)
    End Function
End Class
