' Runs a traffic stop as a state machine held in GlobalVars.PullState. Pull picks the car ahead of
' the player's police car and rolls whether its driver complies or flees. On compliance it sets
' Stage1, and the 500 ms Tick handler then moves the stop through parking, leaving the car,
' walking to the window and the licence talk. The KeyDown handler moves the dialogue stages on
' with NumPad9, NumPad6 and NumPad3, and PerFrameDrawing shows the matching instruction sprite for
' each waiting stage. The pulled car, its driver and the player's car are shared through
' GlobalVars, and Cancel or a flight that starts a chase sets the state back to Off.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports GTA
Imports GTA.Native

Namespace FirstResponse.LCPD
''' <summary>
''' Its constructor registers it in ObjectVars.lcpdPull so other code can call Pull and Cancel. Its
''' Tick, PerFrameDrawing and KeyDown handlers act only when PullState holds one of the PO stage
''' values.
''' </summary>
Public Class PullOver
    Inherits Script

    Private ppos As Vector3
    Private sideOffset As Vector3
    Private lookAheadOffset As Vector3
    Private pullpos As Vector3
    Private pvec2 As Vector3
    Private parkOffset As Vector3
    Private parkPosition As Vector3
    ''' <summary>
    ''' driverName, the three birth fields and licenceStatus are filled by Names during the ID
    ''' request and printed straight after.
    ''' </summary>
    Private driverName As String
    Private licenceStatus As String
    Private birthDay As Integer
    Private birthMonth As Integer
    Private birthYear As Integer
    ''' <summary>
    ''' Cached player ped. The constructor sets it and Pull refreshes it, and the handlers use
    ''' whichever value was stored last.
    ''' </summary>
    Private pc As Ped
    ''' <summary>
    ''' Sprites drawn by Showtexture: Instruction0 while parking, Instruction1 at Stage6,
    ''' Instruction2 at Stage8, Instruction3 at Stage10 and Instruction4 while the fine is chosen.
    ''' </summary>
    Private Instruction1 As Texture
    Private Instruction2 As Texture
    Private Instruction3 As Texture
    Private Instruction4 As Texture
    Private Instruction0 As Texture
    ''' <summary>
    ''' Citation amount set by the key pressed at POStage10TICKETa (100, 60 or 40) and added to the
    ''' player's money in POStage10TICKETb.
    ''' </summary>
    Private fine As Integer
    ''' <summary>
    ''' checkp is the red marker at the driver's window in Stage5. Cancel disables and hides both
    ''' checkpoints.
    ''' </summary>
    Private checkp As Checkpoint
    Private check1 As Checkpoint

    Public Sub New()
        ObjectVars.lcpdPull = Me
        ' Tick runs every 500 ms, so any stage timer counted in ticks advances half a second per
        ' tick.
        Interval = 500
        pc = Player.Character
        checkp = New Checkpoint
        check1 = New Checkpoint
        Instruction0 = Resources.GetTexture("introtext.png")
        Instruction1 = Resources.GetTexture("option1.png")
        Instruction2 = Resources.GetTexture("option2.png")
        Instruction3 = Resources.GetTexture("option3.png")
        Instruction4 = Resources.GetTexture("option4.png")
        ' The car ahead is looked for 10 units in front, it pulls over to its right, and the
        ' player parks 7 units behind it.
        lookAheadOffset = New Vector3(0, 10, 0)
        sideOffset = New Vector3(4, 0, 0)
        parkOffset = New Vector3(0, -7, 0)
    End Sub

    ''' <summary>
    ''' Starts a stop, or ends one that is still in stages 1 to 3. It does nothing while
    ''' GlobalVars.onchase is True. The target is the vehicle nearest, within 5 units, to the point
    ''' 10 units ahead of the player's police car. If that driver is missing, out of the car,
    ''' required for a mission, or in a police car, PullState is left as it was.
    ''' </summary>
    Public Sub Pull()
        pc = Player.Character
        Try
            If Not GlobalVars.onchase = True Then

                ' Calling Pull again during stages 1 to 3 cancels the stop. From Stage4 on, Pull
                ' does not cancel it.
                If GlobalVars.PullState = GlobalVars.AllStates.POStage1 Or GlobalVars.PullState = GlobalVars.AllStates.POStage2 Or GlobalVars.PullState = GlobalVars.AllStates.POStage3 Then
                    ObjectVars.lcpdFunc.DisplayMessage("info", "Traffic stop cancelled.", 2000, False)
                    Me.Cancel()
                    Exit Sub
                End If

                If Player.Character.isInVehicle Then
                    If GlobalVars.OnDuty = 1 Then
                        With Player.Character
                            If .isInVehicle Then
                                With .CurrentVehicle
                                    If GlobalVars.OnDuty = 1 Then
                                        'Making sure the player has chosen a cop car to play with
                                        If ObjectVars.lcpdFunc.isCopCar(.Model) = True Then
                                            ' Only the car found here becomes GlobalVars.pulled.
                                            ' If none lies within 5 units of that point, the If
                                            ' below fails and nothing else happens.
                                            GlobalVars.pulled = World.GetClosestVehicle(.GetOffsetPosition(lookAheadOffset), 5)

                                            If Exists(GlobalVars.pulled) Then


                                                GlobalVars.vecside = World.GetNextPositionOnStreet(GlobalVars.pulled.GetOffsetPosition(sideOffset))
                                                GlobalVars.pulldriver = GlobalVars.pulled.GetPedOnSeat(VehicleSeat.Driver)
                                                'Check for existence...
                                                If Exists(GlobalVars.pulldriver) Then

                                                    If GlobalVars.pulldriver.isInVehicle Then
                                                        If GlobalVars.pulldriver.isRequiredForMission = False Then
                                                            'Don't attempt traffic stops of NOOSE officers (not on Active duty yet)
                                                            If ObjectVars.lcpdFunc.isCopCar(GlobalVars.pulled.Model) = True Then
                                                                Exit Sub
                                                            End If

                                                            Randomize()
                                                            ' Any value above 1 leads to the compliant branch,
                                                            ' and a value of 1 leads to the flight branch.
                                                            Dim rand As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(5, 1)
                                                            If rand > 1 Then
                                                                .SayAmbientSpeech("PULL_OVER")
                                                                Dim UNITNUMBER1 As Integer = Settings.GetValueInteger("UNITNUMBER", "OTHER", 76)

                                                                ' Gives the driver a native car mission in the
                                                                ' pulled car plus a lane shift. Stage1 is set only
                                                                ' after these calls, so the Tick handler starts its
                                                                ' countdown once the car has its orders.
                                                                Native.Function.Call("TASK_CAR_MISSION", GlobalVars.pulldriver, GlobalVars.pulled, 0, 21, 0, 1, 3, 3)
                                                                Native.Function.Call("SET_CAR_LANE_SHIFT", GlobalVars.pulled)
                                                                GlobalVars.PullState = GlobalVars.AllStates.POStage1

                                                            Else
                                                                .SayAmbientSpeech("pull_over")
                                                                GlobalVars.pulldriver.SayAmbientSpeech("generic_fuck_off")

                                                                ' Flight branch: the chase code takes over the car
                                                                ' and PullState is not changed here, so the Tick
                                                                ' handler does not follow this car.
                                                                ObjectVars.lcpdChase.StartChase(Player, GlobalVars.pulled, 1000, False, True, True)

                                                                GlobalVars.pulldriver.RelationshipGroup = RelationshipGroup.Criminal
                                                                GlobalVars.pulldriver.SetPathfinding(True, True, True)
                                                                Player.CanControlCharacter = True

                                                                Native.Function.Call("ENABLE_CHASE_AUDIO", True)

                                                                Exit Sub
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ObjectVars.lcpdFunc.DisplayMessage("none", "You must be in a law enforcement vehicle to use this feature", 2500, False)
                                            Exit Sub

                                        End If
                                    End If
                                End With
                            End If
                        End With
                    Else
                        ObjectVars.lcpdFunc.DisplayMessage("none", "You must be on duty to use this", 2500, False)
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors are logged under the PULLOVER tag and swallowed. A failure partway through
            ' can therefore leave earlier assignments, such as GlobalVars.pulled, in place.
            ObjectVars.lcpdFunc.AppendLog("Error: " & ex.Message & " Source: " & ex.Source & " TargetSite: " & ex.TargetSite.ToString & "StackTrace: " & ex.StackTrace, "PULLOVER")
        End Try
    End Sub

    ''' <summary>
    ''' Each stage is its own If rather than an ElseIf, so a transition made by one block is acted
    ''' on by the blocks below it in the same tick. For example, stepping out of the car at Stage3
    ''' runs Stage4 and then Stage5 at once. Stages 6, 8, 10 and 10TICKETa have no tick work and
    ''' wait for KeyDown.
    ''' </summary>
    Private Sub PullOver_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Tick

        Try


            If GlobalVars.PullState = GlobalVars.AllStates.POStage1 Then
                parkPosition = GlobalVars.pulled.GetOffsetPosition(parkOffset)
                ' At 500 ms per tick, the eleven Stage1 ticks give the pulled car about 5.5
                ' seconds to stop before it is frozen.
                GlobalVars.pullcounter = GlobalVars.pullcounter + 1

                ' The player's last vehicle is remembered so TICKETb and Cancel can switch off its
                ' hazard lights later.
                GlobalVars.playerveh = Player.LastVehicle
                ' The counter passes 10 on the eleventh Stage1 tick. Until then, parkPosition is
                ' recomputed every tick, so it follows the car while it is still pulling in.
                If GlobalVars.pullcounter > 10 Then
                    GlobalVars.pullcounter = 0

                    parkPosition = GlobalVars.pulled.GetOffsetPosition(parkOffset)
                    Player.CanControlCharacter = True

                    Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Park up behind the vehicle.", 5000, 1)
                    GlobalVars.PullState = GlobalVars.AllStates.POStage2
                    ' Freezing the car fixes the stopping point, so parkPosition stays valid for the
                    ' Stage2 distance check.
                    GlobalVars.pulled.EngineRunning = False
                    GlobalVars.pulled.FreezePosition = True
                End If

            End If

            If GlobalVars.PullState = GlobalVars.AllStates.POStage2 Then
                If Player.Character.isInVehicle Then
                    ' Distance ignores height. A player 2 units behind the point and 1 unit to the
                    ' side is about 2.24 units away and counts as parked.
                    If Player.Character.Position.DistanceTo2D(parkPosition) < 2.5 Then
                        check1.Disable()
                        GlobalVars.PullState = GlobalVars.AllStates.POStage3
                    Else
                        Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Park up behind the vehicle.", 2500, 1)

                    End If
                Else

                    Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Get back in your vehicle, officer!", 2500, 1)

                End If

            End If
            ' Stage3 and Stage4 both only need the player out of the car, so once the player steps
            ' out both pass in the same tick. Stage4's sterner prompt shows only if it is entered
            ' some other way.
            If GlobalVars.PullState = GlobalVars.AllStates.POStage3 Then

                If Not Player.Character.isInVehicle Then
                    GlobalVars.PullState = GlobalVars.AllStates.POStage4
                Else
                    Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Exit your vehicle.", 2500, 1)
                End If

            End If

            If GlobalVars.PullState = GlobalVars.AllStates.POStage4 Then

                If Not Player.Character.isInVehicle Then
                    GlobalVars.PullState = GlobalVars.AllStates.POStage5
                Else
                    Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Get out of your vehicle now, officer!.", 2500, 1)
                End If

            End If
            If GlobalVars.PullState = GlobalVars.AllStates.POStage5 Then

                checkp.Color = System.Drawing.Color.Red
                checkp.Diameter = 0.8
                ' The marker is placed 1 unit to the driver's left and 1 unit down, beside the
                ' driver's door, and is moved there again on every tick of this stage.
                checkp.Position = GlobalVars.pulldriver.GetOffsetPosition(New Vector3(-1, 0, -1))
                checkp.Visible = True

                ' A 0.3 unit 2D radius means the player must stand almost on the marker before the
                ' driver reacts.
                If Player.Character.Position.DistanceTo2D(checkp.Position) < 0.3 Then
                    ' Values above 80 make the driver flee; all other values start the licence
                    ' animations.
                    Dim rand As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(100, 1)

                    If rand > 80 Then
                        GlobalVars.pulldriver.SayAmbientSpeech("generic_fuck_off")
                        pc.SayAmbientSpeech("chase_solo")
                        GlobalVars.pulled.FreezePosition = False
                        If Exists(checkp) Then checkp.Disable()
                        ' The car is unfrozen and marked as a convoy car before the chase starts
                        ' on the driver's current vehicle. PullState then returns to Off, so this
                        ' class stops handling the stop.
                        GlobalVars.pulled.NeedsToBeHotwired = True

                        Native.Function.Call("MARK_CAR_AS_CONVOY_CAR", GlobalVars.pulled, True)

                        ObjectVars.lcpdChase.StartChase(Player, GlobalVars.pulldriver.CurrentVehicle, 800, True, False, True)
                        GlobalVars.pulldriver.BlockPermanentEvents = True
                        GlobalVars.pulldriver.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                        GlobalVars.PullState = GlobalVars.AllStates.Off

                    Else

                        pc.Heading = GlobalVars.pulldriver.Heading
                        If Exists(checkp) Then
                            checkp.Disable()
                        End If

                        Player.Character.Task.PlayAnimation(New AnimationSet("cop"), "copm_licenseintro_ncar", 7)
                        GlobalVars.pulldriver.Task.PlayAnimation(New AnimationSet("cop"), "plyr_licenseintro_ncar", 7)

                        GlobalVars.pulldriver.SayAmbientSpeech("GENERIC_HI")
                        ' Wait holds this handler for 3 seconds so the intro animations play
                        ' before the looping ones replace them.
                        Wait(3000)
                        Player.Character.Task.PlayAnimation(New AnimationSet("cop"), "copm_licenseloop_ncar", 7, AnimationFlags.Unknown05)
                        GlobalVars.pulldriver.Task.PlayAnimation(New AnimationSet("cop"), "plyr_licenseloop_ncar", 7, AnimationFlags.Unknown05)

                        GlobalVars.PullState = GlobalVars.AllStates.POStage6
                    End If

                Else
                    Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Walk up to the driver side window.", 5000, 1)

                End If

            End If

            ' Stage6 waits for a NumPad key in PullOver_Keydown while Showtexture shows the
            ' options. Stage8 and Stage10 below work the same way.
            If GlobalVars.PullState = GlobalVars.AllStates.POStage6 Then

            End If

            If GlobalVars.PullState = GlobalVars.AllStates.POStage8 Then

            End If

            ' Reached from KeyDown, either after the ID check or through NumPad6 at Stage8. It
            ' restarts the looping licence animations without the looping flag and moves straight
            ' on to Stage10.
            If GlobalVars.PullState = GlobalVars.AllStates.POStage9 Then

                Player.Character.Task.PlayAnimation(New AnimationSet("cop"), "copm_licenseloop_ncar", 7)
                GlobalVars.pulldriver.Task.PlayAnimation(New AnimationSet("cop"), "plyr_licenseloop_ncar", 7)

                GlobalVars.PullState = GlobalVars.AllStates.POStage10
            End If

            If GlobalVars.PullState = GlobalVars.AllStates.POStage10 Then

            End If

            ' The clipboard is created near the player and attached to the left hand at zero
            ' offset. The writing animation then plays on the upper body, and Stage10TICKETa waits
            ' for a fine key.
            If GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKET Then
                If Exists(checkp) Then
                    checkp.Disable()
                End If
                Dim prop As Model = "AMB_CLIPBOARD"

                ' Around(300) only sets the spawn point. AttachToPed moves the clipboard to the
                ' hand straight after.
                GlobalVars.board = World.CreateObject(prop, Player.Character.Position.Around(300))

                GlobalVars.board.AttachToPed(Player.Character, Bone.LeftHand, New Vector3(0, 0, 0), New Vector3(0, 0, 0))
                Player.Character.Task.PlayAnimation(New AnimationSet("amb@super_create"), "stand_create", 7, AnimationFlags.Unknown05)

                Native.Function.Call("REQUEST_ANIMS", "amb@super_create")

                Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", Player.Character, "stand_create", "amb@super_create", 4.0, True, 0, 0, 0, -1)

                GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETa
            End If

            If GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETa Then

            End If

            ' Runs once per ticket: a 1 second pause, then the idle animation for 6 seconds, then
            ' the car is released and the fine is added to Player.Money. For example, NumPad6 at
            ' TICKETa adds 60.
            If GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETb Then

                Wait(1000)
                Player.Character.Task.ClearAll()

                Player.Character.FreezePosition = False
                Player.Character.Task.PlayAnimation(New AnimationSet("amb@super_idles_b"), "stand_idle_b", 4, AnimationFlags.Unknown01)
                Wait(6000)
                GlobalVars.pulled.FreezePosition = False
                GlobalVars.pulled.EngineRunning = True

                Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "~y~" & "[INFO]~w~ The driver has paid the citation of $" & fine, 5000, 1)
                Player.Money = Player.Money + fine
                ObjectVars.lcpdFunc.AddOneToCitationCount()
                Player.Character.Task.ClearAll()
                Player.CanControlCharacter = True
                GlobalVars.pulldriver.Task.ClearAll()
                ' After a paid ticket the driver drives off at cruise speed 17, compared with 20
                ' after Cancel.
                GlobalVars.pulldriver.Task.CruiseWithVehicle(GlobalVars.pulled, 17, True)
                If Exists(GlobalVars.board) Then
                    GlobalVars.board.Detach()
                    GlobalVars.board.NoLongerNeeded()
                End If
                Player.Character.SayAmbientSpeech("Toll_Paid_Yes")
                GlobalVars.PullState = GlobalVars.AllStates.Off
                ' playerveh was captured in Stage1, so this turns off the lights of the car the
                ' player drove to the stop.
                GlobalVars.playerveh.HazardLightsOn = False
            End If

            ' On a roll above 1 the driver is told to leave the car. If the driver is still in a
            ' vehicle 2 seconds later, the state is kept and the whole block, including a fresh
            ' roll, runs again next tick. On a roll of 1, a driver who is still seated flees as in
            ' Stage5.
            If GlobalVars.PullState = GlobalVars.AllStates.POStage10GETOUT Then

                Dim rand As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(5, 1)

                If rand > 1 Then

                    ' If the pulled car no longer exists, PullState is not changed and the block
                    ' repeats on the next tick.
                    If Exists(GlobalVars.pulled) Then
                        GlobalVars.pulldriver.BlockPermanentEvents = True
                        GlobalVars.pulldriver.Task.ClearAll()
                        GlobalVars.pulldriver.Task.LeaveVehicle(GlobalVars.pulldriver.CurrentVehicle, True)
                        GlobalVars.pulled.FreezePosition = False
                        GlobalVars.pulled.NoLongerNeeded()
                        ' The driver gets 2 seconds to climb out before the seat check.
                        Game.WaitInCurrentScript(2000)
                        If Exists(GlobalVars.pulldriver.CurrentVehicle) Then
                            GlobalVars.PullState = GlobalVars.AllStates.POStage10GETOUT
                            Exit Sub
                        Else
                            GlobalVars.pulldriver.Task.ClearSecondary()
                            GlobalVars.pulldriver.Task.ClearAll()
                            ' Wait(-1) together with AlwaysKeepTask keeps the driver standing in
                            ' place for the player to deal with.
                            GlobalVars.pulldriver.Task.Wait(-1)
                            GlobalVars.pulldriver.Task.AlwaysKeepTask = True
                            ObjectVars.lcpdFunc.DisplayMessage("help", "Now that the suspect has left the vehicle, you may deal with him/her in any way you wish", 2000, True)
                            GlobalVars.PullState = GlobalVars.AllStates.Off
                        End If
                    End If

                Else

                    ' If the driver already left the car on an earlier pass, nothing changes here
                    ' and the next tick rolls again.
                    If Exists(GlobalVars.pulldriver.CurrentVehicle) Then

                        GlobalVars.pulldriver.SayAmbientSpeech("fight")
                        pc.SayAmbientSpeech("chase_solo")
                        GlobalVars.pulled.FreezePosition = False
                        GlobalVars.pulled.NeedsToBeHotwired = True

                        Native.Function.Call("MARK_CAR_AS_CONVOY_CAR", GlobalVars.pulled, True)

                        ObjectVars.lcpdChase.StartChase(Player, GlobalVars.pulldriver.CurrentVehicle, 800, True, False, True)
                        GlobalVars.pulldriver.BlockPermanentEvents = True
                        GlobalVars.pulldriver.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)

                        GlobalVars.PullState = GlobalVars.AllStates.Off

                    End If

                End If
            End If
        Catch ex As Exception
            ObjectVars.lcpdFunc.AppendLog("Error: " & ex.Message & " Source: " & ex.Source & " TargetSite: " & ex.TargetSite.ToString & "StackTrace: " & ex.StackTrace, "PULLOVER")
        End Try


    End Sub


    ''' <summary>
    ''' Runs every frame. PullState holds one value at a time, so at most one of the five sprites is
    ''' drawn, always in the same 300 by 120 box at (40, 80).
    ''' </summary>
    Private Sub Showtexture(ByVal sender As Object, ByVal e As GraphicsEventArgs) Handles Me.PerFrameDrawing

        If GlobalVars.PullState = GlobalVars.AllStates.POStage2 Then
            e.Graphics.Scaling = FontScaling.FontSize
            e.Graphics.DrawSprite(Me.Instruction0, New Drawing.RectangleF(40, 80, 300, 120), Color.White)
        End If
        If GlobalVars.PullState = GlobalVars.AllStates.POStage6 Then
            e.Graphics.Scaling = FontScaling.FontSize
            e.Graphics.DrawSprite(Me.Instruction1, New Drawing.RectangleF(40, 80, 300, 120), Color.White)


        End If
        If GlobalVars.PullState = GlobalVars.AllStates.POStage8 Then
            e.Graphics.Scaling = FontScaling.FontSize
            e.Graphics.DrawSprite(Me.Instruction2, New Drawing.RectangleF(40, 80, 300, 120), Color.White)

        End If
        If GlobalVars.PullState = GlobalVars.AllStates.POStage10 Then

            e.Graphics.Scaling = FontScaling.FontSize
            e.Graphics.DrawSprite(Me.Instruction3, New Drawing.RectangleF(40, 80, 300, 120), Color.White)
        End If
        If GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETa Then

            e.Graphics.Scaling = FontScaling.FontSize
            e.Graphics.DrawSprite(Me.Instruction4, New Drawing.RectangleF(40, 80, 300, 120), Color.White)

        End If

    End Sub

    ''' <summary>
    ''' NumPad9, NumPad6 and NumPad3 act as three menu options whose meaning depends on PullState.
    ''' At Stage6 each key gives a stop reason and moves to Stage8. At Stage8, 9 asks for ID and 6
    ''' skips to Stage9. At Stage10, 9 writes a ticket, 6 orders the driver out and 3 ends the stop.
    ''' At TICKETa the keys set the fine.
    ''' </summary>
    Private Sub PullOver_Keydown(ByVal sender As Object, ByVal e As GTA.KeyEventArgs) Handles Me.KeyDown

        If e.Key = Keys.NumPad9 Then
            If GlobalVars.PullState = GlobalVars.AllStates.POStage6 Then

                ' Models accepted by IsNormalCop speak with their own voice. Any other player
                ' model speaks the same line through a fixed police voice.
                If ObjectVars.lcpdFunc.IsNormalCop(Player.Character.Model) = True Then
                    Player.Character.SayAmbientSpeech("PULLED_OVER_DAMAGED")
                Else
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", pc, "PULLED_OVER_DAMAGED", "M_Y_COP_HISPANIC", 1, 1, 2)
                End If
                ' Wait holds this handler for 2 seconds so the line finishes before Stage8's
                ' options appear.
                Wait(2000)
                GlobalVars.PullState = GlobalVars.AllStates.POStage8

            ElseIf GlobalVars.PullState = GlobalVars.AllStates.POStage8 Then

                If ObjectVars.lcpdFunc.IsNormalCop(Player.Character.Model) = True Then

                    Player.Character.SayAmbientSpeech("ASK_FOR_ID")
                Else
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", pc, "ASK_FOR_ID", "M_Y_COP_HISPANIC", 1, 1, 2)
                End If
                Wait(2000)

                GlobalVars.pulldriver.SayAmbientSpeech("MOBILE_UH_HUH")

                pc.Task.ClearAll()
                Player.Character.Task.PlayAnimation(New AnimationSet("cop"), "copm_licenseoutro_ncar", 7)
                GlobalVars.pulldriver.Task.ClearAll()
                GlobalVars.pulldriver.Task.PlayAnimation(New AnimationSet("cop"), "plyr_licenseoutro_ncar", 7)
                Wait(2000)
                pc.SayAmbientSpeech("Thanks")
                ' Names fills the driver fields just before they are printed, so each ID check
                ' shows a new identity.
                Names()
                ' The output looks like "DOB: 7/3/1972 Status: Valid"; day and month are not
                ' zero-padded.
                Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Name: " & driverName & " DOB: " & birthDay & "/" & birthMonth & "/" & birthYear & " Status: " & licenceStatus, 6000, 1)
                Wait(3000)
                pc.Task.ClearAll()
                GlobalVars.pulldriver.Task.ClearAll()
                Player.Character.Task.PlayAnimation(New AnimationSet("cop"), "copm_licenseloop_ncar", 7, AnimationFlags.Unknown05)
                GlobalVars.pulldriver.Task.PlayAnimation(New AnimationSet("cop"), "plyr_licenseloop_ncar", 7, AnimationFlags.Unknown05)
                GlobalVars.pulldriver.SayAmbientSpeech("Thanks")

                Wait(2000)
                GlobalVars.PullState = GlobalVars.AllStates.POStage9

            ElseIf GlobalVars.PullState = GlobalVars.AllStates.POStage10 Then

                ' Only the state changes here. The Tick handler builds the clipboard scene on its
                ' next run.
                GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKET


            ElseIf GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETa Then

                GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETb
                fine = 100

            End If


        ElseIf e.Key = Keys.NumPad6 Then
            If GlobalVars.PullState = GlobalVars.AllStates.POStage6 Then

                If ObjectVars.lcpdFunc.IsNormalCop(Player.Character.Model) = True Then
                    Player.Character.SayAmbientSpeech("PULLED_OVER_RECKLESS")
                Else
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", pc, "PULLED_OVER_RECKLESS", "M_Y_COP_HISPANIC", 1, 1, 2)
                End If
                Wait(2000)

                GlobalVars.PullState = GlobalVars.AllStates.POStage8


            ElseIf GlobalVars.PullState = GlobalVars.AllStates.POStage8 Then

                ' NumPad6 at Stage8 skips the ID check, so Names is not called and no details are
                ' printed.
                GlobalVars.PullState = GlobalVars.AllStates.POStage9


            ElseIf GlobalVars.PullState = GlobalVars.AllStates.POStage10 Then

                If ObjectVars.lcpdFunc.IsNormalCop(Player.Character.Model) = True Then
                    Player.Character.SayAmbientSpeech("GET_OUT_OF_CAR")
                Else
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", pc, "GET_OUT_OF_CAR", "M_Y_COP_HISPANIC", 1, 1, 2)
                End If
                ' The Tick handler performs the exit or flight on its next run.
                GlobalVars.PullState = GlobalVars.AllStates.POStage10GETOUT


            ElseIf GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETa Then

                GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETb
                fine = 60
            End If


        ElseIf e.Key = Keys.NumPad3 Then

            If GlobalVars.PullState = GlobalVars.AllStates.POStage6 Then
                If ObjectVars.lcpdFunc.IsNormalCop(Player.Character.Model) = True Then
                    Player.Character.SayAmbientSpeech("PULLED_OVER_SPEEDING")
                Else
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", pc, "PULLED_OVER_SPEEDING", "M_Y_COP_HISPANIC", 1, 1, 2)
                End If
                Wait(2000)
                GlobalVars.PullState = GlobalVars.AllStates.POStage8

            ElseIf GlobalVars.PullState = GlobalVars.AllStates.POStage10 Then

                ' Ends the stop: Cancel releases the car and sends the driver off at cruise speed
                ' 20.
                Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", pc, "FOUND_NOTHING", "M_Y_COP_BLACK", 1, 1, 2)
                Me.Cancel()

            ElseIf GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETa Then

                GlobalVars.PullState = GlobalVars.AllStates.POStage10TICKETb
                fine = 40

            End If

        End If

    End Sub

    ''' <summary>
    ''' Puts back everything the stop changed. It does nothing when PullState is already Off, so a
    ''' second call has no further effect. It does not clear the GlobalVars references to the car,
    ''' driver or player vehicle.
    ''' </summary>
    Public Sub Cancel()
        If GlobalVars.PullState <> GlobalVars.AllStates.Off Then
            GlobalVars.PullState = GlobalVars.AllStates.Off
            GlobalVars.pullcounter = 0
            If Exists(checkp) Then
                checkp.Disable()
                checkp.Visible = False
            End If
            If Exists(check1) Then
                check1.Disable()
                check1.Visible = False
            End If


            Player.Character.Task.ClearAll()
            Player.CanControlCharacter = True
            If Exists(GlobalVars.pulled) Then
                GlobalVars.pulled.FreezePosition = False
                GlobalVars.pulled.EngineRunning = True
            End If
            If Exists(GlobalVars.pulldriver) Then
                GlobalVars.pulldriver.Task.ClearAll()
                ' After a cancel the driver cruises at speed 20.
                GlobalVars.pulldriver.Task.CruiseWithVehicle(GlobalVars.pulled, 20, True)
            End If
            If Exists(GlobalVars.playerveh) Then
                GlobalVars.playerveh.HazardLightsOn = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fills driverName, the date of birth and licenceStatus with random values for the licence check.
    ''' </summary>
    Public Sub Names()

        ' Randomize reseeds Rnd from the system timer. Each value uses Int(Rnd() * n + 1), which
        ' gives whole numbers from 1 to n because Rnd returns values in [0, 1). For n = 10, Rnd()
        ' = 0.73 gives 8.3, which is truncated to 8.
        Randomize()
        ' nameIndex is declared As Object, so the comparisons below are late-bound. Index 10 falls
        ' through to the Else name.
        Dim nameIndex As Object = Int(Rnd() * 10 + 1)
        ' The day stops at 28 so that every month gives a real date.
        birthDay = Int(Rnd() * 28 + 1)
        birthMonth = Int(Rnd() * 12 + 1)
        Dim minDate As Integer = 1950
        ' The added term runs from 1 to 35, so the year runs from 1951 to 1985.
        birthYear = minDate + Int(Rnd() * 35 + 1)
        Dim v As Integer = Int(Rnd() * 5 + 1)

        If nameIndex = 1 Then
            driverName = "Dick Trickle"
        ElseIf nameIndex = 2 Then
            driverName = "Phil Graves"
        ElseIf nameIndex = 3 Then
            driverName = "Rick Shaw"
        ElseIf nameIndex = 4 Then
            driverName = "Robin Banks"
        ElseIf nameIndex = 5 Then
            driverName = "Tim Burr"
        ElseIf nameIndex = 6 Then
            driverName = "Phil Macrackin"
        ElseIf nameIndex = 7 Then
            driverName = "Walter Mellon"
        ElseIf nameIndex = 8 Then
            driverName = "Oliver Sudden"
        ElseIf nameIndex = 9 Then
            driverName = "Phillupa Bucket"
        Else
            driverName = "Robbie Ree"
        End If
        ' v runs from 1 to 5, and only 1 and 2 give "Not valid", which is 2 of 5 equally likely
        ' values.
        If v < 3 Then
            licenceStatus = "Not valid"
        Else
            licenceStatus = "Valid"
        End If
    End Sub


End Class
End Namespace
