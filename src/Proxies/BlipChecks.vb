''' <summary>Calls of the form (Blip) As Boolean: Blip.Exists(), null-safe as the API's static Entity.Exists(entity).</summary>
Friend NotInheritable Class BlipChecks
    Friend Shared ExistsCall As Func(Of Object, Boolean) = Function(b) b IsNot Nothing AndAlso CType(b, GTA.Blip).Exists()

    Friend Shared Function IsValid(blip As Object, slot As Func(Of Object, Boolean)) As Boolean
        Return slot(blip)
    End Function

    Friend Shared Function IsValid(blip As Object) As Boolean
        Return ExistsCall(blip)
    End Function
End Class
