''' <summary>Calls of the form (Blip) As Boolean.</summary>
Friend NotInheritable Class jx
    Friend Shared imz As Func(Of GTA.Blip, Boolean) = Function(b) b.Exists()

    Friend Shared Function ina(blip As GTA.Blip, slot As Func(Of GTA.Blip, Boolean)) As Boolean
        Return slot(blip)
    End Function
End Class
