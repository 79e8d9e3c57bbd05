''' <summary>Calls of the form (PedRecord) As Prop: the beam prop of a railgun shot.</summary>
Friend NotInheritable Class ye
    Friend Shared klv As Func(Of Object, GTA.Prop) = Function(r) DirectCast(r, App.PedBehaviorScript.PedRecord).ResolveProp()

    Friend Shared Function klw(record As Object, slot As Func(Of Object, GTA.Prop)) As GTA.Prop
        Return slot(record)
    End Function
End Class
