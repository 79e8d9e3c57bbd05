Imports GTA
Imports Xunit

''' <summary>The character's settings come from its preset's ini (beginning behind the registration check).</summary>
<Collection("World")>
Public Class SettingsTests

    <Fact>
    Public Sub TheFlightValuesOfThePresetArriveInTheCharactersSettings()
        Using w As New ModWorld()
            w.WritePreset("s_m_y_ranger_01", "[#55204]", "#61084=2.5", "#61488=0.75")
            w.StartMod()
            StandIn.RunFrames(5)
            Dim ctx As App.PedBehaviorScript.PedContext = w.TakeOn(w.Entry("Ranger"))
            Assert.Equal(2.5, ctx.Config.ForwardSpeed)
            Assert.Equal(0.75, ctx.Config.Elevation)
        End Using
    End Sub
End Class
