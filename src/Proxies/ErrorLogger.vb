''' <summary>Calls of the form (Exception).</summary>
Friend NotInheritable Class ErrorLogger
    ''' <summary>
    ''' Records the exception in the VB Err object through ProjectData.SetProjectError, so
    ''' Err.Number and Err.Description then describe it. The five aliases copy this delegate.
    ''' </summary>
    Friend Shared iis As Action(Of Exception) = Sub(a) Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(a)
    Friend Shared LogFunc As Action(Of Exception) = iis
    Friend Shared LogHandler As Action(Of Exception) = iis
    Friend Shared DefaultLevel As Action(Of Exception) = iis
    Friend Shared DefaultKey As Action(Of Exception) = iis
    Friend Shared LogToken As Action(Of Exception) = iis

    Friend Shared Sub Log(a As Exception, slot As Action(Of Exception))
        slot(a)
    End Sub

    Friend Shared Sub iit(a As Exception, slot As Action(Of Exception))
        slot(a)
    End Sub
End Class
