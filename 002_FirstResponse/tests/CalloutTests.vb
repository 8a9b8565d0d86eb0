''' <summary>
''' These tests drive the mod through a test host to check each of the five callouts end to end: how
''' the dispatcher starts one, the scene it builds, and each way it ends. Randomness is steered by
''' replacing the dispatcher's private shared Random with a Draws, whose queued values come out
''' before any real draw. Each callout's private shared lists are read by reflection so that a test
''' can approach, aim at or kill its peds. Start sets missionState directly and waits one 250 ms
''' dispatcher tick, which skips the 30 to 90 second gap and the announcement. Shared fields such as
''' missionState and rnd keep their values from one Start to the next within a test.
''' </summary>
Public Class CalloutTests
    ''' <summary>Callouts' dice: the queued draws first, then random ones.</summary>
    Private Class Draws
        Inherits Random
        ''' <summary>
        ''' GetRandomValue calls rnd.Next(min, max + 1), and this override answers that call. A
        ''' queued value is returned as it is, even if it lies outside the requested range.
        ''' </summary>
        Public ReadOnly Queue As New Queue(Of Integer)
        Public Overrides Function [Next](min As Integer, max As Integer) As Integer
            ' When the queue is empty it falls back to real draws, so a test queues only the first
            ' draws it wants fixed, in the order the code asks for them.
            Return If(Queue.Count > 0, Queue.Dequeue(), MyBase.Next(min, max))
        End Function
    End Class

    ''' <summary>
    ''' rnd and each callout's lists are Private Shared fields, so both NonPublic and Static are
    ''' needed; with these flags an instance field would not be found.
    ''' </summary>
    Private Const Hidden = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static

    ''' <summary>A callout's own state, e.g. its peds.</summary>
    Private Shared Function State(Of T)(callout As String, name As String) As T
        ' Finds the type FirstResponse.<callout> in the dispatcher's assembly and reads the shared
        ' field with Nothing as the target. The result is the live list, so later changes show
        ' through it. A wrong callout or field name gives Nothing, and the chained call then
        ' throws NullReferenceException.
        Return CType(GetType(Callouts).Assembly.GetType("FirstResponse." & callout).GetField(name, Hidden).GetValue(Nothing), T)
    End Function

    Private Shared Function OnDuty(ParamArray ini As String()) As Host
        Dim host = StartMod(ini)
        GoOnDuty(host)
        Return host
    End Function

    ''' <summary>Queues the draws that Callouts.GetRandomValue gives next.</summary>
    Private Shared Sub Dice(draws As Integer())
        Dim d As New Draws
        For Each v In draws : d.Queue.Enqueue(v) : Next
        ' This replaces rnd for the whole dispatcher until the next Dice. Once the queue runs dry,
        ' every later draw is random again.
        GetType(Callouts).GetField("rnd", Hidden).SetValue(Nothing, d)
    End Sub

    ''' <summary>Starts the callout as the dispatcher does.</summary>
    Private Shared Sub Start(host As Host, kind As Callouts.eMissionState, ParamArray draws As Integer())
        ' Setting missionState skips the Off branch, so no announcement is made and none of the
        ' dispatcher's own draws is taken. The 250 ms wait is one tick at the dispatcher's
        ' Interval, in which the callout takes its first step with the queued draws.
        Dice(draws) : Callouts.missionState = kind : host.Wait(250)
    End Sub

    Private Shared Sub Near(host As Host, target As Vector3, distance As Single)
        ' Moves the player distance units east of the target along X only, then waits two ticks so
        ' the callout's distance checks run.
        host.Move(New Vector3(target.X + distance, target.Y, target.Z)) : host.Wait(500)
    End Sub

    ''' <summary>Holds the key for one tick per pair of draws.</summary>
    Private Shared Sub Hold(host As Host, key As Keys, ParamArray draws As Integer())
        ' The key stays down 125 ms per draw, which is one tick per pair of draws: four draws hold
        ' it for 500 ms, two ticks. One more tick follows the release.
        Dice(draws) : host.Hold(key) : host.Wait(125 * draws.Length) : host.Release(key) : host.Wait(250)
    End Sub

    <Fact>
    Public Sub CalloutsComeOnDutyAFailedSpawnIsCode4AndNoneComeWhenDisabled()
        Dim host = OnDuty()
        ' With the ped pool full the mugging cannot place its peds, so it must end as code 4 with
        ' missionState back at Off.
        host.PedPoolFull = True
        Start(host, Callouts.eMissionState.Mugging)
        Assert.True(Saw(host, "Disregard, incident is code 4."))
        Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)
        host.PedPoolFull = False
        ' 401 waits of 250 ms come to about 100 seconds, past the 90 seconds (360 ticks) that is
        ' the longest gap the dispatcher can draw, so a callout must have started by the end of
        ' the loop.
        For t = 0 To 400
            If Callouts.missionState <> Callouts.eMissionState.Off Then Exit For
            host.Wait(250)
        Next
        Assert.NotEqual(Callouts.eMissionState.Off, Callouts.missionState)
        Assert.True(Saw(host, "~b~[RADIO]~w~ Reports of"))

        ' With callouts disabled in the ini, 100 seconds pass with no announcement, which is
        ' longer than any gap.
        host = OnDuty("OTHER|CALLOUTS=False")
        host.Wait(100000)
        Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)
        Assert.False(Saw(host, "Reports of"))
    End Sub

    <Fact>
    Public Sub DrugDealFightsFleesOrSurrenders()
        Dim host = OnDuty()
        host.Move(New Vector3(100, 1200, 15))
        ' The single queued draw steers the outcome, as the asserts after each start check. With
        ' 10 both dealers fight, with 60 one flees and one fights, and with 95 one surrenders
        ' while the other flees.
        Start(host, Callouts.eMissionState.DrugDeal, 10)
        Dim d = State(Of List(Of Ped))("DrugDeal", "criminals")
        ' The deal is placed 50 to 200 units from the player.
        Assert.InRange(host.Player.Character.Position.DistanceTo(d(0).Position), 50, 200)
        Near(host, d(0).Position, 10)
        Assert.All(d, Sub(x) Assert.StartsWith("FightAgainst", x.Task.Given.Last()))
        host.SetHealth(d(0), 0) : host.SetHealth(d(1), 0) : host.Wait(500)
        Assert.True(Saw(host, "Suspects taken down, over."))

        Start(host, Callouts.eMissionState.DrugDeal, 60)
        d = State(Of List(Of Ped))("DrugDeal", "criminals")
        Near(host, d(0).Position, 10)
        Assert.StartsWith("FleeFromChar", d(0).Task.Given.Last())
        Assert.StartsWith("FightAgainst", d(1).Task.Given.Last())
        host.SetHealth(d(1), 0) : host.Wait(500)
        ' Aiming at the fleeing dealer from 3 units for 12 seconds brings the arrest, after which
        ' the dealer no longer exists.
        Near(host, d(0).Position, 3) : host.Aim(d(0)) : host.Wait(12000) : host.Aim(Nothing)
        Assert.True(Saw(host, "Be advised, suspect in custody."))
        Assert.False(d(0).Exists())

        Start(host, Callouts.eMissionState.DrugDeal, 95)
        d = State(Of List(Of Ped))("DrugDeal", "criminals")
        Near(host, d(0).Position, 10)
        Assert.StartsWith("HandsUp", d(1).Task.Given.Last())
        Assert.StartsWith("FleeFromChar", d(0).Task.Given.Last())
        host.SetHealth(d(0), 0) : host.Wait(500)
        Assert.True(Saw(host, "The suspect died."))
        Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)

        ' A dealer who dies in the middle of an arrest leaves the next arrest whole.
        For Each dies In {True, False}
            Start(host, Callouts.eMissionState.DrugDeal, 60)
            d = State(Of List(Of Ped))("DrugDeal", "criminals")
            Near(host, d(0).Position, 10) : host.SetHealth(d(1), 0) : host.Wait(500)
            Near(host, d(0).Position, 3) : host.Aim(d(0)) : host.Wait(If(dies, 1000, 12000))
            If dies Then host.SetHealth(d(0), 0)
            host.Aim(Nothing) : host.Wait(500)
        Next
        ' Only the pass without a death reaches ARRESTED. d holds that last pass's dealer, so the
        ' speech line must name him.
        Assert.True(Saw(host, "[speech] " & d(0).ToString() & " ARRESTED"))
    End Sub

    <Fact>
    Public Sub MuggerFleesAndIsArrestedOrFightsAndADeathFailsIt()
        Dim host = OnDuty()
        Start(host, Callouts.eMissionState.Mugging, 10)
        Dim m = State(Of List(Of Ped))("Mugging", "criminals")(0)
        Assert.Equal(Weapon.Handgun_Glock, m.Weapons.CurrentType)
        Near(host, m.Position, 10)
        Assert.True(Saw(host, "MUGGED_HELP"))
        Near(host, m.Position, 3) : host.Aim(m) : host.Wait(12000) : host.Aim(Nothing)
        Assert.True(Saw(host, "Be advised, suspect in custody."))

        ' With draw 90 the mugger fights instead of fleeing.
        Start(host, Callouts.eMissionState.Mugging, 90)
        m = State(Of List(Of Ped))("Mugging", "criminals")(0)
        Near(host, m.Position, 10)
        Assert.StartsWith("FightAgainst", m.Task.Given.Last())
        host.SetHealth(m, 0) : host.Wait(500)
        Assert.True(Saw(host, "Suspect taken down."))

        ' No draws are queued, so the scene is random, but killing either the victim or the mugger
        ' fails the callout.
        Start(host, Callouts.eMissionState.Mugging)
        host.SetHealth(State(Of List(Of Ped))("Mugging", "civilians")(0), 0) : host.Wait(500)
        Assert.True(Saw(host, "The victim died."))
        Start(host, Callouts.eMissionState.Mugging)
        host.SetHealth(State(Of List(Of Ped))("Mugging", "criminals")(0), 0) : host.Wait(500)
        Assert.True(Saw(host, "The suspect died."))
        Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)
        ' A mugger who dies in the middle of an arrest leaves the next arrest whole.
        For Each dies In {True, False}
            Start(host, Callouts.eMissionState.Mugging, 10)
            m = State(Of List(Of Ped))("Mugging", "criminals")(0)
            Near(host, m.Position, 10) : Near(host, m.Position, 3) : host.Aim(m) : host.Wait(If(dies, 1000, 12000))
            If dies Then host.SetHealth(m, 0)
            host.Aim(Nothing) : host.Wait(500)
        Next
        Assert.True(Saw(host, "[speech] " & m.ToString() & " ARRESTED"))
        ' Near the origin, only a spawn point at (0, 0, 0) would be in reach.
        host.Move(New Vector3(-100, -100, 0)) : Start(host, Callouts.eMissionState.Mugging)
        Assert.False(Saw(host, " at 0, 0, 0 heading"))
    End Sub

    <Fact>
    Public Sub RobbersDriveOffAndThePursuitStartsWhenThePlayerArrives()
        Dim host = OnDuty()
        Start(host, Callouts.eMissionState.Robbery)
        Dim car = State(Of List(Of Vehicle))("Robbery", "vehicles")(0)
        Dim robbers = State(Of List(Of Ped))("Robbery", "criminals")
        ' The robbery needs no queued draws: the first robber drives the first vehicle and the
        ' second rides in it.
        Assert.Equal(robbers(0), car.GetPedOnSeat(VehicleSeat.Driver))
        Assert.Equal(car, robbers(1).CurrentVehicle)
        host.Wait(250)
        Assert.True(Saw(host, "Get to the ~r~Suspects"))
        Near(host, car.Position, 20)
        ' Coming within 20 units hands the robbers to the pursuit: onchase is set, the police
        ' focus tracks the car and the callout itself returns to Off.
        Assert.True(onchase)
        Assert.True(Saw(host, "SET_POLICE_FOCUS_WILL_TRACK_CAR " & car.ToString()))
        Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)
    End Sub

    <Fact>
    Public Sub ShootersFightBackupOrAPrankCallIsInvestigated()
        Dim host = OnDuty()
        host.Move(New Vector3(100, 1200, 15))
        Dim armed = False, prank = False
        ' Whether the call is four armed shooters or a prank is drawn at random, so the callout is
        ' repeated up to 60 times until both kinds have been seen.
        For t = 1 To 60
            If armed AndAlso prank Then Exit For
            Start(host, Callouts.eMissionState.Shooting)
            Dim scene = State(Of List(Of Blip))("Shooting", "crim_blips")(0).Position
            Dim shooters = State(Of List(Of Ped))("Shooting", "criminals").ToList()
            ' The scene lies 200 to 600 units away, and the asserted range allows one extra unit
            ' on each side.
            Assert.InRange(host.Player.Character.Position.DistanceTo(scene), 199, 601)
            If shooters.Count = 4 Then
                Assert.All(shooters, Sub(x) Assert.NotEqual(Weapon.Unarmed, x.Weapons.CurrentType))
                ' The M_Y_COP count is taken before arrival, to show that reaching the scene adds
                ' backup cops.
                Dim cops = host.Entities.Where(Function(e) e.Model = "M_Y_COP").Count()
                Near(host, scene, 10)
                Assert.True(Saw(host, "Take down the armed ~r~suspects"))
                Assert.True(host.Entities.Where(Function(e) e.Model = "M_Y_COP").Count() > cops)
                For Each x In shooters : host.SetHealth(x, 0) : Next
                host.Wait(3000)
                Assert.True(Saw(host, "Suspects taken down, over."))
                armed = True
            Else
                ' On a prank call the player must be on foot within 2 units, and the 13-second
                ' wait covers the investigation until it ends.
                host.Exit() : Near(host, scene, 2) : host.Wait(13000)
                Assert.True(Saw(host, "Investigate the area"))
                prank = True
            End If
            Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)
        Next
        Assert.True(armed AndAlso prank)
    End Sub

    <Fact>
    Public Sub SuicidalPersonIsTalkedDownArrestedHarmedOrKilled()
        Dim host = OnDuty()
        host.Move(New Vector3(600, 1500, 15))
        Dim s As Ped = Nothing
        ' Each approach starts a fresh callout and aims at the suspect from 8 units, which opens
        ' the Y/N dialogue.
        Dim approach = Sub()
                           Start(host, Callouts.eMissionState.Suicidal)
                           s = State(Of List(Of Ped))("Suicidal", "civilians")(0)
                           Near(host, s.Position, 8) : host.Aim(s) : host.Wait(500)
                       End Sub
        approach()
        ' No coords are loaded, as the log line below confirms, so the suspect stands 100 units
        ' from where the player was placed.
        Assert.InRange(s.Position.DistanceTo(New Vector3(600, 1500, 15)), 99, 101)
        ' Read as the mod's own web calls may be appending to it.
        Using log As New StreamReader(New FileStream("LCPDFRErrorLogging.txt", FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Assert.Contains("[SUICIDAL] Unable to load coords!", log.ReadToEnd())
        End Using
        Assert.True(Saw(host, "Tap Y to reason with the suspect or N to threaten him."))
        Assert.True(Saw(host, """Suspect's Condition"""))
        ' Two Y taps, each with draws 15 and 2, raise the condition to Good, and one N tap with 50
        ' and 1 drops it to Unstable.
        Hold(host, Keys.Y, 15, 2, 15, 2)
        Assert.True(Saw(host, """Good"""))
        Hold(host, Keys.N, 50, 1)
        Assert.True(Saw(host, """Unstable"""))
        Hold(host, Keys.N, 50, 1)
        host.SetHealth(s, 0) : host.Wait(500)
        Assert.True(Saw(host, "~r~Mission Failed~n~~w~The suspect was killed"))
        Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)

        approach()
        ' Two N taps with draws 50 and 2 end in an arrest, and the 10-second wait lets the arrest
        ' finish.
        Hold(host, Keys.N, 50, 2, 50, 2) : host.Wait(10000)
        Assert.True(Saw(host, "Suspect apprehended, over."))

        approach()
        ' Setting 100 health while the suspect is aimed at still ends with him killed and the
        ' callout Off.
        host.SetHealth(s, 100) : host.Wait(500)
        Assert.True(Saw(host, "The suspect was killed."))
        Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)

        ' Aim lowered, he dies without firing; set to 1 health for the cops, he falls again.
        approach()
        host.Aim(Nothing) : host.Wait(500)
        host.SetHealth(s, 0) : host.Wait(500) : host.SetHealth(s, 0) : host.Wait(500)
        Assert.True(Saw(host, "The suspect used his suicide pill"))
        Assert.Equal(Callouts.eMissionState.Off, Callouts.missionState)
    End Sub
End Class
