''' <summary>Calls of the form () As Object.</summary>
Friend NotInheritable Class adg
    Friend Shared lhb As Func(Of Object) = Function() DateTime.Now

    Friend Shared Function lhc(slot As Func(Of Object)) As Object
        Return slot()
    End Function
End Class
