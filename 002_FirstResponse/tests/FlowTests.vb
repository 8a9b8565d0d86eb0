' Arrest and ticket, gunpoint arrest, frisk, traffic stop and pursuit, driven from the host with the player's keys.
Public Class FlowTests
    ''' <summary>
    ''' StartMod replaces the ini line that starts with "CALLOUTS=", or inserts it under [OTHER]
    ''' when there is none.
    ''' </summary>
    Const NoCallouts = "OTHER|CALLOUTS=False"

    ''' <summary>
    ''' Each call builds a fresh host with the mod's shared state reset; GoOnDuty asserts the duty
    ''' flag, so a failed duty setup fails the calling test here.
    ''' </summary>
    Private Shared Function OnDuty() As Host
        Dim host = StartMod(NoCallouts)
        GoOnDuty(host)
        Return host
    End Function

    ''' <summary>
    ''' The wait advances game time, so the mod's ticks react to the key before the next step.
    ''' </summary>
    Private Shared Sub Tap(host As Host, key As Keys, ms As Integer)
        host.Press(key) : host.Wait(ms)
    End Sub

    ''' <summary>
    ''' The key stays down for ms of game time before it is released, as the Y arrest and frisk
    ''' holds need.
    ''' </summary>
    Private Shared Sub HoldFor(host As Host, key As Keys, ms As Integer)
        host.Hold(key) : host.Wait(ms) : host.Release(key)
    End Sub

    ''' <summary>
    ''' Each text is its own assertion message, so a failure names the missing text. Saw searches
    ''' the whole log since the host started, so order does not matter.
    ''' </summary>
    Private Shared Sub SawAll(host As Host, ParamArray texts As String())
        For Each t In texts
            Assert.True(Saw(host, t), t)
        Next
    End Sub

    ' A new ped 2 units ahead of the player, on a spot 10 units from the last one.
    Private Shared Function NewPed(host As Host) As Ped
        ' The offset is in the player's own frame; on the next line Y = 2 places the ped in front
        ' of the player.
        host.Move(host.Player.Character.GetOffsetPosition(New Vector3(10, 0, 0)))
        Return World.CreatePed("M_Y_STREET_04", host.Player.Character.GetOffsetPosition(New Vector3(0, 2, 0)))
    End Function

    ' Arrest on foot: the ped stops and is held, and the player walks in front of it.
    Private Shared Function StopPed(host As Host) As Ped
        Dim ped = NewPed(host)
        ' Contains checks every task given so far, not only the latest, so a "Wait -1" given
        ' within the 6 s passes.
        host.Press(Keys.H, alt:=True) : host.Wait(6000)
        Assert.Contains("Wait -1", ped.Task.Given)
        host.Move(ped.GetOffsetPosition(New Vector3(0, 1.1F, 0))) : host.Wait(1000)
        Return ped
    End Function

    ' Y arrests; the player cuffs from behind, steps in front, walks to the police car and seats the suspect (NumPad6).
    Private Shared Function ArrestedAtTheCar(host As Host) As Ped
        ' The player leaves the car first because an arrest from a vehicle is refused, as
        ' ArrestRefusals expects.
        host.Exit()
        Dim ped = StopPed(host)
        HoldFor(host, Keys.Y, 1000)
        host.Move(ped.GetOffsetPosition(New Vector3(0, -0.8F, 0))) : host.Wait(1000)
        host.Move(ped.GetOffsetPosition(New Vector3(0, 1.1F, 0))) : host.Wait(1000)
        ' The point is 1.5 to the car's right and 1 back, by the right rear door that the suspect
        ' is later asserted to enter.
        host.Move(host.Player.LastVehicle.GetOffsetPosition(New Vector3(1.5F, -1, -0.5F))) : host.Wait(1000)
        ' The menu sprite must be showing before NumPad6 is pressed.
        SawAll(host, "[sprite] fors.png")
        Tap(host, Keys.NumPad6, 1000)
        Return ped
    End Function

    ' Frisk, Y, then Sprint and the search; armed: a gun is on the ped when searched. "" when the ped ran at Y.
    Private Shared Function Search(host As Host, armed As Boolean) As String
        Dim ped = NewPed(host)
        host.Press(Keys.F, alt:=True) : HoldFor(host, Keys.Y, 600)
        ' A ped that ran leaves FriskState short of Frisk3. The "" returned then lands in the
        ' caller's set, which does not matter because the caller only needs all outcomes present.
        If FriskState <> AllStates.Frisk3 Then Return ""
        ' Ammo is given after the Y hold, just before the search, so the search finds a weapon.
        If armed Then ped.Weapons.Glock.Ammo = 10
        host.HoldGameKey(GameKey.Sprint) : host.Wait(10000) : host.ReleaseGameKey(GameKey.Sprint)
        ' Substring(15) drops the prefix "[speech] ped#1 ", so "[speech] ped#1 FOUND_NOTHING"
        ' gives "FOUND_NOTHING". Last throws if no such line was logged.
        Dim found = host.Log.Last(Function(l) l.StartsWith("[speech] ped#1 FOUND_")).Substring(15)
        Dim last = ped.Task.Given.Last()
        ' After nothing is found, the ped must wander. After a find, he is either held with the
        ' arrest hint shown or has fled; the last task is the failure message.
        If found = "FOUND_NOTHING" Then Assert.Equal("WanderAround", last) Else Assert.True(If(last = "Wait -1", Saw(host, "You can arrest the suspect by pressing ALT + H"), last.StartsWith("FleeFromChar")), last)
        Return found
    End Function

    ' A driven car 10 units ahead of the player's police car, which first moves on 30 units.
    Private Shared Function CarAhead(host As Host) As Ped
        ' CurrentVehicle must exist, so the player has to be seated, as after OnDuty. The car is
        ' spawned 10 units forward of the police car's new spot.
        host.Move(host.Player.Character.CurrentVehicle.GetOffsetPosition(New Vector3(30, 0, 0)))
        Dim car = World.CreateVehicle("SULTAN", host.Player.Character.CurrentVehicle.GetOffsetPosition(New Vector3(0, 10, 0)))
        Dim driver = World.CreatePed("M_Y_STREET_04", car.Position)
        ' The driver, not the car, is returned; callers compare him with GlobalVars.driver and
        ' read his tasks.
        driver.WarpIntoVehicle(car, VehicleSeat.Driver)
        Return driver
    End Function

    ' Pull at the car ahead, and Pull again (cancel) while its driver pulls over, until he flees.
    Private Shared Function Fleeing(host As Host) As Ped
        Dim driver = CarAhead(host)
        ' Each round starts a stop, then cancels it; onchase is read between the two presses, for
        ' at most 40 rounds.
        For i = 1 To 40
            host.Press(Keys.S, alt:=True)
            If onchase Then Exit For
            host.Press(Keys.S, alt:=True)
        Next
        ' Fails when none of the 40 rounds started a chase.
        Assert.True(onchase)
        Return driver
    End Function

    ' A new host, on duty, where the car ahead pulled over (stage 1).
    Private Shared Function Stopped() As Host
        ' Each try uses a new host. A stop that misses stage 1 is dropped, and Nothing comes back
        ' after ten misses.
        For i = 1 To 10
            Dim host = OnDuty()
            CarAhead(host)
            host.Press(Keys.S, alt:=True)
            If PullState = AllStates.POStage1 Then Return host
        Next
        Return Nothing
    End Function

    ' The player parks behind the stopped car, gets out and walks to the window (stage 6); again when the driver flees.
    Private Shared Function AtTheWindow() As Host
        ' Each try calls Stopped, which can itself build up to ten hosts.
        For i = 1 To 10
            Dim host = Stopped()
            host.Wait(6000)
            ' 7 units behind the stopped car, after 6 s for it to pull over.
            host.Move(GlobalVars.pulled.GetOffsetPosition(New Vector3(0, -7, 0))) : host.Wait(1000)
            host.Exit() : host.Wait(1000)
            ' 1 unit to the driver's left, at the window; 5 s let the stop reach stage 6.
            host.Move(GlobalVars.pulldriver.GetOffsetPosition(New Vector3(-1, 0, 0))) : host.Wait(5000)
            If PullState = AllStates.POStage6 Then Return host
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub TicketOnFootTakesTheNumPadFineAndCountsTheCited()
        Dim host = StartMod(NoCallouts)
        ' Paired by index: NumPad9 pays 100, NumPad6 pays 60, NumPad3 pays 40.
        Dim ks = {Keys.NumPad9, Keys.NumPad6, Keys.NumPad3}, fines = {100, 60, 40}
        For i = 0 To 2
            ' A new stop is tried, up to 10 times, until the money rises; the equality then checks
            ' that exactly that fine was added.
            Dim money = host.Player.Money, tries = 0
            Do
                StopPed(host) : HoldFor(host, Keys.N, 1000)
                Tap(host, ks(i), 12000) : tries += 1
            Loop Until host.Player.Money > money OrElse tries = 10
            Assert.Equal(money + fines(i), host.Player.Money)
            ' The shift count rises by one per paid fine, so the three rounds expect 1, 2 and 3.
            Assert.True(Saw(host, "You've now cited " & (i + 1) & " people on this shift"))
        Next
        SawAll(host, "AMB_CLIPBOARD", "[sprite] option4.png")
    End Sub

    <Fact>
    Public Sub ArrestOnFootCuffsTheSuspectThenReleasesHimOrDrivesHimToTheNearestStation()
        Dim host = OnDuty()
        Dim ped = ArrestedAtTheCar(host)
        SawAll(host, "Enter the checkpoint to handcuff the subject", "Walk the suspect over to your vehicle")
        ' The suspect must have been tasked into the right rear seat of the player's last car.
        Assert.Contains("EnterVehicle " & host.Player.LastVehicle.ToString() & " RightRear", ped.Task.Given)
        ' A second NumPad6 releases him: he wanders off with the cuffed walk as a secondary
        ' upper-body animation.
        Tap(host, Keys.NumPad6, 1000)
        Assert.Equal("WanderAround", ped.Task.Given.Last())
        SawAll(host, "SECONDARY_UPPER_BODY " & ped.ToString() & " ""idle"" ""move_m@h_cuffed"" 4 False")
        ped = ArrestedAtTheCar(host)
        ' NumPad9 on a second arrest sets a route; driving to Action_Duty.nextPD1 then hands the
        ' suspect in.
        Tap(host, Keys.NumPad9, 1000)
        SawAll(host, "added on 80, 1251, 16", "RouteActive True")
        host.Enter() : host.Move(Action_Duty.nextPD1) : host.Wait(5000)
        Assert.False(ped.Exists() OrElse ast <> AllStates.Off)
    End Sub

    <Fact>
    Public Sub ArrestRefusals()
        Dim host = StartMod(NoCallouts)
        World.CreateVehicle("SULTAN", host.Player.Character.Position)
        host.Enter() : host.Press(Keys.H, alt:=True) : host.Exit()
        ' Aim stays held for the rest of the test, so the later Alt+H presses all come while
        ' aiming.
        host.HoldGameKey(GameKey.Aim) : host.Press(Keys.H, alt:=True)
        Dim armed = NewPed(host)
        armed.Weapons.Glock.Ammo = 10
        host.Aim(armed) : host.Press(Keys.H, alt:=True)
        ' The ped is 8 units ahead, which gives the too-far refusal.
        host.Aim(World.CreatePed("M_Y_STREET_04", host.Player.Character.GetOffsetPosition(New Vector3(0, 8, 0))))
        host.Press(Keys.H, alt:=True) : host.Wait(1000)
        SawAll(host, "You cannot arrest someone whilst in a vehicle!", "You must target a suspect to arrest", "You cant arrest someone if they're armed!", "This suspect is too far away to be arrested.")
        ' None of the four refusals may leave an arrest running.
        Assert.True(ArrestState = AllStates.Off AndAlso ast = AllStates.Off)
    End Sub

    <Fact>
    Public Sub GunpointArrestCuffsTheSuspectAndDeletionListGivesHimUpFarAway()
        Dim host = StartMod(NoCallouts)
        Dim ped As Ped = Nothing
        ' Up to ten peds are tried until one leaves ArrestState at S212.
        For i = 1 To 10
            ped = NewPed(host)
            host.Aim(ped) : host.Press(Keys.H, alt:=True) : host.Wait(1000)
            If ArrestState = AllStates.S212 Then Exit For
        Next
        SawAll(host, "Keep the suspect at gunpoint and walk up behind them")
        host.Move(ped.GetOffsetPosition(New Vector3(0, -1, 0))) : host.Wait(8000)
        Assert.True(ped.Animation.isPlaying(New AnimationSet("missbankjob"), "hndcuff_lieloop") AndAlso ped.isRequiredForMission)
        ' Moving 60 units away after aiming stops: the ped is kept but no longer marked as needed
        ' for the mission.
        host.Aim(Nothing) : host.Move(ped.GetOffsetPosition(New Vector3(0, 60, 0))) : host.Wait(2000)
        Assert.True(ped.Exists() AndAlso Not ped.isRequiredForMission)
    End Sub

    <Fact>
    Public Sub FriskStopsTheSuspectAndFindsAWeaponStolenCardsOrNothing()
        Dim host = OnDuty()
        host.Exit()
        Dim all As New HashSet(Of String) From {"FOUND_WEAPON_ON_PED", "FOUND_STOLEN_BANK_CARDS", "FOUND_NOTHING"}, seen As New HashSet(Of String)
        For i = 1 To 60
            ' Peds are armed only until a weapon has been found; later unarmed peds leave room for
            ' stolen cards or nothing, within 60 searches.
            seen.Add(Search(host, Not seen.Contains("FOUND_WEAPON_ON_PED")))
            If seen.IsSupersetOf(all) Then Exit For
        Next
        Assert.Superset(all, seen)
        SawAll(host, "PLACE_HANDS_ON_HEAD")
    End Sub

    <Fact>
    Public Sub FriskRefusals()
        Dim host = StartMod(NoCallouts)
        host.Press(Keys.F, alt:=True)
        SawAll(host, "You must be on duty to search someone.")
        ' A new on-duty host replaces the off-duty one; it starts seated, which gives the vehicle
        ' refusal.
        host = OnDuty()
        host.Press(Keys.F, alt:=True)
        SawAll(host, "You cannot frisk someone whilst in a vehicle!")
        host.Exit()
        NewPed(host).isInCombat = True
        host.Press(Keys.F, alt:=True)
        SawAll(host, "You can't frisk combative subjects!")
        Assert.Equal(AllStates.Off, FriskState)
    End Sub

    <Fact>
    Public Sub TrafficStopRunsThroughTheIdCheckToATicket()
        Dim host = AtTheWindow()
        SawAll(host, "Park up behind the vehicle.", "[sprite] introtext.png", "Exit your vehicle.", "Walk up to the driver side window.", "[sprite] option1.png")
        Tap(host, Keys.NumPad3, 3000)
        Tap(host, Keys.NumPad9, 15000)
        ' The ID line must hold a two-word name, a DOB whose year starts with 19, and a Status of
        ' Valid or Not valid.
        Assert.Contains(host.Log, Function(l) Text.RegularExpressions.Regex.IsMatch(l, "^\[text\] Name: \w+ \w+ DOB: \d+/\d+/19\d\d Status: (Not v|V)alid$"))
        Tap(host, Keys.NumPad9, 1000)
        Tap(host, Keys.NumPad9, 9000)
        SawAll(host, "PULLED_OVER_SPEEDING", "The driver has paid the citation of $100")
        Assert.Equal(100, host.Player.Money)
        ' After paying, the driver drives on in his own car.
        Assert.Equal("CruiseWithVehicle " & GlobalVars.pulled.ToString(), GlobalVars.pulldriver.Task.Given.Last())
    End Sub

    <Fact>
    Public Sub TrafficStopEndsInAReleaseOrTheDriverGettingOut()
        Dim host = AtTheWindow()
        ' NumPad9, 6, 3 end the stop with a release: stop off, car unfrozen, driver cruising away.
        Tap(host, Keys.NumPad9, 3000)
        Tap(host, Keys.NumPad6, 1000)
        Tap(host, Keys.NumPad3, 1000)
        Assert.Equal(AllStates.Off, PullState)
        Assert.False(GlobalVars.pulled.FreezePosition)
        Assert.Equal("CruiseWithVehicle " & GlobalVars.pulled.ToString(), GlobalVars.pulldriver.Task.Given.Last())
        ' Up to ten new stops are tried until three NumPad6 presses end without a chase, with the
        ' driver out of the car.
        For i = 1 To 10
            host = AtTheWindow()
            Tap(host, Keys.NumPad6, 3000)
            Tap(host, Keys.NumPad6, 1000)
            Tap(host, Keys.NumPad6, 3000)
            If Not onchase Then Exit For
        Next
        SawAll(host, "GET_OUT_OF_CAR", "Now that the suspect has left the vehicle")
        Assert.False(GlobalVars.pulldriver.isInVehicle())
    End Sub

    <Fact>
    Public Sub TrafficStopRefusalsAndCancel()
        Dim host = Stopped()
        ' Alt+S during stage 1 cancels the stop.
        host.Press(Keys.S, alt:=True)
        Assert.Equal(AllStates.Off, PullState)
        SawAll(host, "Traffic stop cancelled.")
        host.Exit() : World.CreateVehicle("SULTAN", host.Player.Character.Position)
        host.Enter() : host.Press(Keys.S, alt:=True) : host.Exit()
        SawAll(host, "You must be in a law enforcement vehicle to use this feature")
        ' After Alt+P the police car is refused as off duty, so the press takes the player off
        ' duty.
        host.Press(Keys.P, alt:=True) : host.Wait(500)
        World.CreateVehicle("POLICE", host.Player.Character.Position)
        host.Enter() : host.Press(Keys.S, alt:=True)
        SawAll(host, "You must be on duty to use this")
        Assert.Equal(AllStates.Off, PullState)
    End Sub

    <Fact>
    Public Sub PursuitKeysSendBackupTwoHelisAtMostAndNooseOnlyInAChase()
        Dim host = OnDuty()
        ' Before any chase, none of the three keys may send help.
        host.Press(Keys.F10) : host.Press(Keys.F11) : Tap(host, Keys.F12, 1000)
        Assert.False(Saw(host, "en-route") OrElse Saw(host, "inbound"))
        Assert.Equal(Fleeing(host), GlobalVars.driver)
        Tap(host, Keys.F10, 500)
        ' Three F11 presses: two helicopters, then "unavailable"; the count below checks that
        ' exactly two exist.
        For i = 1 To 3
            Tap(host, Keys.F11, 500)
        Next
        Tap(host, Keys.F12, 500)
        SawAll(host, "Police assistance en-route", "Helicopter support en-route", "Another air unit is en-route", "Air support unavailable at this time", "NOOSE team inbound to assist")
        Assert.Equal(2, host.Entities.Where(Function(e) e.Model = New Model("Polmav")).Count())
    End Sub

    <Fact>
    Public Sub PursuitFinishesOnDeathArrestOrLossAndItsLeftoversAreGivenUp()
        Dim host = OnDuty()
        ' The chase ends three ways: the suspect killed, the suspect arrested at gunpoint (AS41),
        ' or the suspect lost 500 units away.
        host.SetHealth(Fleeing(host), 0) : host.Wait(500)
        Assert.True(Saw(host, "KILLED_SUSPECT") AndAlso Not onchase)
        Dim driver = Fleeing(host)
        host.Exit() : host.Aim(driver) : host.Press(Keys.H, alt:=True) : host.Wait(500)
        Assert.Equal(AllStates.AS41, ArrestState)
        Assert.True(Saw(host, "Code 4 - We have the suspect in custody.") AndAlso Not onchase)
        ' Enter comes first because CarAhead needs the player seated.
        host.Aim(Nothing) : host.Enter() : Fleeing(host)
        ' F11 and F12 bring a helicopter and NOOSE, so the loss can be checked to give them up.
        host.Press(Keys.F11) : Tap(host, Keys.F12, 500)
        host.Move(host.Player.Character.GetOffsetPosition(New Vector3(500, 0, 0))) : host.Wait(2000)
        Assert.True(Saw(host, "Be advised we no longer have a visual on the suspect.") AndAlso Not onchase)
        ' The air unit, its pilot and the first NOOSE entity must each be logged as no longer
        ' needed.
        For Each e As Entity In {airunit, airunit.GetPedOnSeat(VehicleSeat.Driver), host.Entities.First(Function(n) n.Model = New Model("NOOSE"))}
            Assert.True(Saw(host, e.ToString() & " no longer needed"), e.ToString())
        Next
    End Sub
End Class
