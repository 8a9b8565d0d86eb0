' Runs a callout where the player must talk down an armed, suicidal man, advanced one step per
' call of SuicidalTick through the eMissionState values. Started spawns the suspect with a route
' blip, WaitingForArrival brings two backup cops once the player is within 40 m, Arrived and
' GoingTo wait for the player to be within 10 m and aiming at him, and Targetting runs the
' negotiation. All state is held in shared fields, and civilians(0) is the suspect in every state
' after Started. Every ending path calls Finish, which releases peds and blips and returns this
' class and Callouts to Off.
Imports System.Windows.Forms
Imports GTA

Imports FirstResponse.Callouts
Imports FirstResponse.LCPD.Globals


Namespace FirstResponse
    Class Suicidal
        ''' <summary>
        ''' Finished is set only by FailedToSpawn and has no case in SuicidalTick, so a tick in that
        ''' state does nothing.
        ''' </summary>
        Private Enum eMissionState
            Off
            Started
            WaitingForArrival
            Arrived
            GoingTo
            Targetting
            Finished
        End Enum

        ''' <summary>
        ''' Index 0 holds the suspect, and every state after Started reads it without a check, so
        ''' Started must have added him first.
        ''' </summary>
        Private Shared civilians As New List(Of Ped)
        ''' <summary>
        ''' Filled with the two backup officers in WaitingForArrival; later code acts on them only
        ''' when the count is exactly 2.
        ''' </summary>
        Private Shared cops As New List(Of Ped)
        Private Shared civ_blips As New List(Of Blip)

        ''' <summary>
        ''' Negotiation score. It starts at 50 and Finish restores it; reaching 0 or below means the
        ''' suspect is shot, reaching 100 or above means he surrenders.
        ''' </summary>
        Private Shared suicideCounter As Integer = 50
        ''' <summary>
        ''' Set while the key is held and cleared as soon as it is up; they only gate the idle
        ''' decrement in Targetting.
        ''' </summary>
        Private Shared yWasPressed As Boolean = False
        Private Shared nWasPressed As Boolean = False

        Private Shared missionState As eMissionState = eMissionState.Off

        ''' <summary>
        ''' Created lazily by TargettingDrawCondition: drawItem0 is the label and drawItem1 the live
        ''' condition text.
        ''' </summary>
        Private Shared drawItem0, drawItem1 As DrawItem

        Private Shared Sub Started()
            Dim CivSpawn As Vector3
            Dim heading As Double

            ' getSpawnCoordWithinDistance is treated as succeeding only when it returns 0. In that
            ' case it supplies a point between 50 and 200 from the player; otherwise, or when no
            ' coords were loaded, a pavement point near a spot about 100 from the player is used.
            If (((spawnCoordsLoadSuccess = True) AndAlso (lcpdFunc.getSpawnCoordWithinDistance(Game.LocalPlayer.Character.Position, 50, 200, CivSpawn, heading) = 0)) = False) Then
                lcpdFunc.AppendLog("[SUICIDAL] Unable to load coords!", "CALLOUTS")
                CivSpawn = World.GetNextPositionOnPavement(Game.LocalPlayer.Character.Position.Around(100))
            End If
            Dim Suspect As Ped = World.CreatePed("M_Y_Street_04", CivSpawn, RelationshipGroup.Special)
            If (((Exists(Suspect) = True)) = False) Then
                lcpdFunc.AppendLog(("[SUICIDAL] Unable to spawn civilian at" & CivSpawn.ToString), "CALLOUTS")
                ' A failed spawn ends the callout at once, and the state never reaches
                ' WaitingForArrival.
                FailedToSpawn()
            Else
                civilians.Add(Suspect)
                BlockEvents(Suspect)

                Dim CivBlip As Blip = Blip.AddBlip(Suspect)
                With CivBlip
                    .Friendly = False
                    .ShowOnlyWhenNear = False
                    ' The active route leads the player to the suspect while he is still far away.
                    .RouteActive = True
                End With
                civ_blips.Add(CivBlip)
                missionState = eMissionState.WaitingForArrival
            End If
        End Sub

        Private Shared Sub WaitingForArrival()
            ' Hurting the suspect in any state before the negotiation counts as killing him and
            ' ends the mission.
            If (civilians(0).HasBeenDamagedBy(Game.LocalPlayer.Character) = True) Then
                TargettingCivGotDamaged()
            ElseIf (Game.LocalPlayer.Character.Position.DistanceTo(civilians(0).Position) < 40) Then
                civilians(0).Task.ClearAll()
                Native.Function.Call("TASK_TURN_CHAR_TO_FACE_CHAR", New Native.Parameter() {civilians(0), Game.LocalPlayer.Character})
                ' The pistol ammo is set to exactly 100 here; TargettingPlayerNoLongerTargetting
                ' later reads any drop below 100 as the suspect having fired.
                civilians(0).Weapons.Glock.Ammo = 100
                Dim _backupCar As Vehicle = Nothing

                Dim backupOneCop As Ped = Nothing
                Dim backupTwoCop As Ped = Nothing
                ' The lines after this call rely on it having filled both cop variables, because
                ' setupcop, BecomeMissionCharacter and DriveTo are used on them without a check.
                lcpdFunc.CreateRandomBackupCopsReturnDriver(1, civilians(0).Position, _backupCar, backupOneCop, backupTwoCop)

                lcpdFunc.setupcop(backupOneCop) : lcpdFunc.setupcop(backupTwoCop)
                backupOneCop.BecomeMissionCharacter() : backupTwoCop.BecomeMissionCharacter()
                ' Only the first cop is given the drive; the second is passed to the same setup
                ' but gets no drive task here.
                backupOneCop.Task.DriveTo(World.GetNextPositionOnStreet(civilians(0).Position), 17, False, True)

                cops.Add(backupOneCop) : cops.Add(backupTwoCop)
                ' Backup is requested only once, because the state moves on in the same tick.
                missionState = eMissionState.Arrived
            Else
                DisplayText(eDisplayTextType.Info, "Get to the ~r~crime scene", 2000)
            End If
        End Sub

        Private Shared Sub Arrived()
            If (civilians(0).HasBeenDamagedBy(Game.LocalPlayer.Character) = True) Then
                TargettingCivGotDamaged()
            ElseIf (Game.LocalPlayer.Character.Position.DistanceTo(civilians(0).Position) < 10) Then
                ' Within 10 m the suspect is made hostile and starts his ranting animation and
                ' speech.
                civilians(0).Enemy = True

                Native.Function.Call("REQUEST_ANIMS", New Native.Parameter() {"amb@preach_idl_a"})
                Native.Function.Call("SET_CHAR_READY_TO_BE_EXECUTED", New Native.Parameter() {civilians(0), True})
                If (Not civilians(0).Animation.isPlaying(New AnimationSet("amb_preach_idl_a"), "idle_a")) Then
                    Native.Function.Call("TASK_PLAY_ANIM_READY_TO_BE_EXECUTED", New Native.Parameter() {civilians(0), "idle_a", "amb@preach_idl_a", 1.0})
                End If
                Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", New Native.Parameter() {civilians(0), "RANT_A", "M_M_LOONEYBLACK", 1, 1, 2})

                ' The cops are briefed only when both exist, yet the state advances to GoingTo
                ' either way.
                If ((cops.Count = 2) AndAlso ((Exists(cops(0)) = True) AndAlso (Exists(cops(1)) = True))) Then
                    For Each cop In cops
                        cop.BecomeMissionCharacter()
                        cop.PreventRagdoll = True
                        cop.Task.ClearAll()
                        cop.BlockPermanentEvents = True
                        cop.Weapons.Glock.Remove()
                        cop.Weapons.Glock.Ammo = 100
                        ' Each cop leaves the car, switches to the rifle, runs to a point about 2
                        ' from the player, faces the suspect and holds aim for a very long time
                        ' under the gun-stance animation.
                        Dim Seq As New TaskSequence
                        Seq.AddTask.LeaveVehicle()
                        Seq.AddTask.SwapWeapon(Weapon.Rifle_M4)
                        Seq.AddTask.RunTo(Game.LocalPlayer.Character.Position.Around(2))
                        Seq.AddTask.TurnTo(civilians(0))
                        Seq.AddTask.AimAt(civilians(0), 999999)
                        Seq.AddTask.PlayAnimation(New AnimationSet("cop"), "copm_gunstance", 2.0F, AnimationFlags.Unknown05)
                        Seq.Perform(cop)

                        Native.Function.Call("SET_CURRENT_CHAR_WEAPON", New Native.Parameter() {cop, 7})
                    Next
                End If
                missionState = eMissionState.GoingTo
            Else
                DisplayText(eDisplayTextType.Info, "Get to the ~r~crime scene", 2000)
            End If
        End Sub

        Private Shared Sub GoingTo()
            If (civilians(0).HasBeenDamagedBy(Game.LocalPlayer.Character) = True) Then
                TargettingCivGotDamaged()
            ElseIf (Game.LocalPlayer.Character.Position.DistanceTo(civilians(0).Position) < 10) Then
                ' Only being both within 10 m and aiming at the suspect starts the negotiation;
                ' being close without aiming just repeats the hint.
                If (Game.LocalPlayer.isTargetting(civilians(0)) = True) Then
                    Native.Function.Call("REQUEST_ANIMS", New Native.Parameter() {"amb@preach_idl_a"})
                    If (Not civilians(0).Animation.isPlaying(New AnimationSet("amb_preach_idl_a"), "idle_a")) Then
                        Native.Function.Call("TASK_PLAY_ANIM_READY_TO_BE_EXECUTED", New Native.Parameter() {civilians(0), "idle_a", "amb@preach_idl_a", 1.0})
                    End If
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", New Native.Parameter() {civilians(0), "RANT_A", "M_M_LOONEYBLACK", 1, 1, 2})

                    If ((cops.Count = 2) AndAlso (Exists(cops(1)) = True)) Then
                        Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", New Native.Parameter() {cops(1), "GUN_COOL", "M_Y_COP_BLACK", 1, 1, 2})
                    End If

                    Game.LocalPlayer.Character.SayAmbientSpeech("SPOT_WEAPON")
                    Native.Function.Call("TASK_TURN_CHAR_TO_FACE_CHAR", New Native.Parameter() {civilians(0), Game.LocalPlayer.Character})
                    ' The long 15-second prompt covers the switch into Targetting, which redraws a
                    ' short prompt each idle tick.
                    DisplayText(eDisplayTextType.Info, "Tap Y to reason with the suspect or N to threaten him.", 15000)
                    missionState = eMissionState.Targetting
                Else
                    DisplayText(eDisplayTextType.Info, "Hold the ~r~suspect~w~ at gunpoint.", 3000)
                End If
            Else
                DisplayText(eDisplayTextType.Info, "Get closer to the ~r~suspect", 3000)
            End If
        End Sub

        Private Shared Sub Targetting()
            ' The rant line is requested on every tick of the negotiation.
            Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", New Native.Parameter() {civilians(0), "RANT_A", "M_M_LOONEYBLACK", 1, 1, 2})

            ' The condition display is refreshed before any checks, so it shows the score as it
            ' stood at the start of the tick.
            TargettingDrawCondition()

            ' Lowering the gun at any point makes the suspect shoot;
            ' TargettingPlayerNoLongerTargetting blocks until that exchange is over.
            If (Game.LocalPlayer.isTargetting(civilians(0)) = False) Then
                TargettingPlayerNoLongerTargetting()
            ElseIf ((suicideCounter > 0) AndAlso (suicideCounter < 100)) Then
                Dim warningShown As Boolean
                ' Stepping more than 12 m away in 2D is treated the same as no longer aiming.
                If (Game.LocalPlayer.Character.Position.DistanceTo2D(civilians(0).Position) > 12) Then
                    DisplayText(eDisplayTextType.Info, "You're too far away", 2000)
                    warningShown = True

                    TargettingPlayerNoLongerTargetting()

                    Return
                End If
                ' Standing closer than 4 m costs 2 per tick and sets warningShown, which hides the idle
                ' prompt.
                If (Game.LocalPlayer.Character.Position.DistanceTo(civilians(0).Position) < 4) Then
                    DisplayText(eDisplayTextType.Info, "You're spooking the suspect, back off", 2000)
                    warningShown = True
                    suicideCounter -= 2
                End If

                ' This check runs after the distance checks, so a shot on the suspect fails the
                ' mission even while a warning is shown.
                If (civilians(0).HasBeenDamagedBy(Game.LocalPlayer) = True) Then
                    TargettingCivGotDamaged()
                Else
                    If (Game.isKeyPressed(Keys.Y) = False) Then
                        yWasPressed = False
                    End If
                    If (Game.isKeyPressed(Keys.N) = False) Then
                        nWasPressed = False
                    End If
                    If (Game.isKeyPressed(Keys.Y) = True) Then
                        yWasPressed = True
                        Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", New Native.Parameter() {Game.LocalPlayer.Character, "GUN_COOL", "M_Y_COP_BLACK", 1, 1, 2})

                        ' Reasoning moves the score by a random amount from GetRandomValue(0, 15),
                        ' and only a chance value of 1 lowers it. For example, 50 with an amount
                        ' of 10 and a chance of 3 becomes 60.
                        Dim amount As Integer = GetRandomValue(0, 15)
                        Dim chance As Integer = GetRandomValue(1, 5)
                        ' Both key branches run on every tick the key is down, so holding a key
                        ' applies a new random change on each tick.
                        If (chance = 1) Then
                            suicideCounter -= amount
                        Else
                            suicideCounter += amount
                        End If
                    ElseIf (Game.isKeyPressed(Keys.N) = True) Then
                        nWasPressed = True
                        Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", New Native.Parameter() {Game.LocalPlayer.Character, "SPOT_WEAPON", "M_Y_COP_BLACK_02", 2, 2, 2})

                        ' Threatening moves the score by a larger amount from GetRandomValue(0,
                        ' 50), and it is lowered whenever the chance value is 1 out of
                        ' GetRandomValue(1, 2).
                        Dim amount As Integer = GetRandomValue(0, 50)
                        Dim chance As Integer = GetRandomValue(1, 2)
                        If (chance = 1) Then
                            suicideCounter -= amount
                        Else
                            suicideCounter += amount
                        End If
                    Else
                        ' The branch is reached only when neither key is down, and both flags were
                        ' cleared above, so each idle tick costs 1. Starting from 50 with no
                        ' input, the score reaches 0 after 50 ticks and the next tick takes the
                        ' kill path.
                        If ((yWasPressed = False) AndAlso (nWasPressed = False)) Then
                            If (warningShown = False) Then
                                DisplayText(eDisplayTextType.Info, "Tap Y to reason with the suspect or N to threaten him.", 300)
                            End If
                            suicideCounter -= 1
                        End If
                    End If
                End If
            Else
                ' The boundary values themselves decide the ending: 0 or less leads to the kill
                ' path, and 100 or more to the arrest.
                If (suicideCounter <= 0) Then
                    TargettingPlayerKillCiv()
                Else
                    TargettingArrestCiv()
                End If
            End If
        End Sub

        Private Shared Sub TargettingDrawCondition()
            If (IsNothing(drawItem0)) Then
                drawItem0 = TextDraw.AddText("Suspect's Condition", 0.5F, 0.2F, System.Drawing.Color.WhiteSmoke, Nothing, True)
            End If
            If (IsNothing(drawItem1)) Then
                drawItem1 = TextDraw.AddText(String.Empty, 0.5F, 0.232F, Nothing, Nothing, True)
            End If
            ' The thresholds are strict: 71 and above shows Good, 41 to 70 shows Stable, and 40 or
            ' less shows Unstable. For example, 70 shows Stable.
            If ((suicideCounter > 70)) Then
                drawItem1.Text = "Good"
                drawItem1.Color = System.Drawing.Color.Green
            ElseIf ((suicideCounter > 40)) Then
                drawItem1.Text = "Stable"
                drawItem1.Color = System.Drawing.Color.Tan
            Else
                drawItem1.Text = "Unstable"
                drawItem1.Color = System.Drawing.Color.Red
            End If
        End Sub

        ''' <summary>
        ''' Blocks inside the tick through its waits. The suspect fires at the player and then dies.
        ''' The first loop ends when either side is hit, when he fires or when he dies.
        ''' </summary>
        Private Shared Sub TargettingPlayerNoLongerTargetting()

            civilians(0).Task.ClearAll()
            Dim Seq As New TaskSequence
            Seq.AddTask.SwapWeapon(Weapon.Handgun_Glock)
            Seq.AddTask.AimAt(Game.LocalPlayer.Character, 500)
            Seq.AddTask.ShootAt(Game.LocalPlayer.Character, ShootMode.AimAtRandomBodyPartUntilTargetResistsThenAimAtHead, 8000)
            Seq.AddTask.Die()
            Seq.Perform(civilians(0))
            While Not Game.LocalPlayer.Character.HasBeenDamagedBy(civilians(0))
                If (civilians(0).HasBeenDamagedBy(Game.LocalPlayer.Character) = True) Then
                    TargettingCivGotDamaged()
                    Return
                End If
                ' Ammo was set to exactly 100 on approach, so any drop below 100 means the suspect
                ' has fired. That, or his own death, ends the wait even if the player was not hit.
                If (civilians(0).Weapons.Glock.Ammo < 100) OrElse Not civilians(0).isAliveAndWell Then
                    Exit While
                End If
                Game.WaitInCurrentScript(25)
            End While

            ' Any hit from the suspect is fatal to the player.
            If (Game.LocalPlayer.Character.HasBeenDamagedBy(civilians(0)) = True) Then
                Game.LocalPlayer.Character.Die()
            End If
            ' With both cops present, the suspect is dropped to 1 health so that any hit from the
            ' cops ends him.
            If ((cops.Count = 2) AndAlso ((Exists(cops(0)) = True) AndAlso (Exists(cops(1)) = True))) Then
                civilians(0).Health = 1

                cops(0).Task.ClearAll()
                cops(1).Task.ClearAll()

                cops(0).Task.ShootAt(civilians(0), ShootMode.AimAtRandomBodyPartUntilTargetResistsThenAimAtHead, 12000)
                cops(1).Task.ShootAt(civilians(0), ShootMode.AimAtRandomBodyPartUntilTargetResistsThenAimAtHead, 12000)
            End If
            TextDraw.RemoveText(drawItem0)
            TextDraw.RemoveText(drawItem1)
            Dim failureMessage As String = ""

            ' The second wait decides the ending: a hit on the player fails the mission after the
            ' loop ends, and the suspect's death is checked next for who caused it.
            While True
                If Game.LocalPlayer.Character.HasBeenDamagedBy(civilians(0)) = True Then
                    failureMessage = "~r~Mission Failed~n~~w~The suspect killed you"
                    civilians(0).Task.ClearAll()
                    civilians(0).Weapons.Glock.AmmoInClip = 30
                    civilians(0).Task.ShootAt(Game.LocalPlayer.Character, ShootMode.AimAtRandomBodyPartUntilTargetResistsThenAimAtHead, 15000)
                    Game.LocalPlayer.Character.Die()

                    Exit While
                End If

                If Not civilians(0).isAliveAndWell Then
                    civilians(0).Die()
                    ' A death caused by the player or either cop is reported through
                    ' TargettingCivGotDamaged, which counts an accidental death. A death with no
                    ' such damage is reported as the suicide pill.
                    If (civilians(0).HasBeenDamagedBy(Game.LocalPlayer) = True) Then
                        TargettingCivGotDamaged()
                        Return
                    End If
                    If ((cops.Count = 2) AndAlso ((Exists(cops(0)) = True) AndAlso (Exists(cops(1)) = True))) Then
                        If (civilians(0).HasBeenDamagedBy(cops(0)) = True) Then
                            TargettingCivGotDamaged()
                            Return
                        End If
                        If (civilians(0).HasBeenDamagedBy(cops(1)) = True) Then
                            TargettingCivGotDamaged()
                            Return
                        End If
                    End If
                    DisplayText(eDisplayTextType.Info, "~r~Mission Failed~n~~w~The suspect used his suicide pill", 5000)
                    Exit While
                End If
                Game.WaitInCurrentScript(25)
            End While

            ' Finish and the failure message wait until the player is alive and well again, so the
            ' message is shown after a respawn.
            While (Game.LocalPlayer.Character.isAliveAndWell = False)
                Game.WaitInCurrentScript(25)
            End While
            Finish()
            If (failureMessage <> "") Then
                DisplayText(eDisplayTextType.Info, failureMessage, 5000)
            End If
        End Sub

        ''' <summary>
        ''' This is the shared failure path for any state in which the suspect is hurt. It adds to
        ''' the accidental death count, kills the suspect if he is still alive, and finishes.
        ''' </summary>
        Private Shared Sub TargettingCivGotDamaged()
            lcpdFunc.AddOneToAccidentalDeathCount()
            TextDraw.RemoveText(drawItem0)
            TextDraw.RemoveText(drawItem1)
            DisplayText(eDisplayTextType.Info, "~r~Mission Failed~n~~w~The suspect was killed.", 2000)
            civilians(0).Die()
            Finish()
        End Sub

        Private Shared Sub TargettingPlayerKillCiv()

            civilians(0).Task.ClearAll()
            ' The suspect is given the same shoot-then-die sequence as in
            ' TargettingPlayerNoLongerTargetting.
            Dim Seq As New TaskSequence
            Seq.AddTask.SwapWeapon(Weapon.Handgun_Glock)
            Seq.AddTask.AimAt(Game.LocalPlayer.Character, 500)
            Seq.AddTask.ShootAt(Game.LocalPlayer.Character, ShootMode.AimAtRandomBodyPartUntilTargetResistsThenAimAtHead, 10000)
            Seq.AddTask.Die()
            Seq.Perform(civilians(0))

            ' The player is also made to aim at the suspect and shoot him, with the task ending
            ' once the target is dead.
            Seq = New TaskSequence
            Seq.AddTask.AimAt(civilians(0), 1200)
            Seq.AddTask.ShootAt(civilians(0), ShootMode.BreakAfterTargetDead, 2000)
            Game.LocalPlayer.Character.Task.ClearAll()
            Seq.Perform(Game.LocalPlayer.Character)

            ' A single sequence is built once and performed on each cop.
            Seq = New TaskSequence
            Seq.AddTask.AimAt(civilians(0), 1100)
            Seq.AddTask.ShootAt(civilians(0), ShootMode.AimAtRandomBodyPartUntilTargetResistsThenAimAtHead, 3000)
            If ((cops.Count = 2) AndAlso ((Exists(cops(0)) = True) AndAlso (Exists(cops(1)) = True))) Then
                For Each cop In cops
                    cop.Task.ClearAll()
                    Seq.Perform(cop)
                Next
            End If
            ' The suspect is dropped to 1 health so that the first hit from the player or the cops
            ' ends the loop below.
            civilians(0).Health = 1

            ' Blocks the script until the suspect is no longer alive and well.
            While (civilians(0).isAliveAndWell = True)
                Game.WaitInCurrentScript(25)
            End While
            If ((cops.Count = 2) AndAlso (Exists(cops(1)) = True)) Then
                Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", New Native.Parameter() {cops(1), "KILLED_SUSPECT", "M_Y_COP_BLACK", 1, 1, 2})
            End If
            TextDraw.RemoveText(drawItem0)
            TextDraw.RemoveText(drawItem1)
            Finish()
            ' Even a score that fell to 0 ends in failure here; only the arrest path ends in
            ' success.
            DisplayText(eDisplayTextType.Info, "~r~Mission Failed~n~~w~The suspect was killed", 2000)
        End Sub

        Private Shared Sub TargettingArrestCiv()

            Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", New Native.Parameter() {Game.LocalPlayer.Character, "ARREST_PLAYER", "M_Y_COP_BLACK", 1, 1, 2})
            civilians(0).Task.ClearAll()
            ' The suspect's weapon is dropped first so that he cannot fire during the surrender.
            civilians(0).DropCurrentWeapon()

            Native.Function.Call("REQUEST_ANIMS", New Native.Parameter() {"cop"})
            Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", New Native.Parameter() {civilians(0), "cop", "armsup_loop", 4.0, True, 0, 0, 0, -1})

            Dim Seq As New TaskSequence
            ' The offsets are relative to the player's facing. He walks to a point 2 in front of
            ' the player, then turns toward a point 10 in front, which leaves him facing the same
            ' way as the player.
            Seq.AddTask.GoTo(Game.LocalPlayer.Character.GetOffsetPosition(New Vector3(0, 2, 0)))
            Seq.AddTask.TurnTo(Game.LocalPlayer.Character.GetOffsetPosition(New Vector3(0, 10, 0)))
            Seq.AddTask.PlayAnimation(New AnimationSet("busted"), "idle_2_hands_up", 7.0F, AnimationFlags.Unknown01)
            ' The upper-body hands-up animation is issued both before and after this 50 ms pause,
            ' which follows the request for the "cop" animation set.
            Game.WaitInCurrentScript(50)

            Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", New Native.Parameter() {civilians(0), "cop", "armsup_loop", 4.0, True, 0, 0, 0, -1})
            Seq.Perform(civilians(0))
            ' The 6-second wait lets the surrender play out before the screen fades to hide the
            ' suspect being removed.
            Game.WaitInCurrentScript(6000)

            Game.FadeScreenOut(3000, True)

            ' The suspect is deleted rather than released, so Finish finds him gone and skips him.
            civilians(0).Delete()
            TextDraw.RemoveText(drawItem0)
            TextDraw.RemoveText(drawItem1)
            Game.FadeScreenIn(3000, False)

            lcpdFunc.musicr()
            lcpdFunc.AddOneToArrestCount()

            DisplayText(eDisplayTextType.Radio, "Suspect apprehended, over.", 5000)
            Finish()
        End Sub

        ''' <summary>
        ''' Each call advances the mission by at most one state. An Off state is turned into
        ''' Started, with fresh lists, in the same call, so a new run begins on the very first tick.
        ''' </summary>
        Public Shared Sub SuicidalTick()
            Try
                If missionState = eMissionState.Off Then
                    ClearAllLists()
                    missionState = eMissionState.Started
                End If

                Select Case missionState
                    Case eMissionState.Off
                        Return
                    Case eMissionState.Started
                        Started()
                    Case eMissionState.WaitingForArrival
                        WaitingForArrival()
                    Case eMissionState.Arrived
                        Arrived()
                    Case eMissionState.GoingTo
                        GoingTo()
                    Case eMissionState.Targetting
                        Targetting()
                End Select
            Catch e As Exception
                ' Exceptions are printed to the game console and swallowed, so the state stays as
                ' it was and the same step runs again on the next tick.
                Game.Console.Print(e.ToString())
            End Try
        End Sub

        Private Shared Sub FailedToSpawn()
            missionState = eMissionState.Finished
            DisplayText(eDisplayTextType.Radio, "Disregard, incident is code 4.", 5000)
            Finish()
        End Sub

        Private Shared Sub BlockEvents(ByVal ped As Ped)
            ' Stops the ped reacting to world events and keeps his current task active, so he
            ' holds his place until the mission gives him new tasks.
            ped.BlockPermanentEvents = True
            ped.Task.ClearAll()
            ped.Task.AlwaysKeepTask = True
        End Sub

        ''' <summary>
        ''' Returns True after finishing the mission and showing a failure message when the ped is
        ''' not alive and well, and returns False otherwise.
        ''' </summary>
        Private Shared Function IsCivilianDead(ByVal ped As Ped) As Boolean
            If (ped.isAliveAndWell = False) Then
                Finish()
                DisplayText(eDisplayTextType.Info, "~r~Mission Failed~n~~w~The person died.", 5000)
                Return True
            End If
            Return False
        End Function

        Private Shared Sub ClearAllLists()

            ' The lists are replaced, not cleared; the peds and blips from an earlier run are
            ' released by Finish, not here.
            civilians = New List(Of Ped) : cops = New List(Of Ped) : civ_blips = New List(Of Blip)
        End Sub

        ''' <summary>
        ''' Releases the suspect and the cops to the game instead of deleting them, and deletes only
        ''' the blips. The lists themselves keep their entries until the next Off tick replaces
        ''' them.
        ''' </summary>
        Private Shared Sub Finish()
            For Each civilian In civilians
                If Exists(civilian) = True Then
                    civilian.NoLongerNeeded()
                End If
            Next
            For Each blip In civ_blips
                If Exists(blip) = True Then
                    blip.Delete()
                End If
            Next
            ' Resetting the score here means the next run starts at 50 again.
            suicideCounter = 50

            If cops.Count = 2 Then
                If Exists(cops(0)) = True Then
                    cops(0).NoLongerNeeded()
                End If
                If Exists(cops(1)) = True Then
                    cops(1).NoLongerNeeded()
                End If
            End If

            missionState = eMissionState.Off
            ' Callouts.missionState is set to Off here too, so both this class and Callouts leave
            ' the mission together.
            Callouts.missionState = Callouts.eMissionState.Off
        End Sub

    End Class
End Namespace
