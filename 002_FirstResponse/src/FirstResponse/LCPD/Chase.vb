' Runs one scripted police pursuit. StartChase turns the driver of a given vehicle, and any front
' passenger, into a hostile fleeing suspect and sets onchase. While onchase is set, the 250 ms
' Tick handler advances several counters that time wanted-level refreshes, a one-off drive-by
' escalation and the circling orders for up to two helicopters. Tick ends the chase through Finish
' when the suspect dies, is arrested, or gets far enough from the player while off screen. Finish
' clears onchase first, then releases or queues for deletion the suspect, the vehicle, the
' helicopters and nearby cops. While the chase runs, key presses call CreatePursuitCars,
' CreatePursuitHeliCheck and CreateNooseInterceptionTeam, which all aim their units at veh or
' driver, so StartChase must have succeeded before any of them is used.
Imports GTA
Imports System.Windows.Forms

Namespace FirstResponse.LCPD
''' <summary>
''' Script whose Tick and KeyDown handlers do nothing unless onchase is true, so one instance drives
''' one pursuit at a time and StartChase is the only place in this class that sets onchase to true.
''' </summary>
Public Class Chase
    Inherits Script
    ''' <summary>
    ''' Counts ticks toward the drive-by check, which fires when the count equals exactly 100.
    ''' </summary>
    Private dbcounter As Integer = 0
    ''' <summary>
    ''' Starts at 1 and becomes 3 once the chase escalates, either after 700 ticks or when the
    ''' passenger starts drive-bys. CreatePursuitCars reads it to decide whether backup gunners
    ''' fight criminals.
    ''' </summary>
    Private drivingstyle As Integer = 1
    Private copunit As Vehicle
    Private copgunner1 As Ped
    Private copgunner2 As Ped
    Private copgunner3 As Ped
    Private copgunner4 As Ped
    ''' <summary>
    ''' Deleted in Finish if it exists.
    ''' </summary>
    Private airblip As Blip
    Private copdriver As Ped
    Private airblip2 As Blip
    Public Sub New()
        ' Publishes this instance through ObjectVars.lcpdChase.
        ObjectVars.lcpdChase = Me
        ' Tick is raised every 250 ms, so each tick counter below advances four times a second;
        ' for example, 40 ticks is about ten seconds.
        Interval = 250
    End Sub
    ''' <summary>
    ''' Starts a chase only when the vehicle exists and its driver seat holds a ped that exists and
    ''' is neither injured nor dead. If any of these checks fails, nothing changes, onchase keeps
    ''' its old value and the method returns silently.
    ''' </summary>
    Public Sub StartChase(ByVal _player As Player, ByVal _veh As Vehicle, ByVal _carhealth As Integer, ByVal _kill As Boolean, ByVal _defend As Boolean, ByVal _copshelp As Boolean)
        p = _player
        If Exists(_veh) Then
            If Not _veh.isSeatFree(VehicleSeat.Driver) Then
                Dim _driver As Ped = _veh.GetPedOnSeat(VehicleSeat.Driver)
                If Exists(_driver) Then
                    If Not _driver.isInjured Then
                        If Not _driver.isDead Then
                            ' Marks the suspect and the car as mission-required so the game keeps
                            ' them while the pursuit runs; Finish later releases both.
                            _driver.isRequiredForMission = True
                            _veh.isRequiredForMission = True
                            lcpdFunc.SetPed(_driver)
                            _driver.Task.CruiseWithVehicle(_veh, 55.0F, False)
                            _driver.Health = 150
                            _driver.WantedByPolice = True
                            _driver.Enemy = True
                            ' The suspect hates the player and joins the Criminal group, and the
                            ' passenger setup below copies that group.
                            _driver.ChangeRelationship(RelationshipGroup.Player, Relationship.Hate)
                            _driver.RelationshipGroup = RelationshipGroup.Criminal
                            ' The caller chooses the vehicle's starting health, which sets how
                            ' much damage the car can take during the chase.
                            _veh.Health = _carhealth
                            veh = _veh
                            ' With Hardcore on, the suspect blip shows only as an arrow. Otherwise
                            ' it also appears on the map, but only when the player is near.
                            If Hardcore = True Then
                                veh_blip = Blip.AddBlip(veh)
                                veh_blip.Friendly = False
                                veh_blip.Display = BlipDisplay.ArrowOnly
                            Else
                                veh_blip = Blip.AddBlip(veh)
                                veh_blip.Friendly = False
                                veh_blip.Display = BlipDisplay.ArrowAndMap
                                veh_blip.ShowOnlyWhenNear = True
                            End If

                            driver = _driver
                            kill = _kill
                            defend = _defend
                            copshelp = _copshelp
                            ' Every tick counter restarts from zero so a new chase does not
                            ' inherit timings from an earlier one. helicounter and helicounter2
                            ' are reset here because Finish leaves them as they are.
                            counter = 0
                            addcounter = 0
                            startcounter = 0
                            radiocounter = 0
                            delcounter = 0
                            nicount = 0
                            helicount = 0
                            helicounter = 0
                            helicounter2 = 0

                            currentcountervalue = 200

                            nicountvalue = 500
                            hcountvalue = 400

                            helitask = 0
                            dbcounter = 0
                            wtdcounter = 0

                            Dim _weapon As Weapon
                            passenger = Nothing
                            ' A front passenger is made a companion of the driver in the same
                            ' group and given an Uzi with a large ammo supply so it can fire
                            ' drive-bys from the start.
                            If Not veh.isSeatFree(VehicleSeat.RightFront) Then
                                passenger = _veh.GetPedOnSeat(VehicleSeat.RightFront)
                                passenger.isRequiredForMission = True
                                lcpdFunc.SetPed(passenger)
                                passenger.Enemy = True
                                passenger.RelationshipGroup = driver.RelationshipGroup
                                driver.ChangeRelationship(passenger.RelationshipGroup, Relationship.Companion)
                                passenger.ChangeRelationship(driver.RelationshipGroup, Relationship.Companion)
                                passenger.ChangeRelationship(RelationshipGroup.Player, Relationship.Hate)
                                passenger.WillDoDrivebys = True
                                _weapon = Weapon.SMG_Uzi
                                passenger.Weapons(_weapon).Ammo = 30000
                                passenger.Weapons.Select(_weapon)
                            End If

                            ' From here on, Tick does work and the key handlers respond.
                            onchase = True

                            ' Raises a vigilante crime at the suspect's position with level 0; the
                            ' drive-by escalation in Tick raises this to 2 or 4.
                            Native.Function.Call("TRIGGER_VIGILANTE_CRIME", 0, driver.Position.X, driver.Position.Y, driver.Position.Z)
                            Native.Function.Call("SET_POLICE_FOCUS_WILL_TRACK_CAR", veh, True)

                            ' The chase counter goes up once per chase that actually started.
                            lcpdFunc.AddOneToChaseCount()
                            inprogress = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Set true at the end of a successful StartChase and cleared by Finish.
    ''' </summary>
    Private inprogress As Boolean = False
    Private kill, defend, copshelp As Boolean
    ''' <summary>
    ''' Counts ticks between wanted-level refreshes and restarts at 40.
    ''' </summary>
    Private wtdcounter As Integer = 0
    ''' <summary>
    ''' Each tick, the counters advance, timed events fire when a counter reaches its threshold, and
    ''' the end conditions are checked in order: death, custody, escape, on-foot arrest. Each end
    ''' condition calls Finish and leaves at once. The helicopter orders run only if no end
    ''' condition fired.
    ''' </summary>
    Private Sub Chase_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Tick
        If onchase = True Then
            ' Any exception in the tick is logged under PURSUIT and only ends this tick; the chase
            ' goes on next tick, because onchase is still set.
            Try
                counter = counter + 1
                addcounter = addcounter + 1
                startcounter = startcounter + 1
                radiocounter = radiocounter + 1
                helicount = helicount + 1
                nicount = nicount + 1
                delcounter = delcounter + 1
                dbcounter = dbcounter + 1
                wtdcounter = wtdcounter + 1

                ' After 700 ticks (about 175 seconds), backup cars created later get gunners that
                ' fight criminals.
                If startcounter > 700 Then
                    drivingstyle = 3
                End If


                ' Every 40 ticks the suspect and passenger have their wanted status refreshed
                ' through lcpdFunc.Wanted, then the counter restarts.
                If wtdcounter = 40 Then
                    If Exists(driver) Then
                        lcpdFunc.Wanted(driver)
                    End If

                    If Exists(passenger) Then
                        lcpdFunc.Wanted(passenger)
                    End If

                    wtdcounter = 0
                End If

                ' The check runs only when dbcounter equals 100. On a miss roll, dbcounter resets
                ' and the check repeats 100 ticks later. On a hit, or when there is no passenger
                ' in a vehicle, dbcounter is not reset, keeps climbing and never equals 100 again
                ' during this chase.
                If dbcounter = 100 Then
                    If Exists(passenger) Then
                        If Exists(passenger.CurrentVehicle) Then
                            Dim _rand As Integer
                            _rand = lcpdFunc.GenerateRandomValue(3, 1)

                            ' On a hit, the passenger starts drive-bys against both cops and the
                            ' player, driving style escalates to 3, and the vigilante crime level
                            ' is raised to 2 or 4 depending on a second roll.
                            If _rand = 1 Then
                                passenger.WillDoDrivebys = True
                                passenger.Weapons.Uzi.Ammo = 500
                                passenger.ChangeRelationship(RelationshipGroup.Cop, Relationship.Hate)
                                passenger.ChangeRelationship(RelationshipGroup.Player, Relationship.Hate)
                                passenger.WillUseCarsInCombat = True
                                passenger.BlockPermanentEvents = False
                                drivingstyle = 3
                                Player.Character.SayAmbientSpeech("WANTED_LEVEL_INC_TO_2")
                                Dim _rand2 As Integer
                                _rand2 = lcpdFunc.GenerateRandomValue(2, 1)

                                If _rand2 = 1 Then
                                    Native.Function.Call("TRIGGER_VIGILANTE_CRIME", 2, driver.Position.X, driver.Position.Y, driver.Position.Z)
                                Else
                                    Native.Function.Call("TRIGGER_VIGILANTE_CRIME", 4, driver.Position.X, driver.Position.Y, driver.Position.Z)
                                End If
                            Else
                                dbcounter = 0
                            End If
                        End If
                    End If
                End If

                If Exists(driver) Then
                    ' A suspect at zero health or below counts as an accidental death.
                    ' Finish(True) still plays the closing music and police report.
                    If driver.Health < 1 Then
                        Dim _copnumv As Integer = Settings.GetValueInteger("UNITNUMBER", "OTHER", 76)
                        Player.Character.SayAmbientSpeech("KILLED_SUSPECT")
                        lcpdFunc.AddOneToAccidentalDeathCount()
                        Finish(True)
                        Exit Sub
                    End If

                    ' When the suspect is the ped held in ArrestP1, the chase closes as an arrest.
                    If Exists(ArrestP1) Then
                        If driver = ArrestP1 Then
                            lcpdFunc.AddOneToArrestCount()
                            lcpdFunc.DisplayMessage("radio", "Code 4 - We have the suspect in custody.", 2000, True)
                            Finish(True)
                            Exit Sub
                        End If
                    End If
                End If

                ' Escape needs two things: the suspect is off screen, and is more than 250 units
                ' from the player in Hardcore mode or more than 420 units otherwise. Finish(False)
                ' skips the music and the report.
                If Exists(driver) Then
                    If Hardcore = True Then
                        If driver.Position.DistanceTo(Player.Character.Position) > 250 Then
                            If driver.isOnScreen = False Then

                                lcpdFunc.DisplayMessage("radio", "Be advised we no longer have a visual on the suspect.", 2000, True)
                                Player.Character.SayAmbientSpeech("LOST_HIM")
                                Finish(False)
                                Exit Sub

                            End If
                        End If
                    Else
                        If driver.Position.DistanceTo(Player.Character.Position) > 420 Then

                            If driver.isOnScreen = False Then
                                lcpdFunc.DisplayMessage("radio", "Be advised we no longer have a visual on the suspect.", 2000, True)
                                Player.Character.SayAmbientSpeech("LOST_HIM")
                                Finish(False)
                                Exit Sub

                            End If
                        End If
                    End If

                End If

                ' Once the suspect is on foot, the first ped within 4 units that is not the player
                ' and has a cop model arrests them. The suspect is disarmed and frozen out of
                ' ambient reactions so the arrest task is not interrupted.
                If Exists(driver) Then
                    If Exists(driver.CurrentVehicle) = False Then

                        Dim _nearbyPeds As Ped() = World.GetPeds(driver.Position, 4.0F)
                        For Each _nearbyPed As Ped In _nearbyPeds
                            If Exists(_nearbyPed) Then
                                If _nearbyPed <> Player.Character Then
                                    If lcpdFunc.IsCop(_nearbyPed.Model) Then
                                        driver.Weapons.RemoveAll()
                                        driver.Task.ClearAll()
                                        driver.BlockPermanentEvents = True
                                        lcpdFunc.DisplayMessage("radio", "Code 4 - We have the suspect in custody.", 2000, False)
                                        Native.Function.Call("TASK_CHAR_ARREST_CHAR", _nearbyPed, driver)
                                        lcpdFunc.AddOneToArrestCount()
                                        Finish(True)
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                'helicopter code

                If Exists(airunit) = True Then
                    ' helicounter cycles through about 200 ticks. Up to 49 it holds the heli left
                    ' of a point ahead of and above the suspect, from 101 to 149 straight ahead,
                    ' and from 151 to 199 to the right. Between these bands no new order is given
                    ' and the previous one continues. Past 200 it resets to 0 and is then
                    ' incremented, so the next tick sees 1.
                    If Exists(airunit.GetPedOnSeat(VehicleSeat.Driver)) = True Then

                        Dim _targetped As Ped
                        _targetped = airunit.GetPedOnSeat(VehicleSeat.Driver)

                        If helicounter < 50 Then
                            TaskHeliMission(_targetped, airunit, driver, driver.GetOffsetPosition(New Vector3(-50, 100, 100)))
                        End If

                        If helicounter > 100 Then
                            If helicounter < 150 Then
                                If Exists(airunit.GetPedOnSeat(VehicleSeat.Driver)) = True Then
                                    TaskHeliMission(_targetped, airunit, driver, driver.GetOffsetPosition(New Vector3(0, 100, 100)))
                                End If
                            End If
                        End If

                        If helicounter > 150 Then
                            If helicounter < 200 Then
                                If Exists(airunit.GetPedOnSeat(VehicleSeat.Driver)) = True Then
                                    TaskHeliMission(_targetped, airunit, driver, driver.GetOffsetPosition(New Vector3(50, 100, 100)))
                                End If
                            End If
                        End If

                        If helicounter > 200 Then
                            helicounter = 0
                        End If
                        helicounter = helicounter + 1
                    End If
                End If

                ' The second heli first flies fast to a high point ahead of the suspect while
                ' helicounter2 is below 25. From 26 to 74 it holds close behind and above the
                ' suspect. Past 75 the cycle restarts at 1.
                If Exists(airunit2) = True Then
                    If Exists(airunit2.GetPedOnSeat(VehicleSeat.Driver)) = True Then

                        Dim _targetped As Ped
                        _targetped = airunit2.GetPedOnSeat(VehicleSeat.Driver)

                        If helicounter2 < 25 Then
                            _targetped.Task.DriveTo(driver.GetOffsetPosition(New Vector3(0, 100, 500)), 400.0F, True, True)
                        End If

                        If helicounter2 > 25 Then
                            If helicounter2 < 75 Then
                                If Exists(airunit2.GetPedOnSeat(VehicleSeat.Driver)) = True Then
                                    TaskHeliMission(_targetped, airunit2, driver, driver.GetOffsetPosition(New Vector3(0, 25, 50)))
                                End If
                            End If
                        End If

                        If helicounter2 > 75 Then
                            helicounter2 = 0
                        End If
                        helicounter2 = helicounter2 + 1
                    End If
                End If

            Catch ex As Exception
                lcpdFunc.AppendLog("ERROR: " + ex.ToString, "PURSUIT")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Advanced only while the helicopter they steer has a pilot. StartChase resets them; Finish
    ''' does not.
    ''' </summary>
    Private helicounter As Integer = 0
    Private helicounter2 As Integer = 0
    ''' <summary>
    ''' Orders the pilot to fly the heli toward the given position while tracking the target. The
    ''' last two arguments are the target's height plus 30 and plus 90, so these bounds follow the
    ''' suspect's current altitude.
    ''' </summary>
    Private Sub TaskHeliMission(ByVal ped As Ped, ByVal heli As Vehicle, ByVal target As Ped, ByVal position As Vector3)
        Native.Function.Call("TASK_HELI_MISSION", ped, heli, target, 0, position.X, position.Y, position.Z, 4, 400.0F, 5, -1.0F, target.Position.Z + 30, target.Position.Z + 90)
    End Sub
    ''' <summary>
    ''' Ends the chase. music selects whether the closing music and police report play; Tick passes
    ''' true for death or arrest and false for escape. Clearing onchase first stops Tick and the key
    ''' handlers from acting on units that are being released.
    ''' </summary>
    Public Sub Finish(ByVal music As Boolean)

        onchase = False
        If music = True Then
            lcpdFunc.musicr()

            Native.Function.Call("TRIGGER_POLICE_REPORT", "SCRIPTED_REPORTS_VIGILANTE_TARGET_KILLED")

        End If
        ' The tick counters reset here, but StartChase sets them all again, including
        ' currentcountervalue and nicountvalue, so these values are overwritten before the next
        ' chase uses them.
        inprogress = False
        veh_blip.Delete()
        driver.NoLongerNeeded()
        If Exists(passenger) Then passenger.NoLongerNeeded()
        veh.NoLongerNeeded()
        counter = 0
        addcounter = 0
        startcounter = 0
        radiocounter = 0
        delcounter = 0
        nicount = 0
        helicount = 0
        currentcountervalue = 120
        nicountvalue = 600
        hcountvalue = 400
        dbcounter = 0
        If Exists(airblip) = True Then
            airblip.Delete()
        End If
        If Exists(airblip2) = True Then
            airblip2.Delete()
        End If

        ' The suspect vehicle stops being mission-required and is queued on DeletionList.
        If Exists(veh) = True Then
            veh.isRequiredForMission = False
            DeletionList.Add(veh, 50.0F, Nothing, False, -1)
        End If
        If Exists(veh_blip) = True Then
            veh_blip.Delete()
        End If
        ' _helipilot starts as the player so the exclusion test in the cop sweep below still works
        ' when there is no pilot, because the player is excluded anyway.
        Dim _helipilot As Ped = Player.Character

        ' Each helicopter is queued for deletion, and its pilot is given a sequence to fly far
        ' ahead and up, then die, so the crew leaves the scene before removal.
        If Exists(airunit) = True Then
            DeletionList.Add(airunit, 150.0F, Nothing, False, -1)

            If Exists(airunit.GetPedOnSeat(VehicleSeat.Driver)) = True Then
                _helipilot = airunit.GetPedOnSeat(VehicleSeat.Driver)
                Dim _taskseq As New TaskSequence()
                _taskseq.AddTask.DriveTo(airunit.GetOffsetPosition(New Vector3(0, 800, 800)), 70.0F, False, True)
                _taskseq.AddTask.Die()
                _taskseq.Perform(_helipilot)
                DeletionList.Add(_helipilot, 130.0F, Nothing, False, -1)
            End If
        End If

        Dim _helipilot2 As Ped = Player.Character

        If Exists(airunit2) = True Then
            DeletionList.Add(airunit2, 150.0F, Nothing, False, -1)

            If Exists(airunit2.GetPedOnSeat(VehicleSeat.Driver)) = True Then
                _helipilot2 = airunit2.GetPedOnSeat(VehicleSeat.Driver)
                Dim _taskseq As New TaskSequence()
                _taskseq.AddTask.DriveTo(airunit2.GetOffsetPosition(New Vector3(0, 800, 800)), 70.0F, False, True)
                _taskseq.AddTask.Die()
                _taskseq.Perform(_helipilot2)
                DeletionList.Add(_helipilot2, 130.0F, Nothing, False, -1)
            End If
        End If

        ' Sweeps cops within 100 units of the suspect that are not the player, not a heli pilot
        ' and not in a group. Off-screen cops are deleted; on-screen ones are released and, if the
        ' suspect is still alive and well, told to arrest them.
        For Each nearbyPed As Ped In World.GetPeds(driver.Position, 100.0F)
            If Exists(nearbyPed) Then
                If nearbyPed <> Player.Character Then
                    If nearbyPed <> _helipilot Then
                        If nearbyPed <> _helipilot2 Then
                            If nearbyPed.isInGroup = False Then
                                If lcpdFunc.IsCop(nearbyPed.Model) Then
                                    nearbyPed.NoLongerNeeded()
                                    If nearbyPed.isOnScreen = False Then
                                        nearbyPed.Delete()
                                    Else
                                        If Exists(driver) Then
                                            If driver.isAliveAndWell Then
                                                nearbyPed.SayAmbientSpeech("SURROUNDED")
                                                Native.Function.Call("TASK_CHAR_ARREST_CHAR", nearbyPed, driver)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Runs the native mission deletion list after every entity above has been queued.
        Native.Function.Call("PROCESS_MISSION_DELETION_LIST")
    End Sub
    ''' <summary>
    ''' Spawns number police cars, each with driver and passenger, at the player's position and sets
    ''' them on a car mission aimed at the suspect vehicle. A failure in one car is logged and the
    ''' loop moves on. The backup count, speech and message follow once after the loop, even if no
    ''' car was made.
    ''' </summary>
    Public Sub CreatePursuitCars(ByVal number As Integer)
        For i As Double = 0 To number - 1

            Try


                Native.Function.Call("TRIGGER_POLICE_REPORT", "SCRIPTED_REPORTS_DISPATCH_BACKUP")

                ' The pointers are typed as Vehicle and Ped so the native call can write its
                ' created car and crew into them, which are then read back through Value.
                Dim _vehicle As Native.Pointer = GetType(Vehicle)
                Dim _driver As Native.Pointer = GetType(Ped)
                Dim _passenger As Native.Pointer = GetType(Ped)

                ' Both models are requested before the native call that creates the car from them.
                Native.Function.Call("REQUEST_MODEL", Model.BasicPoliceCarModel.Hash)
                Native.Function.Call("REQUEST_MODEL", New Model("M_Y_COP").Hash)
                Native.Function.Call("CREATE_EMERGENCY_SERVICES_CAR_RETURN_DRIVER", Model.BasicPoliceCarModel.Hash, Player.Character.Position.X, Player.Character.Position.Y, Player.Character.Position.Z, _vehicle, _driver, _passenger)

                Dim _copunit As Vehicle = _vehicle.Value
                Dim _copdriver As Ped = _driver.Value
                Dim _copgunner As Ped = _passenger.Value

                ' Setup runs only when the native call returned a driver. The gunner is used
                ' without its own check.
                If Exists(_copdriver) Then
                    Native.Function.Call("SET_CHAR_AS_MISSION_CHAR", _copdriver)
                    Native.Function.Call("SET_LOAD_COLLISION_FOR_CHAR_FLAG", _copdriver, 1)
                    Native.Function.Call("SWITCH_CAR_SIREN", _copunit, 1)
                    Native.Function.Call("FORCE_CAR_LIGHTS", _copunit, 1)
                    Native.Function.Call("MARK_CAR_AS_CONVOY_CAR", _copunit, True)
                    ' Same car mission arguments as the NOOSE team, aimed at veh from StartChase.
                    Native.Function.Call("TASK_CAR_MISSION", _copdriver, _copunit, veh, 12, 55.0F, 2, 4, 20)
                    Native.Function.Call("ADD_CAR_TO_MISSION_DELETION_LIST", _copunit)

                    _copdriver.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                    _copgunner.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)

                    ' In driving style 3, the gunner hates criminals and may fight from the car,
                    ' so it shoots at the suspect.
                    If drivingstyle = 3 Then
                        _copgunner.BlockPermanentEvents = False
                        _copgunner.WillDoDrivebys = True
                        _copgunner.WillUseCarsInCombat = True
                        _copgunner.ChangeRelationship(RelationshipGroup.Criminal, Relationship.Hate)
                    End If

                End If



            Catch ex As Exception
                lcpdFunc.AppendLog("Error: " + ex.Message + " Source: " + ex.Source + " TargetSite: " + ex.TargetSite.ToString + "StackTrace: " + ex.StackTrace, "PURSUIT")
            End Try
        Next

        lcpdFunc.AddOneToBackupCount()
        Player.Character.SayAmbientSpeech("REQUEST_BACKUP")
        lcpdFunc.DisplayMessage("help", "Police assistance en-route", 2500, True)

    End Sub
    ''' <summary>
    ''' For each of amount teams, spawns random backup through lcpdFunc only to get a spawn point
    ''' and heading, deletes that placeholder and its crew, then builds a NOOSE van with two SWAT
    ''' peds in the same spot. The van's mission targets the suspect vehicle.
    ''' </summary>
    Public Sub CreateNooseInterceptionTeam(ByVal amount As Integer, ByVal target As Vector3)
        For i As Integer = 0 To amount - 1
            Try
                Dim _gunnermodel As New Model("M_Y_Swat")

                Dim _vehmodel As New Model("NOOSE")

                Dim copdriver As Ped = Nothing
                Dim copgunner As Ped = Nothing
                Dim _team As Vehicle = Nothing
                ' The target parameter is replaced by the suspect's current position each
                ' iteration, so the value callers pass does not choose the spawn area.
                target = driver.Position
                Dim _attempts As Integer
                ' If the placeholder car or either of its crew fails to appear, this iteration
                ' ends without a team and without a retry.
                lcpdFunc.CreateRandomBackupCopsReturnDriver(1, target, _team, copdriver, copgunner)
                If Exists(_team) = True Then
                    If Exists(copdriver) = True Then
                        If Exists(copgunner) = True Then
                            Dim _position As Vector3
                            _position = _team.Position
                            Dim _heading As Single
                            _heading = _team.Heading
                            ' The placeholder is deleted before the NOOSE van is created at its
                            ' recorded position.
                            _team.Delete()
                            copdriver.Delete()
                            copgunner.Delete()
                            _team = World.CreateVehicle(_vehmodel, _position)
                            If Exists(_team) = True Then
                                _team.Heading = _heading
                                ' Both seats get the SWAT model. If either ped fails to spawn, the
                                ' van is deleted and no further teams are attempted.
                                copdriver = World.CreatePed(_gunnermodel, _team.Position, RelationshipGroup.Cop)
                                copgunner = World.CreatePed(_gunnermodel, _team.Position, RelationshipGroup.Cop)
                                If Exists(copdriver) = True AndAlso Exists(copgunner) = True Then
                                    lcpdFunc.setupswatcop(copdriver)
                                    lcpdFunc.setupswatcop(copgunner)
                                    copdriver.WarpIntoVehicle(_team, VehicleSeat.Driver)
                                    copgunner.WarpIntoVehicle(_team, VehicleSeat.RightFront)
                                    Native.Function.Call("TASK_CAR_MISSION", copdriver, _team, veh, 12, 55.0F, 2, 4, 20)

                                    _team.SirenActive = True
                                    _team.AllowSirenWithoutDriver = False

                                    Dim _rand As Integer
                                    ' When the roll is 1, a backup dispatch report plays for this
                                    ' team.
                                    _rand = lcpdFunc.GenerateRandomValue(2, 0)

                                    If _rand = 1 Then
                                        Native.Function.Call("TRIGGER_POLICE_REPORT", "SCRIPTED_REPORTS_DISPATCH_BACKUP")
                                    End If


                                    lcpdFunc.AddOneToNOOOSECallouts()
                                    Player.Character.SayAmbientSpeech("WANTED_LEVEL_INC_TO_4")
                                    lcpdFunc.DisplayMessage("help", "NOOSE team inbound to assist", 2500, True)
                                    ' Van and crew are queued on DeletionList as soon as they are
                                    ' created.
                                    DeletionList.Add(_team, 250.0F, Nothing, False, -1)
                                    DeletionList.Add(copdriver, 250.0F, Nothing, False, -1)
                                    DeletionList.Add(copgunner, 250.0F, Nothing, False, -1)
                                Else
                                    If Exists(_team) = True Then
                                        _team.Delete()
                                    End If
                                    Exit For
                                End If
                            Else
                                ' When the van fails to spawn, i is stepped back so the same team
                                ' is tried again after a 50 ms wait. _attempts is declared without
                                ' an initializer, so in Visual Basic it keeps its value across
                                ' loop iterations. With amount 1, the loop gives up once _attempts
                                ' reaches 26.
                                i = i - 1
                                _attempts = _attempts + 1
                                target = target.Around(5.0F)
                                GTA.Game.WaitInCurrentScript(50)
                                If _attempts > 25 * amount Then
                                    Exit For
                                End If

                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                lcpdFunc.AppendLog("ERROR: " + ex.ToString, "BACKUP")
            End Try
        Next

    End Sub
    Private helitask As Integer = 0
    Private helitaskcounter As Integer = 0
    Private helitaskcounter2 As Integer = 0
    ''' <summary>
    ''' Builds one police helicopter with a pilot and two SWAT gunners. A number of 1 fills airunit
    ''' with an M_Y_Cop pilot; any other number fills airunit2 with an M_Y_Nhelipilot pilot. The
    ''' helicopter count goes up only when the heli and all three crew exist; any creation failure
    ''' deletes the heli and exits early.
    ''' </summary>
    Public Sub CreatePursuitHeli(ByVal number As Integer)
        Try

            If number = 1 Then
                Dim _spawnposform, _spawnposfinal As Vector3
                ' The spawn point is 100 units ahead of and 200 units above the suspect vehicle,
                ' then scattered randomly within 50 units.
                _spawnposform = veh.GetOffsetPosition(New Vector3(0, 100, 200))
                _spawnposfinal = _spawnposform.Around(50)

                airunit = World.CreateVehicle("Polmav", _spawnposfinal)

                ' The short waits let newly created entities appear before Exists checks them.
                GTA.Game.WaitInCurrentScript(50)

                If Exists(airunit) = True Then

                    Native.Function.Call("SET_HELI_BLADES_FULL_SPEED", airunit)
                    ' The heli is frozen with its blades at full speed while the crew, created
                    ' near the player, are warped in. It is released only after both gunners are
                    ' seated.
                    airunit.FreezePosition = True
                    Dim copdriver As Ped = World.CreatePed("M_Y_Cop", Player.Character.Position.Around(10))

                    If Exists(copdriver) = True Then

                        lcpdFunc.setuphelicop(copdriver)

                        copdriver.WarpIntoVehicle(airunit, VehicleSeat.Driver)

                        Dim copgunner1 As Ped = World.CreatePed("M_Y_Swat", Player.Character.Position.Around(10))
                        Dim copgunner2 As Ped = World.CreatePed("M_Y_Swat", Player.Character.Position.Around(10))

                        GTA.Game.WaitInCurrentScript(50)

                        If Exists(copgunner1) = True Then

                            If Exists(copgunner2) = True Then

                                lcpdFunc.setuphelicop(copgunner1)
                                lcpdFunc.setuphelicop(copgunner2)

                                copgunner1.WarpIntoVehicle(airunit, VehicleSeat.LeftRear)
                                copgunner2.WarpIntoVehicle(airunit, VehicleSeat.RightRear)
                                airunit.FreezePosition = False
                                Native.Function.Call("SET_POLICE_FOCUS_WILL_TRACK_CAR", veh, True)

                            Else
                                airunit.Delete()
                                lcpdFunc.AppendLog("Warning: Gunners not created - possible corruption of memory.", "PURSUIT")
                                Exit Sub
                            End If
                        Else
                            airunit.Delete()
                            lcpdFunc.AppendLog("Warning: Gunners not created - possible corruption of memory.", "PURSUIT")
                            Exit Sub
                        End If
                    Else
                        airunit.Delete()
                        lcpdFunc.AppendLog("Error: Pilot non existant - possible corruption of memory.", "PURSUIT")
                        Exit Sub
                    End If
                Else
                    lcpdFunc.AppendLog("Error: Helicopter non existant - possible corruption of memory.", "PURSUIT")
                    Exit Sub
                End If
            Else
                Dim _spawnposform, _spawnposfinal As Vector3
                _spawnposform = veh.GetOffsetPosition(New Vector3(0, 100, 200))
                _spawnposfinal = _spawnposform.Around(50)

                'Create extra one, this time it's a back up.
                airunit2 = World.CreateVehicle("Polmav", _spawnposfinal)

                GTA.Game.WaitInCurrentScript(50)

                If Exists(airunit2) = True Then

                    Native.Function.Call("SET_HELI_BLADES_FULL_SPEED", airunit2)
                    airunit2.FreezePosition = True
                    Dim copdriver As Ped = World.CreatePed("M_Y_Nhelipilot", Player.Character.Position.Around(10))

                    If Exists(copdriver) = True Then

                        lcpdFunc.setuphelicop(copdriver)

                        copdriver.WarpIntoVehicle(airunit2, VehicleSeat.Driver)

                        Dim copgunner1 As Ped = World.CreatePed("M_Y_Swat", Player.Character.Position.Around(10))
                        Dim copgunner2 As Ped = World.CreatePed("M_Y_Swat", Player.Character.Position.Around(10))

                        GTA.Game.WaitInCurrentScript(50)

                        If Exists(copgunner1) = True Then

                            If Exists(copgunner2) = True Then

                                lcpdFunc.setuphelicop(copgunner1)
                                lcpdFunc.setuphelicop(copgunner2)

                                copgunner1.WarpIntoVehicle(airunit2, VehicleSeat.LeftRear)
                                copgunner2.WarpIntoVehicle(airunit2, VehicleSeat.RightRear)
                                airunit2.FreezePosition = False
                                Native.Function.Call("SET_POLICE_FOCUS_WILL_TRACK_CAR", veh, True)

                            Else
                                airunit2.Delete()
                                lcpdFunc.AppendLog("Warning: Gunners not created - possible corruption of memory.", "PURSUIT")
                                Exit Sub
                            End If
                        Else
                            airunit2.Delete()
                            lcpdFunc.AppendLog("Warning: Gunners not created - possible corruption of memory.", "PURSUIT")
                            Exit Sub
                        End If
                    Else
                        airunit2.Delete()
                        lcpdFunc.AppendLog("Error: Pilot non existant - possible corruption of memory.", "PURSUIT")
                        Exit Sub
                    End If
                Else
                    lcpdFunc.AppendLog("Error: Helicopter non existant - possible corruption of memory.", "PURSUIT")
                    Exit Sub
                End If
            End If

            ' Reached only by the success path, because every failure branch above exits first.
            lcpdFunc.AddOneToHelicopters()
        Catch ex As Exception
            lcpdFunc.AppendLog("Error: " + ex.Message + " Source: " + ex.Source + " TargetSite: " + ex.TargetSite.ToString + "StackTrace: " + ex.StackTrace, "PURSUIT")
        End Try
    End Sub
    ''' <summary>
    ''' Chooses which helicopter slot to fill. A unit counts as unusable if it is not driveable, has
    ''' health below 50, has no pilot, or is more than 400 units from the suspect. An unusable first
    ''' unit is deleted and rebuilt as unit 1. When the first unit is fine, an unusable or missing
    ''' second unit is rebuilt as unit 2. When both are fine, no heli is added.
    ''' </summary>
    Public Sub CreatePursuitHeliCheck()
        Try
            Player.Character.SayAmbientSpeech("WANTED_LEVEL_INC_TO_3")
            ' Without a first unit, a new one is always built as unit 1, whatever the state of
            ' airunit2.
            If Exists(airunit) Then
                If airunit.isDriveable = False Or airunit.Health < 50 Or Exists(airunit.GetPedOnSeat(VehicleSeat.Driver)) = False Or airunit.Position.DistanceTo(driver.Position) > 400 Then
                    airunit.Delete()
                    CreatePursuitHeli(1)
                    lcpdFunc.DisplayMessage("help", "Another air unit is en-route", 3000, True)
                Else
                    If Exists(airunit2) Then
                        If airunit2.isDriveable = False Or airunit2.Health < 50 Or Exists(airunit2.GetPedOnSeat(VehicleSeat.Driver)) = False Or airunit2.Position.DistanceTo(driver.Position) > 400 Then
                            airunit2.Delete()
                            CreatePursuitHeli(2)
                            lcpdFunc.DisplayMessage("help", "Another air unit is en-route", 3000, True)
                        Else
                            lcpdFunc.DisplayMessage("help", "Air support unavailable at this time", 3000, True)
                        End If
                    Else
                        'Now try and create a new heli.
                        Dim _copnumv As Integer = Settings.GetValueInteger("UNITNUMBER", "OTHER", 76)
                        ' Here the first unit is usable and no second unit exists, so a second
                        ' heli is added.
                        CreatePursuitHeli(2)
                        lcpdFunc.DisplayMessage("help", "Another air unit is en-route", 3000, True)
                    End If

                End If
            Else
                CreatePursuitHeli(1)
                lcpdFunc.DisplayMessage("help", "Helicopter support en-route", 3000, True)
            End If
        Catch ex As Exception
            lcpdFunc.DisplayMessage("help", "Air support unavailable at this time", 3000, True)
            lcpdFunc.AppendLog("Error: " + ex.Message + " Source: " + ex.Source + " TargetSite: " + ex.TargetSite.ToString + "StackTrace: " + ex.StackTrace, "PURSUIT")
        End Try
    End Sub
    ''' <summary>
    ''' Each action key is read from Settings under CONTROLS, with F10, F11 and F12 as defaults, and
    ''' only acts while a chase is running.
    ''' </summary>
    Private Sub keyDownEvent(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles Me.KeyDown
        If e.Key = Settings.GetValueKey("Pursuit|Backup", "CONTROLS", Keys.F10) And onchase = True Then
            CreatePursuitCars(1)
        End If


        If e.Key = Settings.GetValueKey("Pursuit|Helicopter", "CONTROLS", Keys.F11) And onchase = True Then
            CreatePursuitHeliCheck()
        End If

        If e.Key = Settings.GetValueKey("Pursuit|Noose", "CONTROLS", Keys.F12) And onchase = True Then
            ' The player position passed here is replaced inside CreateNooseInterceptionTeam by
            ' the suspect's position.
            CreateNooseInterceptionTeam(1, Game.LocalPlayer.Character.Position)
        End If

    End Sub
End Class
End Namespace
