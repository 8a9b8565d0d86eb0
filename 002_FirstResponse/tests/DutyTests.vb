Public Class DutyTests
    <Fact>
    Public Sub GoingOnDutyPutsThePlayerInTheChosenPoliceCar()
        Dim host = StartMod()
        host.Press(Keys.F9) : host.Wait(500)
        host.Press(Keys.Right) : host.Wait(500)
        host.Press(Keys.Up) : host.Wait(500)
        host.Press(Keys.Right) : host.Wait(500)
        host.Press(Keys.Down) : host.Wait(15000)
        Assert.Equal(1, GlobalVars.OnDuty)
        Assert.True(host.Player.Character.isInVehicle())
        Assert.True(Saw(host, "LCPD First Response Mod V0.95 RC2-R2"))
    End Sub
End Class
