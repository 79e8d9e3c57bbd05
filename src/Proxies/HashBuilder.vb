''' <summary>Calls of the form () As String: the game folder that the mod's files are found below.</summary>
Friend NotInheritable Class HashBuilder
    ''' <summary>
    ''' GetCurrentDirectory is read on every call, not at load, so the result follows the process's
    ''' working directory at that moment rather than where the assembly sits.
    ''' </summary>
    Friend Shared ibc As Func(Of String) = AddressOf System.IO.Directory.GetCurrentDirectory
    ''' <summary>
    ''' All thirteen fields below copy ibc's delegate at type initialization, which relies on ibc
    ''' being declared first; assigning ibc afterwards changes none of them.
    ''' </summary>
    Friend Shared Compute As Func(Of String) = ibc
    Friend Shared Key As Func(Of String) = ibc
    Friend Shared Folder As Func(Of String) = ibc
    Friend Shared BuildSlot As Func(Of String) = ibc
    Friend Shared Builder As Func(Of String) = ibc
    Friend Shared SourceA As Func(Of String) = ibc
    Friend Shared SourceB As Func(Of String) = ibc
    Friend Shared BuildFn As Func(Of String) = ibc
    Friend Shared BuildHandle As Func(Of String) = ibc
    Friend Shared BaseDirectory As Func(Of String) = ibc
    Friend Shared Factory As Func(Of String) = ibc
    Friend Shared BuildAccessor As Func(Of String) = ibc
    Friend Shared GetRootHandle As Func(Of String) = ibc

    ''' <summary>
    ''' These eight single-argument functions only run the slot they are given.
    ''' </summary>
    Friend Shared Function Invoke(slot As Func(Of String)) As String
        Return slot()
    End Function

    Friend Shared Function ibf(slot As Func(Of String)) As String
        Return slot()
    End Function

    Friend Shared Function GetDefault(slot As Func(Of String)) As String
        Return slot()
    End Function

    Friend Shared Function Run(slot As Func(Of String)) As String
        Return slot()
    End Function

    Friend Shared Function Build(slot As Func(Of String)) As String
        Return slot()
    End Function

    Friend Shared Function [Get](slot As Func(Of String)) As String
        Return slot()
    End Function

    Friend Shared Function Create(slot As Func(Of String)) As String
        Return slot()
    End Function

    Friend Shared Function GetRoot(slot As Func(Of String)) As String
        Return slot()
    End Function

    ''' <summary>
    ''' Reads ibc at call time, so unlike the copied fields it does see a later reassignment of ibc.
    ''' </summary>
    Friend Shared Function GetFolder() As String
        Return ibc()
    End Function
End Class
