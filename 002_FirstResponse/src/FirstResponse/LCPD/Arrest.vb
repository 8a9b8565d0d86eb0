' Runs the player's on-foot arrest and ticketing of a pedestrian as two state machines that
' advance one step per tick, every 500 ms. arr() picks the suspect and sets the first state. A
' targeted suspect goes through the gunpoint states held in ArrestState: surrender, approach from
' behind, then cuffed on the ground. A nearby calm suspect goes through the states held in ast:
' cite or arrest, cuff, frisk, seat in the police car, then drive to a station or release. The key
' handler and the per-frame drawing share ast with the tick. At the waiting states a prompt sprite
' is drawn and NumPad keys choose the next state or the fine, while ArrestP1, the checkpoint and
' the player group carry over between steps.
Imports System.Drawing
Imports System.Windows.Forms
Imports GTA
Imports GTA.Native

Namespace FirstResponse.LCPD
''' <summary>
''' As a Script subclass it gets the Tick, KeyDown and PerFrameDrawing events that the three
''' handlers below use to share the arrest state.
''' </summary>
Public Class Arrest
    Inherits Script

    ''' <summary>
    ''' Used for the frisk search animation and the cuffing animation played on the player.
    ''' </summary>
    Dim cop As AnimationSet = New AnimationSet("cop")
    ''' <summary>
    ''' Only CitePed uses this, for the player's street chat animation.
    ''' </summary>
    Dim night As AnimationSet = New AnimationSet("amb@nightclub_ext")
    ''' <summary>
    ''' Read on every access, so it follows whatever character the player controls at that moment.
    ''' </summary>
    Private ReadOnly Property pc As Ped
        Get
            Return Player.Character
        End Get
    End Property
    ''' <summary>
    ''' Candidate suspect found by arr(); it is copied into ArrestP1 only once it passes the checks.
    ''' </summary>
    Dim ap As Ped
    Dim shooting As Boolean = False
    Dim gun As Boolean = False
    ''' <summary>
    ''' Counts ticks in the nar1 state; arr() resets it to 0 so each new arrest repeats the setup.
    ''' </summary>
    Dim myc As Integer = 0
    ''' <summary>
    ''' A single checkpoint that many states move, recolour and show or hide in turn, so each state
    ''' re-places it before testing distance.
    ''' </summary>
    Dim checkp As Checkpoint = New Checkpoint
    Dim copset As AnimationSet = New AnimationSet("cop")
    ''' <summary>
    ''' Counts ticks in nti2, which sets how long the ticket-writing pause lasts.
    ''' </summary>
    Dim counter2 As Integer = 0
    Dim driver As Ped
    Dim pdblip As Blip
    Dim lastveh As Boolean = False
    Dim pccar As Boolean = False
    ''' <summary>
    ''' Counts ticks in narfrisk2 so the frisk animation has time to play before control returns.
    ''' </summary>
    Dim friskcounter As Integer = 0
    ''' <summary>
    ''' Car captured in nar8 and used later by narseat1 to open the door and seat the suspect.
    ''' </summary>
    Dim coparveh As Vehicle
    ''' <summary>
    ''' Taken once when the script is built, so the escort uses the group that existed at that
    ''' moment.
    ''' </summary>
    Dim playerGroup As Group = Player.Group
    ''' <summary>
    ''' Fine chosen with NumPad9, 6 or 3 (100, 60 or 40); nti3 uses it to decide payment or refusal.
    ''' </summary>
    Dim fineamount As Integer = 0
    ''' <summary>
    ''' Loaded once here, unlike the two textures that Textures loads again on every frame.
    ''' </summary>
    Dim Instruction4 As Texture = Resources.GetTexture("option4.png")


    Public Sub New()
        ' Registers this instance so other code can reach arr() through ObjectVars.
        ObjectVars.lcpdArrest = Me
        ' Sets the tick to 500 ms, so each tick counter below measures half-seconds.
        Interval = 500
    End Sub

    ''' <summary>
    ''' Entry point that picks a suspect and sets the first state; Arrest_Tick does the rest on
    ''' later ticks.
    ''' </summary>
    Public Sub arr()
        Try
            ' Arrests start only on foot; a player in a vehicle gets the error message at the end.
            If (Exists(pc.CurrentVehicle) = False) Then
                ' Holding game key 87 selects the gunpoint path on the targeted ped; otherwise the
                ' nearest ped is taken for an ordinary arrest.
                If Game.isGameKeyPressed(CType(87, GameKey)) Then
                    ap = Player.GetTargetedPed()
                    If Exists(ap) = True Then
                        ' A target that is burning, in a group, swimming or a cop model is ignored
                        ' without any message.
                        If ap.isOnFire = False AndAlso ap.isInGroup = False AndAlso ap.isSwimming = False AndAlso lcpdFunc.IsCop(ap.Model) = False Then
                            If ap.isAliveAndWell = True Then
                                ' An armed or shooting target is refused, so the gunpoint states
                                ' only begin with a suspect who holds no weapon.
                                If ap.isShooting Or Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", ap) Then
                                    lcpdFunc.DisplayMessage("error", "You cant arrest someone if they're armed!  Try to disarm them.", 3000, True)
                                Else
                                    ' A suspect in or entering a vehicle gets ArrestState AS41 in
                                    ' place of the on-foot gunpoint states.
                                    If ap.isInVehicle Or ap.isGettingIntoAVehicle Then
                                        ArrestState = AllStates.AS41
                                        ArrestP1 = ap
                                    Else
                                        ' Uses flat 2D distance, so height differences such as
                                        ' stairs do not count toward the 5-unit limit.
                                        If ap.Position.DistanceTo2D(pc.Position) > 5 Then
                                            lcpdFunc.DisplayMessage("error", "This suspect is too far away to be arrested.", 2000, True)
                                            Return
                                        Else
                                            ' Resets the nar1 tick count even though this path
                                            ' goes on to use ArrestState.
                                            myc = 0
                                            ArrestState = AllStates.S2Start
                                            ArrestP1 = ap
                                            Exit Sub
                                        End If
                                    End If
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        lcpdFunc.DisplayMessage("error", "You must target a suspect to arrest", 2000, True)
                    End If
                    Exit Sub
                Else

                    ' Only peds within 2.5 units count, so the player must stand next to the
                    ' suspect.
                    ap = lcpdFunc.getclosestped(2.5)
                    If Exists(ap) Then
                        ' Excludes the player's own character, which the nearest-ped search could
                        ' otherwise return.
                        If ap IsNot Player.Character Then
                            If ap.isAliveAndWell = True Then
                                If ap.isOnFire = False Then
                                    If ap.isInGroup = False Then
                                        If ap.isSwimming = False Then
                                            If lcpdFunc.IsCop(ap.Model) = False Then
                                                ' A suspect who is fighting, shooting, or in or
                                                ' entering a vehicle is left alone, with a message to
                                                ' use the gunpoint arrest instead.
                                                If ap.isInCombat = False AndAlso ap.isInMeleeCombat = False AndAlso ap.isShooting = False AndAlso ap.isInVehicle() = False AndAlso ap.isGettingIntoAVehicle = False Then
                                                    ' Restarting myc at 0 makes nar1 re-run its two
                                                    ' setup ticks for this suspect.
                                                    myc = 0
                                                    ast = AllStates.nar1
                                                    ArrestP1 = ap
                                                Else
                                                    lcpdFunc.DisplayMessage("info", "Please perform a gunpoint arrest on this suspect.", 2000, True)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Exit Sub
                End If
            Else
                ' Reached only when the player is in a vehicle; no state is changed.
                lcpdFunc.DisplayMessage("error", "You cannot arrest someone whilst in a vehicle!", 2000, True)
            End If
        Catch ex As Exception
            ' Any exception is logged under the ARREST tag and the arrest state is left as it was.
            lcpdFunc.AppendLog("Error: " + ex.Message + " Source: " + ex.Source + " TargetSite: " + ex.TargetSite.ToString + "StackTrace: " + ex.StackTrace, "ARREST")
        End Try
    End Sub

    ''' <summary>
    ''' Each tick checks the ast states in order, then the ArrestState states. A state changed early
    ''' in the tick can therefore run its next step in the same tick.
    ''' </summary>
    Private Sub Arrest_Tick() Handles MyBase.Tick
        Dim objPronoun, possPronoun, citePronoun As String
        Try
            ' Nothing advances while ArrestP1 is missing or its health is below zero.
            If (Exists(ArrestP1) = True) Then
                If ArrestP1.Health >= 0 Then

                    ' Holds the suspect in place and waits for the player to walk round to face
                    ' them.
                    If ast = AllStates.nar1 Then
                        Game.Console.Print(myc)
                        ' The task and relationship setup runs only on the first two ticks, when
                        ' myc is 0 and 1.
                        If myc < 2 Then
                            ArrestP1.Task.ClearAll()
                            ArrestP1.Task.Wait(-1)
                            ArrestP1.Task.AlwaysKeepTask = True
                            ArrestP1.BlockPermanentEvents = True
                            ArrestP1.PreventRagdoll = True
                            ArrestP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                        End If
                        ' Worked trace: myc rises 0 to 8 over nine ticks. At 8 it is set to 6 and
                        ' then incremented to 7, so the position test repeats every second tick,
                        ' about once a second.
                        If myc = 8 Then
                            ArrestP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                            checkp.Color = Color.Red
                            checkp.Diameter = 1
                            checkp.Position = ArrestP1.GetOffsetPosition(New Vector3(0, 1.1, -1))
                            checkp.Visible = True
                            ArrestP1.BlockPermanentEvents = True
                            ' The player must stand within 0.4 units of the spot 1.1 units in
                            ' front of the suspect.
                            If pc.Position.DistanceTo2D(checkp.Position) < 0.4 Then
                                checkp.Visible = False
                                ast = AllStates.nar2
                            Else
                                lcpdFunc.DisplayMessage("info", "Walk infront of the suspect.", 1000, False)
                            End If
                            myc = 6
                        End If
                        myc = myc + 1
                    End If
                    ' Clears and re-issues the wait task on every tick while the player picks N or
                    ' Y, so the suspect stays put.
                    If ast = AllStates.nar2 Then
                        ArrestP1.Task.ClearAll()
                        ArrestP1.Task.Wait(-1)
                        ArrestP1.Task.AlwaysKeepTask = True
                        If ArrestP1.Gender = Gender.Female Then
                            objPronoun = "her"
                            possPronoun = "her"
                        Else
                            objPronoun = "him"
                            possPronoun = "his"
                        End If
                        ' N leads to the ticket states and Y to the cuffing states; the prompt
                        ' repeats until one of them is held during a tick.
                        If Game.isKeyPressed(Keys.N) Then
                            checkp.Visible = False
                            ast = AllStates.nti1
                        ElseIf Game.isKeyPressed(Keys.Y) Then
                            checkp.Visible = False
                            ast = AllStates.nar3
                        Else
                            lcpdFunc.DisplayMessage("info", "Press N to ticket " & objPronoun & " or Y to arrest " & objPronoun, 1000, False)
                        End If

                    End If
                    ' Puts a clipboard in the player's hand and starts the writing animation, then
                    ' waits in nti2a for a fine key.
                    If ast = AllStates.nti1 Then
                        Game.Console.Print("nti1")
                        If Exists(ArrestP1) Then
                            Game.Console.Print("exists")
                            If ArrestP1.Gender = Gender.Female Then
                                citePronoun = "her"
                            Else
                                citePronoun = "him"
                            End If
                            ' The clipboard is created at a random spot up to 300 units away and
                            ' then attached to the player, so where it spawns does not matter.
                            board = World.CreateObject(New Model("AMB_CLIPBOARD"), pc.Position.Around(300))
                            board.AttachToPed(pc, CType(1232, Bone), New Vector3(0, 0, 0), New Vector3(0, 0, 0))
                            Native.Function.Call("REQUEST_ANIMS", "amb@super_create")
                            pc.Task.PlayAnimation(New AnimationSet("amb@super_create"), "stand_create", 7.0F, AnimationFlags.Unknown05)
                            ' nti2a does nothing in the tick; only the NumPad keys in NARKeydown
                            ' leave it.
                            ast = AllStates.nti2a
                        End If
                    End If
                    If ast = AllStates.nti2a Then

                    End If
                    ' Worked trace: counter2 reaches 3 and plays the idle animation, then leaves
                    ' at 16, about 8 seconds. Because the reset is followed by the increment, the
                    ' next citation starts counting at 1.
                    If ast = AllStates.nti2 Then
                        Game.Console.Print("nti2")
                        If counter2 = 3 Then
                            pc.Task.PlayAnimation(New AnimationSet("amb@super_idles_a"), "stand_idle_a", 7.0F, AnimationFlags.Unknown01)
                        End If
                        If counter2 > 15 Then
                            counter2 = 0
                            ast = AllStates.nti3
                        End If
                        counter2 = counter2 + 1
                    End If
                    ' Decides whether the suspect pays; a refusal jumps to nti4 and skips the
                    ' clean-up below.
                    If ast = AllStates.nti3 Then
                        ' The 40 fine is paid without any chance of refusal.
                        If fineamount = 40 Then
                            Player.Money = Player.Money + fineamount
                        ElseIf fineamount = 60 Then
                            ' For the 60 fine, a random draw of 2 from GenerateRandomValue(4, 1)
                            ' means the suspect refuses.
                            Dim i As Integer = lcpdFunc.GenerateRandomValue(4, 1)
                            If i = 2 Then
                                ast = AllStates.nti4
                                ' Leaving the Sub here also skips the rest of this tick, so nti4
                                ' runs on the next tick.
                                Exit Sub
                            Else

                                Player.Money = Player.Money + fineamount
                            End If
                        Else
                            ' Any other fine (100 from NumPad9) uses GenerateRandomValue(3, 1),
                            ' where a draw of 2 also means refusal.
                            Dim i As Integer = lcpdFunc.GenerateRandomValue(3, 1)
                            If i = 2 Then
                                ast = AllStates.nti4
                                Exit Sub
                            Else

                                Player.Money = Player.Money + fineamount
                            End If
                        End If
                        ' The clipboard is released only once it exists, so the game can remove
                        ' it.
                        If Exists(board) = True Then
                            board.Detach()
                            board.NoLongerNeeded()
                        End If
                        pc.SayAmbientSpeech("TOll_PAID_YES")
                        pc.Task.PlayAnimation(New AnimationSet("amb@super_part"), "hold", 7.0F, AnimationFlags.Unknown01)
                        ArrestP1.Task.ClearAll()
                        ArrestP1.Task.WanderAround()
                        ArrestP1.Task.AlwaysKeepTask = True
                        ArrestP1.PreventRagdoll = False
                        ' Puts the suspect back among civilians with respect for cops and the
                        ' player before ending the stop.
                        ArrestP1.RelationshipGroup = RelationshipGroup.CivMale
                        ArrestP1.ChangeRelationship(RelationshipGroup.Cop, Relationship.Respect)
                        ArrestP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Respect)
                        ast = AllStates.Off
                        ' The shift's citation count rises only on payment; refusals do not count.
                        crimscited = crimscited + 1
                        lcpdFunc.DisplayMessage("info", "You've now cited " & crimscited & " people on this shift", 3000, True)
                    End If
                    ' Refusal: the suspect speaks, the clipboard is dropped, and the suspect
                    ' becomes a wanted foot-pursuit target.
                    If ast = AllStates.nti4 Then
                        Dim i As Integer = lcpdFunc.GenerateRandomValue(2, 1)
                        If i = 1 Then
                            ArrestP1.SayAmbientSpeech("GENERIC_FUCK_OFF")
                            ' Wait pauses the whole script for 2 seconds so the speech plays
                            ' before the chase starts.
                            Wait(2000)
                        Else
                            ArrestP1.SayAmbientSpeech("INTIMIDATE RESP")
                            Wait(2000)
                        End If
                        If Exists(board) = True Then
                            board.Detach()
                            board.NoLongerNeeded()
                        End If
                        pc.SayAmbientSpeech("TOll_PAID_NO")
                        lcpdFunc.InitiateFootPursuit(ArrestP1)
                        lcpdFunc.Wanted(ArrestP1)
                        ast = AllStates.Off
                    End If
                    ' Starts the cuffing and moves straight on to nar4 on the same tick.
                    If ast = AllStates.nar3 Then
                        lcpdFunc.playaudio("\scripts\LCPDFR\Audio\NARHB.wav")
                        Native.Function.Call("REQUEST_ANIMS", "move_m@h_cuffed")
                        ArrestP1.BlockPermanentEvents = True
                        ArrestP1.Task.ClearAll()
                        lcpdFunc.CuffPed(ArrestP1)

                        ast = AllStates.nar4
                    End If
                    ' CuffPed is applied again on every tick of nar4 and nar5 so the suspect stays
                    ' cuffed while the player moves.
                    If ast = AllStates.nar4 Then


                        lcpdFunc.CuffPed(ArrestP1)
                        checkp.Color = Color.Red
                        checkp.Diameter = 1
                        ' A negative Y offset places the checkpoint 0.8 units behind the suspect,
                        ' opposite the front spot used in nar1.
                        checkp.Position = ArrestP1.GetOffsetPosition(New Vector3(0, -0.8, -1))
                        checkp.Visible = True
                        ArrestP1.BlockPermanentEvents = True
                        If pc.Position.DistanceTo2D(checkp.Position) < 0.9 Then
                            ' On this path the arrest is counted at handcuffing; on the gunpoint
                            ' path it is counted at surrender.
                            lcpdFunc.AddOneToArrestCount()
                            lcpdFunc.playaudio("\scripts\LCPDFR\Audio\NARCUFFS.wav")
                            ast = AllStates.nar5
                        Else
                            lcpdFunc.DisplayMessage("info", "Enter the checkpoint to handcuff the subject", 3000, False)
                        End If
                    End If
                    ' The player must next step to the front of the suspect before the vehicle
                    ' check.
                    If ast = AllStates.nar5 Then
                        lcpdFunc.CuffPed(ArrestP1)
                        checkp.Color = Color.Red
                        checkp.Diameter = 1
                        checkp.Position = ArrestP1.GetOffsetPosition(New Vector3(0, 1.1, -0.5))
                        checkp.Visible = True
                        ArrestP1.BlockPermanentEvents = True

                        If pc.Position.DistanceTo2D(checkp.Position) < 0.9 Then
                            ast = AllStates.nar6
                        Else
                            lcpdFunc.DisplayMessage("info", "Enter the checkpoint to continue", 3000, False)
                        End If
                    End If
                    ' Moves on only if the player's last vehicle exists, has a cop car model and
                    ' is within 70 units; each failure shows the same message.
                    If ast = AllStates.nar6 Then
                        If Exists(Player.LastVehicle) Then
                            If lcpdFunc.isCopCar(Player.LastVehicle.Model) Then
                                If pc.Position.DistanceTo(Player.LastVehicle.Position) < 70 Then

                                    ast = AllStates.nar8
                                Else

                                    lcpdFunc.DisplayMessage("error", "Get yourself a cop car! (You may wish to call backup)", 4000, False)
                                End If
                            Else
                                lcpdFunc.DisplayMessage("error", "Get yourself a cop car! (You may wish to call backup)", 4000, False)
                            End If
                        Else
                            lcpdFunc.DisplayMessage("error", "Get yourself a cop car! (You may wish to call backup)", 4000, False)

                        End If
                    End If
                    ' Reached from nardrive1 near a station. It ends the arrest behind a fade by
                    ' deleting the suspect and the route blip and disabling the checkpoint.
                    If ast = AllStates.nar7 Then
                        Game.FadeScreenOut(2000, True)
                        ArrestP1.Delete()
                        If Exists(pdblip) Then
                            pdblip.Delete()
                        End If
                        If Exists(checkp) Then
                            checkp.Visible = False
                            checkp.Disable()
                        End If
                        ast = AllStates.Off
                        lcpdFunc.musicr()
                        Game.FadeScreenIn(2000, False)
                    End If
                    ' Escorts the suspect to the car. The 70-unit test is repeated on every tick,
                    ' so walking too far away pauses the escort with a message.
                    If ast = AllStates.nar8 Then

                        If pc.Position.DistanceTo(Player.LastVehicle.Position) > 70 Then

                            lcpdFunc.DisplayMessage("error", "Get yourself a cop car! (You may wish to call backup)", 4000, False)
                        Else
                            ' The target spot is 1.5 units to the side of the car and 1 unit back,
                            ' the same spot narseat1 tests.
                            checkp.Position = Player.LastVehicle.GetOffsetPosition(New Vector3(1.5, -1, -0.5))
                            checkp.Visible = True
                            lastveh = True
                            pccar = False
                            coparveh = Player.LastVehicle
                            ' Adding the suspect to the player's group makes them follow;
                            ' AddMember and GoTo are re-issued on every tick of this state.
                            playerGroup.FollowStatus = 1
                            playerGroup.FormationSpacing = 1
                            playerGroup.AddMember(ArrestP1)
                            ArrestP1.Task.GoTo(Player.Character.Position, True)

                            ' Within 1.5 units of the car spot the escort stops and the player
                            ' picks frisk or seat in narfors.
                            If pc.Position.DistanceTo(checkp.Position) < 1.5 Then
                                checkp.Visible = False
                                lcpdFunc.CuffPed(ArrestP1)
                                ast = AllStates.narfors
                            Else
                                lcpdFunc.DisplayMessage("info", "Walk the suspect over to your vehicle", 2000, False)
                            End If
                        End If
                    End If
                    ' Only NARKeydown leaves narfors: NumPad9 frisks and NumPad6 seats the
                    ' suspect, while Textures shows the prompt.
                    If ast = AllStates.narfors Then

                    End If
                    ' The player must stand within 0.6 units of the point 1 unit behind the
                    ' suspect before the frisk starts.
                    If ast = AllStates.narfrisk1 Then
                        If Player.Character.Position.DistanceTo(ArrestP1.GetOffsetPosition(New Vector3(0, -1, 0))) < 0.6 Then
                            checkp.Visible = False
                            ' Matching headings makes the player face the suspect's back for the
                            ' search animation.
                            Player.Character.Heading = ArrestP1.Heading
                            lcpdFunc.CuffPed(ArrestP1)
                            Player.Character.Task.PlayAnimation(cop, "cop_search", 4.0F, AnimationFlags.Unknown01)
                            ' The frisk removes all of the suspect's weapons.
                            ArrestP1.Weapons.RemoveAll()
                            ast = AllStates.narfrisk2
                        Else
                            checkp.Visible = True
                            checkp.Position = ArrestP1.GetOffsetPosition(New Vector3(0, -1, -1))
                            lcpdFunc.DisplayMessage("info", "Enter the checkpoint", 2000, False)
                        End If
                    End If
                    ' Worked trace: friskcounter reaches 11 after eleven ticks, about 5.5 seconds,
                    ' then returns to narfors so the player can choose again.
                    If ast = AllStates.narfrisk2 Then
                        friskcounter = friskcounter + 1
                        If friskcounter > 10 Then
                            friskcounter = 0
                            ast = AllStates.narfors
                        End If
                    End If
                    ' The distance test and the drawn checkpoint use the same side offset and
                    ' differ only in height.
                    If ast = AllStates.narseat1 Then
                        If Player.Character.Position.DistanceTo(coparveh.GetOffsetPosition(New Vector3(1.5, -1, -0.4))) < 1.5 Then
                            checkp.Visible = False
                            ' Opens door 3 before the suspect is told to take the right rear seat.
                            Native.Function.Call("OPEN_CAR_DOOR", coparveh, 3)
                            ArrestP1.Task.EnterVehicle(coparveh, VehicleSeat.RightRear)
                            ast = AllStates.nardorr
                        Else
                            checkp.Visible = True
                            checkp.Position = coparveh.GetOffsetPosition(New Vector3(1.5, -1, -0.7))
                            lcpdFunc.DisplayMessage("info", "Enter the checkpoint", 2000, False)
                        End If
                    End If
                    ' Waits on NARKeydown: NumPad9 sets a route to a station and NumPad6 releases
                    ' the suspect.
                    If ast = AllStates.nardorr Then

                    End If
                    ' Looks up the nearest station on every tick, so Action_Duty.nextPD1 follows
                    ' the player while driving.
                    If ast = AllStates.nardrive1 Then
                        lcpdFunc.getNextPD(Player.Character.Position)


                        ' Arriving within 4.1 units of the station finishes the arrest through
                        ' nar7.
                        If Player.Character.Position.DistanceTo(Action_Duty.nextPD1) < 4.1 Then

                            ast = AllStates.nar7
                        Else
                            lcpdFunc.DisplayMessage("info", "Drive to the ~y~police station", 2000, False)
                        End If
                    End If

                    ' Uncuffs the suspect and lets them wander off as an unmanaged ped, then ends
                    ' the stop.
                    If ast = AllStates.narrelease1 Then
                        If Exists(checkp) Then
                            checkp.Visible = False
                        End If
                        lcpdFunc.playaudio("\scripts\LCPDFR\Audio\NARREL.wav")
                        lcpdFunc.Uncuff(ArrestP1)
                        ArrestP1.Task.WanderAround()
                        ArrestP1.BlockPermanentEvents = False
                        ArrestP1.NoLongerNeeded()
                        lcpdFunc.musicr()
                        ast = AllStates.Off
                    End If
                    ' Gunpoint path: waits until the suspect's current weapon is Unarmed before
                    ' freezing them in place.
                    If (ArrestState = AllStates.S2Start AndAlso Exists(ArrestP1)) Then
                        If (Exists(ArrestP1.Weapons.Current)) Then
                            If (ArrestP1.Weapons.CurrentType = Weapon.Unarmed) Then
                                ArrestP1.Task.StandStill(-1)
                                ArrestState = AllStates.S211
                            End If
                        End If
                    End If
                    ' First draw: anything but 3 means surrender. On a 3, a second draw picks
                    ' between fighting back (3) and running.
                    If (ArrestState = AllStates.S211) Then
                        Dim b As Integer = lcpdFunc.GenerateRandomValue(3, 1)
                        If (b = 3) Then
                            Dim bb As Integer = lcpdFunc.GenerateRandomValue(3, 1)
                            If (bb = 3) Then
                                ' The fighting-back suspect is given ammo and weapon 7, turned
                                ' hostile to the player and told to keep aiming at them.
                                ArrestP1.Weapons.Glock.Ammo = 100
                                Native.Function.Call("SET_CURRENT_CHAR_WEAPON", ArrestP1, 7)
                                ArrestP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Hate)
                                ArrestP1.Task.AimAt(Player.Character, -1)
                                ArrestP1.Task.AimAt(Player.Character, -1)
                                ArrestP1.Task.AlwaysKeepTask = True
                                ArrestState = AllStates.Off
                            Else
                                ' The fleeing suspect starts a foot pursuit and the gunpoint
                                ' sequence ends.
                                ArrestP1.Task.ClearAll()
                                lcpdFunc.InitiateFootPursuit(ArrestP1)
                                ArrestP1.SayAmbientSpeech("GENERIC_FUCK_OFF")
                                ArrestState = AllStates.Off
                            End If
                        Else
                            ' Surrender: the player shouts, the arrest is counted, and the
                            ' hands-up animation is requested, with a retry if it is not yet
                            ' playing.
                            Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", pc, "DRAW_GUN", "M_Y_COP_WHITE_02", 1, 1, 2)
                            Native.Function.Call("REQUEST_ANIMS", "busted")
                            lcpdFunc.AddOneToArrestCount()
                            ArrestP1.Task.ClearAllImmediately()
                            Native.Function.Call("TASK_PLAY_ANIM_WITH_ADVANCED_FLAGS", ArrestP1, "idle_2_hands_up", "busted", 4.0, False, 0, 0, 0, -1)
                            Native.Function.Call("TASK_PLAY_ANIM_WITH_ADVANCED_FLAGS", ArrestP1, "idle_2_hands_up", "busted", 4.0, False, 0, 0, 0, -1)

                            If (ArrestP1.Animation.isPlaying(New AnimationSet("busted"), "idle_2_hands_up")) = False Then
                                Native.Function.Call("TASK_PLAY_ANIM_WITH_ADVANCED_FLAGS", ArrestP1, "idle_2_hands_up", "busted", 4.0, False, 0, 0, 0, -1)
                            End If
                            ArrestP1.PreventRagdoll = True
                            ArrestP1.FreezePosition = False
                            ArrestState = AllStates.S212
                        End If
                    End If
                    ' Waits until the player is within 1 unit of the point behind the suspect.
                    If (ArrestState = AllStates.S212) Then

                        If Player.Character.Position.DistanceTo(ArrestP1.GetOffsetPosition(New Vector3(0, -1, 0))) < 1.0 Then
                            ArrestState = AllStates.S213
                        Else
                            lcpdFunc.DisplayMessage("info", "Keep the suspect at gunpoint and walk up behind them", 2000, False)
                        End If
                    End If
                    ' Behind a fade, turns the suspect into a mission character, places the player
                    ' at their side and plays the cuffing-on-the-ground animations.
                    If (ArrestState = AllStates.S213) Then
                        Game.FadeScreenOut(2500, True)
                        ArrestP1.BecomeMissionCharacter()
                        ' The player is put 0.8 units to the suspect's side and turned 90 degrees,
                        ' facing the suspect lying down.
                        Player.Character.Position = ArrestP1.GetOffsetPosition(New Vector3(-0.8, -0.1, 0))
                        Player.Character.Heading = ArrestP1.Heading - 90.0F
                        Player.Character.Animation.Play(New AnimationSet("medic"), "medic_cpr_out", 4.0F, AnimationFlags.Unknown01)
                        If (ArrestP1.Animation.isPlaying(New AnimationSet("medic"), "medic_cpr_out") = False) Then
                            Player.Character.Animation.Play(New AnimationSet("medic"), "medic_cpr_out", 4.0F, AnimationFlags.Unknown01)
                        End If
                        ArrestP1.PreventRagdoll = True
                        ArrestP1.FreezePosition = False
                        ArrestP1.Task.ClearAll()
                        Native.Function.Call("REQUEST_ANIMS", "missbankjob")
                        Native.Function.Call("TASK_PLAY_ANIM_WITH_ADVANCED_FLAGS", ArrestP1, "hndcuff_lieloop", "missbankjob", 4.0, False, 0, 0, 0, -1)
                        ' The lie loop is issued through both the native call and Task, and once
                        ' more with a fresh request if it still is not playing.
                        ArrestP1.Task.PlayAnimation(New AnimationSet("missbankjob"), "hndcuff_lieloop", 4.0F)
                        If (ArrestP1.Animation.isPlaying(New AnimationSet("missbankjob"), "hndcuff_lieloop")) = False Then
                            Native.Function.Call("REQUEST_ANIMS", "missbankjob")
                            Native.Function.Call("TASK_PLAY_ANIM_WITH_ADVANCED_FLAGS", ArrestP1, "hndcuff_lieloop", "missbankjob", 4.0, True, 0, 0, 0, -1)
                        End If

                        Game.FadeScreenIn(2500, True)
                        ' Hands the suspect to DeletionList for later removal, then ends the
                        ' gunpoint sequence.
                        DeletionList.Add(ArrestP1, 50.0F, Nothing, False, -1)
                        ArrestState = AllStates.Off
                    End If
                End If
            End If
        Catch ex As Exception
            lcpdFunc.AppendLog("Error: " + ex.Message + " Source: " + ex.Source + " TargetSite: " + ex.TargetSite.ToString + "StackTrace: " + ex.StackTrace, "ARREST")
        End Try
    End Sub
    ''' <summary>
    ''' Draws the choice prompt for the three waiting states that NARKeydown resolves.
    ''' </summary>
    Private Sub Textures(sender As Object, e As GraphicsEventArgs) Handles MyBase.PerFrameDrawing
        ' These two textures are fetched again on every frame, unlike Instruction4.
        Dim copside As Texture = Resources.GetTexture("fors.png")
        Dim dorr As Texture = Resources.GetTexture("dorr.png")


        If ast = AllStates.narfors Then
            ' All three prompts use the same 300 by 120 box at (40, 80), so only one can show at a
            ' time.
            e.Graphics.Scaling = CType(2, FontScaling)
            e.Graphics.DrawSprite(copside, New RectangleF(40, 80, 300, 120), Color.White)
        End If
        If ast = AllStates.nardorr Then
            e.Graphics.Scaling = CType(2, FontScaling)
            e.Graphics.DrawSprite(dorr, New RectangleF(40, 80, 300, 120), Color.White)
        End If
        If ast = AllStates.nti2a Then
            e.Graphics.Scaling = CType(2, FontScaling)
            e.Graphics.DrawSprite(Instruction4, New RectangleF(40, 80, 300, 120), Color.White)
        End If
    End Sub
    ''' <summary>
    ''' Resolves the waiting states. Each NumPad key acts only in narfors, nardorr or nti2a and does
    ''' nothing in other states.
    ''' </summary>
    Private Sub NARKeydown(sender As Object, e As GTA.KeyEventArgs) Handles MyBase.KeyDown
        ' NumPad9 means frisk in narfors, drive to a station in nardorr, and a 100 fine in nti2a.
        If e.Key = Keys.NumPad9 Then
            If ast = AllStates.narfors Then
                ast = AllStates.narfrisk1
                ' The suspect leaves the player group so they stop following and wait for the
                ' frisk or seating.
                playerGroup.RemoveMember(ArrestP1)
                ArrestP1.Task.Wait(-1)
            ElseIf ast = AllStates.nardorr Then
                lcpdFunc.CuffPed(ArrestP1)
                lcpdFunc.getNextPD(Player.Character.Position)
                ' Marks the nearest station with a routed blip; the checkpoint is moved there too
                ' and nardrive1 tests arrival.
                pdblip = Blip.AddBlip(Action_Duty.nextPD1)
                pdblip.Color = CType(14, BlipColor)
                pdblip.RouteActive = True
                checkp.Position = Action_Duty.nextPD1
                checkp.Visible = True
                ast = AllStates.nardrive1
            ElseIf ast = AllStates.nti2a Then
                fineamount = 100
                ast = AllStates.nti2
            End If

        End If
        ' NumPad6 means seat in the car in narfors, release in nardorr, and a 60 fine in nti2a.
        If e.Key = Keys.NumPad6 Then
            If ast = AllStates.narfors Then
                ast = AllStates.narseat1
                playerGroup.RemoveMember(ArrestP1)
                ArrestP1.Task.Wait(-1)
            ElseIf ast = AllStates.nardorr Then
                ast = AllStates.narrelease1
            ElseIf ast = AllStates.nti2a Then
                fineamount = 60
                ast = AllStates.nti2
            End If
        ElseIf e.Key = Keys.NumPad3 Then
            If ast = AllStates.nti2a Then
                fineamount = 40
                ast = AllStates.nti2
            End If
        End If
    End Sub

    Private Sub Scenario4()
        Select Case ArrestState
            Case AllStates.Start
        End Select
    End Sub

    ''' <summary>
    ''' Steps a cuffing sequence by ArrestCounter, one call per step.
    ''' </summary>
    Private Sub ArrestPed()
        ArrestP1.Task.PlayAnimation(New AnimationSet("missfrancis2"), "nod_yes_a", 7.0F, AnimationFlags.Unknown01)
        ' The cuffing animations and fades play on the first two steps, counter values 0 and 1.
        If (ArrestCounter < 2) Then
            pc.SayAmbientSpeech("PLACE_HANDS_ON_HEAD")
            Game.FadeScreenOut(3000, True)
            ArrestP1.Heading = pc.Heading
            ArrestP1.Task.PlayAnimation(New AnimationSet("cop"), "crim_cuffed", 7.0F, AnimationFlags.Unknown01)
            pc.Task.PlayAnimation(cop, "cop_cuff", 7.0F, AnimationFlags.Unknown01)
            Game.FadeScreenIn(3000, False)
        ElseIf (ArrestCounter > 7) Then
            Game.FadeScreenOut(5000, True)
            ' Setting -1 before the shared increment leaves ArrestCounter at 0 for the next
            ' sequence.
            ArrestCounter = -1
            ArrestState = AllStates.Finish
        End If
        ArrestCounter += 1
    End Sub

    ''' <summary>
    ''' Steps a citation scene by ArrestCounter. The tests run from the highest threshold down, so
    ''' each range matches a single branch.
    ''' </summary>
    Private Sub CitePed()
        If (ArrestCounter < 1) Then
            pc.Task.PlayAnimation(night, "street_chat_b", 7.0F, AnimationFlags.Unknown01)
            ArrestP1.Task.PlayAnimation(New AnimationSet("missfrancis2"), "nod_yes_a", 7.0F, AnimationFlags.Unknown01)
        ElseIf (ArrestCounter > 10) Then
            Game.FadeScreenIn(3000, True)
            ArrestP1.Task.WanderAround()
            ' Int(Rnd() * 80 + 1) gives a whole amount from 1 to 80.
            Dim i As Integer = Int(Rnd() * 80 + 1)
            ArrestClip.Delete()
            Native.Function.Call("DISPLAY_HUD", True)
            Native.Function.Call("DISPLAY_RADAR", True)
            ArrestP1.FreezePosition = False
            pc.FreezePosition = False
            pc.PreventRagdoll = False
            Player.Money = Player.Money + i
            lcpdFunc.musicr()
            ArrestCounter = -1
            ArrestScenario = 0
            ArrestState = AllStates.Off
        ElseIf (ArrestCounter > 7) Then
            pc.Task.PlayAnimation(New AnimationSet("amb@super_idles_b"), "stand_idle_b", 7.0F, AnimationFlags.Unknown01)
            ArrestP1.Task.PlayAnimation(New AnimationSet("amb@shop_int"), "m_putwalletaway_pocket", 7.0F, AnimationFlags.Unknown01)
        ElseIf (ArrestCounter > 3) Then
            If Not Exists(ArrestClip) Then ArrestClip = World.CreateObject(New Model("amb_clipboard"), pc.Position)
            ArrestClip.AttachToPed(pc, CType(1232, Bone), New Vector3(0, 0, 0), New Vector3(0, 0, 0))
            pc.Task.PlayAnimation(New AnimationSet("amb@super_idles_a"), "stand_idle_a", 7.0F, AnimationFlags.Unknown01)
            ArrestP1.Task.PlayAnimation(New AnimationSet("amb@wallet"), "stand_check_wallet", 7.0F, AnimationFlags.Unknown01)
            If Exists(ArrestClip) Then
                ArrestClip.Detach()
            End If
        End If

        ArrestCounter += 1
    End Sub

End Class
End Namespace
