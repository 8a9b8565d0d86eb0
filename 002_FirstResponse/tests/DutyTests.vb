''' <summary>
''' These tests check the officer's duty features end to end through the test host, one Fact per
''' feature. Each presses the bound keys, then reads back game state, GlobalVars and the host log.
''' Most start the mod with callouts turned off in the ini so that no dispatcher callout interrupts
''' them. The OnDuty helper drives the Alt+P duty menu with a fixed key sequence, waits for the car
''' to be delivered and asserts that GlobalVars.OnDuty is 1. Saw and Times read the host log, and
''' host.Entities gives the peds, vehicles and objects in the world.
''' </summary>
Public Class DutyTests
    Private Shared Function OnDuty(Optional partner As Boolean = False) As Host
        ' Callouts are disabled in the ini, so the dispatcher never starts one during these tests.
        Dim host = StartMod("OTHER|CALLOUTS=False")
        ' Alt+P opens the duty menu, and Right, Up, Right, Down pick the choices that the first
        ' Fact shows ending in a POLICE2 and a Glock.
        host.Press(Keys.P, alt:=True) : host.Wait(500)
        For Each k In {Keys.Right, Keys.Up, Keys.Right, Keys.Down}
            host.Press(k) : host.Wait(500)
        Next
        host.Wait(2500)
        ' Y is pressed while the partner offer is open, after the 2.5-second wait and before the
        ' 12-second wait that ends the offer.
        If partner Then host.Press(Keys.Y)
        host.Wait(12000)
        Assert.Equal(1, GlobalVars.OnDuty)
        Return host
    End Function

    Private Shared Function Times(lines As List(Of String), text As String) As Integer
        ' Counts lines that contain the text, not the number of times it occurs. ToArray copies
        ' the list so the count runs over a fixed snapshot.
        Return lines.ToArray().Count(Function(l) l.Contains(text))
    End Function

    Private Shared Function PedsNear(host As Host, model As String, at As Vector3) As Integer
        ' The player's own character is left out, since it would otherwise count whenever it has
        ' that model and stands within 10 units.
        Return host.Entities.OfType(Of Ped).Count(Function(p) p.Model = model AndAlso p IsNot host.Player.Character AndAlso p.Position.DistanceTo(at) < 10)
    End Function

    <Fact>
    Public Sub GoingOnDutyPutsThePlayerInTheChosenPoliceCar()
        Dim host = StartMod()
        host.Press(Keys.P, alt:=True) : host.Wait(500)
        host.Press(Keys.Right) : host.Wait(500)
        host.Press(Keys.Up) : host.Wait(500)
        host.Press(Keys.Right) : host.Wait(500)
        ' The 15-second wait gives time for the car to appear and the player to be seated before
        ' the checks.
        host.Press(Keys.Down) : host.Wait(15000)
        Assert.Equal(1, GlobalVars.OnDuty)
        Assert.True(host.Player.Character.isInVehicle())
        Assert.True(Saw(host, "LCPD First Response Mod V0.95 RC2-R2"))
        Assert.Equal("POLICE2", host.Player.Character.CurrentVehicle.Model.ToString())
        Assert.Equal(Weapon.Handgun_Glock, host.Player.Character.Weapons.CurrentType)
        ' The partner offer stays open: only a Y key still bound could bring a partner now.
        host.Press(Keys.Y) : host.Wait(500)
        Assert.Null(GlobalVars.partner)
    End Sub

    <Fact>
    Public Sub GoingOffDutyRestoresTheLookAndDeletesThePoliceCar()
        Dim host = OnDuty()
        ' The car is kept in a local so that its Exists can still be checked after going off duty.
        Dim car = Action_Duty.pcopcar
        host.Press(Keys.P, alt:=True) : host.Wait(500)
        Assert.Equal(0, GlobalVars.OnDuty)
        Assert.Equal("PLAYER", host.Player.Model.ToString())
        ' Assert.Same requires the very skin object that was saved, not an equal copy.
        Assert.Same(Action_Duty.SavedSkin, host.Player.Character.Skin.Template)
        Assert.False(car.Exists())
        Assert.True(Saw(host, "You're no longer on duty as a police officer."))
    End Sub

    <Fact>
    Public Sub PartnerJoinsWithinTheOfferAndTakesCommands()
        Dim host = OnDuty(partner:=True)
        Dim pa = GlobalVars.partner
        Assert.Same(host.Player.Character.CurrentVehicle, pa.CurrentVehicle)
        Assert.True(Saw(host, "Your partner is now assisting you."))
        host.Exit()
        Dim suspect = World.CreatePed("M_Y_STREET_04", host.Player.Character.GetOffsetPosition(New Vector3(0, 4, 0)))
        ' Aiming at the suspect makes it the ped that the Alt+1 and Alt+2 partner commands act on.
        host.Aim(suspect)
        host.Press(Keys.D1, alt:=True)
        Assert.Contains("FightAgainst " & suspect.ToString(), pa.Task.Given)
        host.Press(Keys.D2, alt:=True)
        Assert.True(Saw(host, "TASK_CHAR_ARREST_CHAR " & pa.ToString() & " " & suspect.ToString()))
        host.Press(Keys.D3, alt:=True)
        ' Alt+3 regroups by putting the partner back into the player's group.
        Assert.Contains(pa, host.Player.Group.Members)
        host.Press(Keys.D4, alt:=True) : host.Wait(3000)
        Assert.Equal(Weapon.Handgun_Glock, pa.Weapons.CurrentType)
    End Sub

    <Fact>
    Public Sub PoliceAndNooseBackupArriveOnDutyAndAreRefusedOffDuty()
        Dim host = StartMod("OTHER|CALLOUTS=False")
        ' Off duty, each backup key is refused with its own message.
        host.Press(Keys.F5) : host.Press(Keys.F6) : host.Wait(500)
        Assert.True(Saw(host, "You must be on duty to call for assistance!"))
        Assert.True(Saw(host, "You must be on duty to request NOOSE assistance"))
        host = OnDuty()
        host.Press(Keys.F5) : host.Wait(500)
        ' Police backup comes as two cops within 10 units of the player.
        Assert.Equal(2, PedsNear(host, "M_Y_COP", host.Player.Character.Position))
        Assert.True(Saw(host, "Police assistance en-route"))
        Dim waypoint = New Vector3(300, 300, 10)
        ' With a waypoint set, the NOOSE team is placed at the waypoint and not at the player.
        host.Waypoint = Blip.AddBlip(waypoint)
        host.Press(Keys.F6) : host.Wait(500)
        Assert.Equal(2, PedsNear(host, "M_Y_SWAT", waypoint))
        Assert.True(Saw(host, "NOOSE assistance en-route"))
    End Sub

    <Fact>
    Public Sub MedicBackupSendsAnAmbulanceThroughTheHook()
        Dim host = OnDuty()
        host.Press(Keys.B, True, True, True) : host.Wait(500)
        Dim medics = host.Entities.OfType(Of Ped).Where(Function(p) p.Model = "M_Y_PMEDIC").ToList()
        Assert.Equal(2, medics.Count)
        Assert.Equal("AMBULANCE", medics(0).CurrentVehicle.Model.ToString())
        ' Both medics are tasked to treat the injured with the ambulance they came in.
        Assert.All(medics, Sub(m) Assert.Contains("TreatInjured " & medics(0).CurrentVehicle.ToString(), m.Task.Given))
        Assert.True(Saw(host, "[help] Medical assistance en-route"))
        host.PedPoolFull = True
        ' With the pool full the second request is refused, so the en-route message still appears
        ' only once.
        host.Press(Keys.B, True, True, True) : host.Wait(500)
        Assert.True(Saw(host, "[help] Medical assistance unavailable at this time"))
        Assert.Equal(1, Times(host.Log, "Medical assistance en-route"))
    End Sub

    Private Shared Function Siren(host As Host, car As Vehicle) As String
        Dim s = ""
        For i = 1 To 12
            ' Samples SirenActive once per host frame for 12 frames, giving a 12-character string
            ' of 1s and 0s.
            host.Wait(Host.FrameMs) : s &= If(car.SirenActive, "1", "0")
        Next
        Return s
    End Function

    <Fact>
    Public Sub EmergencyLightModesStepAndDriveTheSiren()
        Dim host = StartMod("OTHER|CALLOUTS=False")
        Dim car = World.CreateVehicle("POLICE", host.Player.Character.Position)
        host.Enter()
        host.Press(Keys.L, alt:=True)
        ' Mode 1 is off for seven frames, on for four, then off; mode 2 alternates every frame;
        ' mode 3 stays on; the fourth press deactivates the lights.
        Assert.Equal("000000011110", Siren(host, car))
        host.Press(Keys.L, alt:=True)
        Assert.Equal("101010101010", Siren(host, car))
        host.Press(Keys.L, alt:=True)
        Assert.Equal("111111111111", Siren(host, car))
        host.Press(Keys.L, alt:=True)
        For Each m In {"Mode 1 ~n~~y~ACTIVATED", "Mode 2 ~n~~y~ACTIVATED", "Mode 3 ~n~~y~ACTIVATED", "~n~~y~DEACTIVATED"}
            Assert.True(Saw(host, "Emergency Lighting " & m))
        Next
    End Sub

    <Fact>
    Public Sub WeaponFlashlightFollowsTheHandAndWorksOnlyOnFootWithAHandgun()
        Dim host = StartMod("OTHER|CALLOUTS=False")
        Dim pc = host.Player.Character
        ' The flashlight works only with a handgun, so the player is given Glock ammo first.
        pc.Weapons.Glock.Ammo = 17
        host.Press(Keys.G, alt:=True) : host.Wait(100)
        Assert.True(Saw(host, "[light] on at " & pc.GetBonePosition(Bone.RightHand).ToString()))
        ' The position is checked again after a move, showing that the light follows the right
        ' hand.
        host.Move(New Vector3(110, 1200, 15)) : host.Wait(100)
        Assert.True(Saw(host, "[light] on at " & pc.GetBonePosition(Bone.RightHand).ToString()))
        pc.Weapons.Select(Weapon.SMG_Uzi) : host.Wait(100)
        ' Selecting an Uzi switches the light off with a message and leaves flashlon False.
        Assert.True(Saw(host, "The flashlight attachment only works with handguns"))
        Assert.False(GlobalVars.flashlon)
        pc.Weapons.Select(Weapon.Handgun_Glock)
        host.Press(Keys.G, alt:=True) : host.Wait(100) : host.Press(Keys.G, alt:=True) : host.Wait(100)
        Assert.True(Saw(host, "Weapon flashlight switched off."))
        ' There are two off lines: one from the Uzi switch and one from the second Alt+G press.
        Assert.Equal(2, Times(host.Log, "[light] off at "))
        World.CreateVehicle("POLICE", pc.Position) : host.Enter()
        host.Press(Keys.G, alt:=True) : host.Wait(100)
        Assert.False(GlobalVars.flashlon)
        ' In a vehicle Alt+G does not switch the light on, so the switched-on text still counts
        ' two, one from each earlier on-foot press.
        Assert.Equal(2, Times(host.Log, "[text] ~y~[INFO]~w~ Weapon flashlight switched on."))
    End Sub

    <Fact>
    Public Sub DisarmTakesTheWeaponOfAnArmedPedWithinThreeUnits()
        Dim host = StartMod("OTHER|CALLOUTS=False")
        Dim pc = host.Player.Character
        Dim far = World.CreatePed("M_Y_STREET_04", pc.GetOffsetPosition(New Vector3(0, 5, 0)))
        far.Weapons.Glock.Ammo = 17
        host.Press(Keys.D, alt:=True) : host.Wait(2000)
        ' The armed ped 5 units ahead is out of reach, so it keeps its Glock after Alt+D.
        Assert.Equal(Weapon.Handgun_Glock, far.Weapons.CurrentType)
        ' A crowd of eleven others around the player does not stop it.
        For n = 1 To 11 : World.CreatePed("M_Y_STREET_04", pc.GetOffsetPosition(New Vector3(1, 2, 0))) : Next
        Dim near = World.CreatePed("M_Y_STREET_04", pc.GetOffsetPosition(New Vector3(0, 2, 0)))
        near.Weapons.Glock.Ammo = 17
        host.Press(Keys.D, alt:=True) : host.Wait(2000)
        ' The ped 2 units ahead is within three units, so it loses its weapon and now hates the
        ' player.
        Assert.Equal(Weapon.Unarmed, near.Weapons.CurrentType)
        Assert.Equal(Relationship.Hate, near.Relationships(RelationshipGroup.Player))
    End Sub

    <Fact>
    Public Sub TrunkOfAPoliceCarRestocksTheOfficer()
        Dim host = StartMod("OTHER|CALLOUTS=False")
        Dim pc = host.Player.Character
        World.CreateVehicle("POLICE", pc.GetOffsetPosition(New Vector3(0, 3.5F, 0)))
        ' The police car is 3.5 units ahead, and after Alt+T and 7 seconds the player has 17 Glock
        ' rounds, 12 shells and 100 armour.
        host.Press(Keys.T, alt:=True) : host.Wait(7000)
        Assert.Equal(17, pc.Weapons.Glock.Ammo)
        Assert.Equal(12, pc.Weapons.BasicShotgun.Ammo)
        Assert.Equal(100, pc.Armor)
    End Sub

    <Fact>
    Public Sub SpeechCoffeeAndRadioKeys()
        Dim host = StartMod("OTHER|CALLOUTS=False")
        ' Drinking or talking before the cup or radio is held is refused with an error for each.
        host.Press(Keys.J, alt:=True) : host.Press(Keys.E, alt:=True)
        Assert.True(Saw(host, "[ERROR]~w~ You must get a coffee cup first"))
        Assert.True(Saw(host, "[ERROR]~w~ You need to be holding the radio first"))
        host.Press(Keys.K, alt:=True) : host.Press(Keys.J, alt:=True)
        host.Press(Keys.R, alt:=True) : host.Press(Keys.E, alt:=True)
        Assert.True(Saw(host, """drink_a"" ""amb@coffee_idle_m"""))
        Assert.True(Saw(host, """walk_answer_radio_a"" ""cop_wander_radio"""))
        ' Holding the cup and the radio leaves two objects at the player's position.
        Assert.Equal(2, host.Entities.OfType(Of GTA.Object).Count(Function(o) o.Position = host.Player.Character.Position))
        For Each k In {Keys.X, Keys.C, Keys.V, Keys.I, Keys.U}
            host.Press(k, alt:=True)
        Next
        For Each s In {"DRAW_BATON", "CHASE_SOLO", "FIGHT", "INTIMIDATE"}
            ' Each speech key is logged as a line spoken by ped#1, and gun@cops must also appear
            ' after the presses.
            Assert.True(Saw(host, "[speech] ped#1 " & s))
        Next
        Assert.True(Saw(host, "gun@cops"))
        Dim armed = World.CreatePed("M_Y_STREET_04", New Vector3(100, 1205, 15))
        armed.Weapons.Glock.Ammo = 17
        host.Aim(armed) : host.Press(Keys.Z, alt:=True)
        ' Either gun line is accepted, since which one is spoken is left open.
        Assert.True(Saw(host, "[speech] ped#1 SPOT_GUN") Or Saw(host, "[speech] ped#1 SPOT_WEAPON"))
    End Sub

    <Fact>
    Public Sub DebugRecoveryGivesControlAndHealthBack()
        Dim host = StartMod("OTHER|CALLOUTS=False")
        ' Before F8 the player is frozen, has no control and has 40 health.
        host.Player.CanControlCharacter = False : host.Player.Character.FreezePosition = True
        host.SetHealth(host.Player.Character, 40)
        host.Press(Keys.F8) : host.Wait(2500)
        Assert.Equal(100, host.Player.Character.Health)
        Assert.True(host.Player.CanControlCharacter And Not host.Player.Character.FreezePosition)
        Assert.True(Saw(host, "Debug completed, if any scripts have crashed"))
        Assert.True(Saw(host, "To reload scripts open the console"))
    End Sub

    <Fact>
    Public Sub PlayerDeathCountsOneOfficerDown()
        Dim proxy = Net.WebRequest.DefaultWebProxy
        ' The default proxy now points at a local WebServices.Program listener started with port
        ' 0, so the mod's web requests land in its Lines.
        Net.WebRequest.DefaultWebProxy = New Net.WebProxy("http://127.0.0.1:" & WebServices.Program.Start("--port", "0"))
        Try
            ' The count is taken before starting, because calls from earlier tests may already be
            ' in the list.
            Dim before = Times(WebServices.Program.Lines, "counter officersdown")
            Dim host = StartMod("OTHER|CALLOUTS=False", "SERVICES|ENABLED=True")
            host.SetHealth(host.Player.Character, 0) : host.Wait(1000)
            ' The count goes out from the thread pool, behind earlier hosts' web calls.
            For i = 1 To 1200
                If Times(WebServices.Program.Lines, "counter officersdown") > before Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' A further 500 ms wait makes sure no second count follows, so exactly one can be
            ' asserted.
            Threading.Thread.Sleep(500)
            Assert.Equal(before + 1, Times(WebServices.Program.Lines, "counter officersdown"))
        Finally
            WebServices.Program.Stop()
            ' The server is stopped and the proxy restored even when an assert fails, so later
            ' tests are not routed through a stopped listener.
            Net.WebRequest.DefaultWebProxy = proxy
        End Try
    End Sub

    <Fact>
    Public Sub OnDutyTickClearsTheWantedLevelAndShoutsOncePerJacking()
        Dim host = OnDuty()
        ' On duty, a wanted level of 4 is cleared within 200 ms and the wanted multiplier stays at
        ' zero.
        host.Player.WantedLevel = 4 : host.Wait(200)
        Assert.Equal(0, host.Player.WantedLevel)
        Assert.Equal(0F, Game.WantedMultiplier)
        host.Exit() : host.Move(New Vector3(300, 300, 10))
        host.Run("car ADMIRAL 300 301 10 driver")
        host.Enter() : host.Wait(1500)
        ' Entering the ADMIRAL that has a driver is a jacking, and the shout must be logged once
        ' rather than on every tick.
        Assert.Equal(1, Times(host.Log, "[speech] ped#1 GET_OUT_OF_CAR_SHOUT"))
    End Sub

    <Fact>
    Public Sub CSharpExampleAndPedWrapper()
        Dim host = StartMod("OTHER|CALLOUTS=False")
        CSharp.Example.Test()
        Assert.True(Saw(host, "[text] I'm written in C# and was called from VB.NET"))
        Assert.True(GlobalVars.flashlon)
        Dim at = New Vector3(120, 1200, 15)
        ' Each CSharp.Ped constructor is built and unwrapped with ToGTAPed, and the parameterless
        ' one lands at the player's position.
        Dim peds = {New CSharp.Ped(), New CSharp.Ped(at), New CSharp.Ped("M_Y_COP", at), New CSharp.Ped(at, Gender.Female), New CSharp.Ped("M_Y_SWAT", at, RelationshipGroup.Cop)}.Select(Function(p) p.ToGTAPed()).ToList()
        Assert.All(peds, Sub(p) Assert.Contains(p, host.Entities))
        Assert.Equal(host.Player.Character.Position, peds(0).Position)
        Assert.Equal("M_Y_COP", peds(2).Model.ToString())
        Assert.Equal(Gender.Female, peds(3).Gender)
        Assert.Equal(RelationshipGroup.Cop, peds(4).RelationshipGroup)
        ' Casting the Player to CSharp.Ped wraps the existing character, so ToGTAPed returns that
        ' same ped and creates no new one.
        Assert.Same(host.Player.Character, CType(host.Player, CSharp.Ped).ToGTAPed())
    End Sub
End Class
