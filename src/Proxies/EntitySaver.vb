''' <summary>Calls of the form (AttackProfile, IniFile): saves a profile's settings to the character's ini.</summary>
Friend NotInheritable Class EntitySaver
    Friend Shared WriteEntry As Action(Of Object, IniStorage.IniFile) = Sub(profile As Object, ini As IniStorage.IniFile) DirectCast(profile, Game.Animation.AttackProfile).Save(ini)

    Friend Shared Sub Save(profile As Object, ini As IniStorage.IniFile, slot As Action(Of Object, IniStorage.IniFile))
        slot(profile, ini)
    End Sub
End Class
