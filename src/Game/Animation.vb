Namespace Game
    ''' <summary>
    ''' The mod's helper library: animation, ragdoll, particle and sound helpers and shared settings.
    ''' </summary>
    Public Module Animation
        ''' <summary>
        ''' The ini that IniFile opens when it is given no path; empty falls back to a file named
        ''' after the product.
        ''' </summary>
        Public IniPath As String = ""
    End Module
End Namespace
