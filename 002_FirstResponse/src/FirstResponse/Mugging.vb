' Runs a mugging callout as a per-tick state machine driven by MuggingTick. A thief holds a
' civilian at gunpoint, and once the player is close, a random roll combined with
' GlobalVars.Hardcore decides whether he fights or runs. A chase ends in a timed arrest sequence,
' and a fight ends when the thief goes down. Every handler after Started checks the victim through
' IsCivilianDead, so the victim's death fails the callout at any stage. The criminals, civilians
' and crim_blips lists each hold one entry, read at index 0 by all handlers. Finish releases them
' and sets missionState to Off here and in Callouts.
Namespace FirstResponse
Public Class Mugging

    Private Enum eMissionState
        Off
        Started
        WaitingForArrival
        Arrived
        Fleeing
        Arresting
        Fighting
        Finished
    End Enum
    ''' <summary>
    ''' Stays at Off between runs; when MuggingTick sees Off, it clears the lists and spawns a new
    ''' thief and victim.
    ''' </summary>
    Private Shared missionState As eMissionState = eMissionState.Off

    ''' <summary>
    ''' Tick counter for Arresting, used the same way as in DrugDeal: events at 1, 15 and 30, then
    ''' reset to 0.
    ''' </summary>
    Private Shared arrestTicks As Integer

    ''' <summary>
    ''' Each list holds a single entry, so Started must add both peds before any later handler
    ''' indexes them.
    ''' </summary>
    Private Shared criminals As New List(Of GTA.Ped)
    Private Shared civilians As New List(Of GTA.Ped)
    Private Shared crim_blips As New List(Of GTA.Blip)


    ''' <summary>
    ''' Spawns the thief, then a victim two units along the thief's local Y axis; if either ped
    ''' fails to exist, FailedToSpawn ends the callout. In Hardcore mode the thief gets a Desert
    ''' Eagle and Accuracy 100, otherwise a Glock. The thief's blip draws a route, and the state
    ''' moves to WaitingForArrival.
    ''' </summary>
    Private Shared Sub Started()

        Dim spawnCoord As GTA.Vector3
        Dim heading As Double

        ' A return value of 0 counts as success; the fallback is pavement near a random position
        ' about 80 units from the player.
        If GlobalVars.spawnCoordsLoadSuccess AndAlso ObjectVars.lcpdFunc.getSpawnCoordWithinDistance(GTA.Game.LocalPlayer.Character.Position, 50, 200, spawnCoord, heading) = 0 Then
        Else
            ObjectVars.lcpdFunc.AppendLog("[MUGGING] Unable to load coords!", "CALLOUTS")
            spawnCoord = GTA.World.GetNextPositionOnPavement(GTA.Game.LocalPlayer.Character.Position.Around(80))
        End If

        Dim criminal As GTA.Ped = GTA.World.CreatePed(New GTA.Model("M_Y_THIEF"), spawnCoord, GTA.RelationshipGroup.Special)

        If Callouts.Exists(criminal) = False Then
            ObjectVars.lcpdFunc.AppendLog("[MUGGING] Unable to spawn criminal at" + spawnCoord.ToString, "CALLOUTS")
            ' FailedToSpawn calls Finish, so the state is Off before this Return.
            FailedToSpawn()
            Return
        Else
            criminals.Add(criminal)
        End If

        Dim civilian As GTA.Ped = GTA.World.CreatePed(criminal.GetOffsetPosition(New GTA.Vector3(0, 2, 0)), GTA.RelationshipGroup.Special)

        If Callouts.Exists(civilian) = False Then
            ObjectVars.lcpdFunc.AppendLog("[MUGGING] Unable to spawn civilian at" + spawnCoord.ToString, "CALLOUTS")
            FailedToSpawn()
            Return
        Else
            civilians.Add(civilian)
        End If

        ' BlockEvents(civilian) below clears tasks, which also clears this TurnTo.
        civilian.Task.TurnTo(criminal)
        If GlobalVars.Hardcore = True Then
            criminal.Weapons.DesertEagle.Ammo = 100
            criminal.Accuracy = 100
        Else
            criminal.Weapons.Glock.Ammo = 100
        End If
        BlockEvents(criminal)
        BlockEvents(civilian)

        Dim crim_blip As GTA.Blip = GTA.Blip.AddBlip(criminal)
        With crim_blip
            .Friendly = False
            .ShowOnlyWhenNear = False
            .RouteActive = True
        End With
        crim_blips.Add(crim_blip)
        missionState = eMissionState.WaitingForArrival
    End Sub

    ''' <summary>
    ''' Fails the callout if either ped is down. If the player has hurt the thief, the victim is set
    ''' to 1 health and the thief is tasked to shoot at him for 5000 ms. Within 120 units, the
    ''' victim raises his hands, the thief aims at him through the native task, and the state
    ''' becomes Arrived.
    ''' </summary>
    Private Shared Sub WaitingForArrival()
        If IsCriminalDead(criminals(0)) Then Return
        If IsCivilianDead(civilians(0)) Then Return

        If criminals(0).HasBeenDamagedBy(GTA.Game.LocalPlayer.Character) Then
            civilians(0).Health = 1
            criminals(0).Task.ShootAt(civilians(0), GTA.ShootMode.Burst, 5000)
        End If

        If GTA.Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) < 120 Then
            civilians(0).Task.HandsUp(999999)
            GTA.Native.Function.Call("TASK_AIM_GUN_AT_CHAR", New GTA.Native.Parameter() _
                    {criminals(0), civilians(0), 999999})

            missionState = eMissionState.Arrived
        Else
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Get to the ~r~crime scene", 2000)
        End If
    End Sub


    ''' <summary>
    ''' Inside 20 units, one roll from Callouts.GetRandomValue(0, 100) picks the outcome, with the
    ''' branches swapped by Hardcore: below 76 the thief fights in Hardcore but flees in normal
    ''' mode, and 76 or more does the reverse. For example, 50 gives Fighting in Hardcore and
    ''' Fleeing otherwise, while 90 gives Fleeing in Hardcore and Fighting otherwise.
    ''' </summary>
    Private Shared Sub Arrived()
        If IsCriminalDead(criminals(0)) Then Return
        If IsCivilianDead(civilians(0)) Then Return

        If criminals(0).HasBeenDamagedBy(GTA.Game.LocalPlayer.Character) Then
            ' Clearing the last damage entity makes this branch fire once per hit by the player,
            ' not on every later call.
            GTA.Native.Function.Call("CLEAR_CHAR_LAST_DAMAGE_ENTITY", New GTA.Native.Parameter() _
                        {criminals(0)})
            civilians(0).Health = 1
            criminals(0).Task.ShootAt(civilians(0), GTA.ShootMode.Burst, 3000)
        End If

        If GTA.Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) < 20 Then

            Dim random As Integer = Callouts.GetRandomValue(0, 100)

            '//Hardcore mode
            If GlobalVars.Hardcore = True Then
                If random < 76 Then
                    criminals(0).Task.ClearAll()
                    criminals(0).Enemy = True
                    criminals(0).RelationshipGroup = GTA.RelationshipGroup.Criminal
                    criminals(0).WillUseCarsInCombat = False
                    criminals(0).Task.FightAgainst(GTA.Game.LocalPlayer.Character)
                    civilians(0).Task.ClearAll()
                    civilians(0).Task.FleeFromChar(criminals(0), True)
                    GTA.Native.Function.Call("TASK_COWER", New GTA.Native.Parameter() _
                            {civilians(0)})

                    Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Take down the ~r~suspect ~w~!", 5000)
                    missionState = eMissionState.Fighting
                Else
                    criminals(0).Task.ClearAll()
                    criminals(0).Enemy = True
                    criminals(0).Task.FleeFromChar(GTA.Game.LocalPlayer.Character, True)
                    civilians(0).Task.ClearAll()
                    civilians(0).Task.FleeFromChar(criminals(0), True)
                    GTA.Native.Function.Call("TASK_COWER", New GTA.Native.Parameter() _
                            {civilians(0)})
                    ' Only the flee branches make the victim call for help and mark the thief
                    ' drunk through SET_PED_IS_DRUNK.
                    civilians(0).SayAmbientSpeech("MUGGED_HELP")
                    GTA.Native.Function.Call("SET_PED_IS_DRUNK", New GTA.Native.Parameter() _
                            {criminals(0), True})
                    missionState = eMissionState.Fleeing
                End If
            Else

                '//Normal mode
                If random < 76 Then
                    criminals(0).Task.ClearAll()
                    criminals(0).Enemy = True
                    criminals(0).Task.FleeFromChar(GTA.Game.LocalPlayer.Character, True)
                    civilians(0).Task.ClearAll()
                    civilians(0).Task.FleeFromChar(criminals(0), True)
                    GTA.Native.Function.Call("TASK_COWER", New GTA.Native.Parameter() _
                            {civilians(0)})
                    civilians(0).SayAmbientSpeech("MUGGED_HELP")
                    GTA.Native.Function.Call("SET_PED_IS_DRUNK", New GTA.Native.Parameter() _
                            {criminals(0), True})
                    missionState = eMissionState.Fleeing

                Else
                    criminals(0).Task.ClearAll()
                    criminals(0).Enemy = True
                    criminals(0).RelationshipGroup = GTA.RelationshipGroup.Criminal
                    criminals(0).WillUseCarsInCombat = False
                    criminals(0).Task.FightAgainst(GTA.Game.LocalPlayer.Character)
                    civilians(0).Task.ClearAll()
                    civilians(0).Task.FleeFromChar(criminals(0), True)
                    GTA.Native.Function.Call("TASK_COWER", New GTA.Native.Parameter() _
                            {civilians(0)})

                    Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Take down the ~r~suspect ~w~!", 5000)
                    missionState = eMissionState.Fighting
                End If
            End If

        Else
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Get to the ~r~crime scene", 2000)
        End If
    End Sub


    ''' <summary>
    ''' Starts the arrest when the player is within 5 units and GetTargetedPed is the thief. Beyond
    ''' 45 units with the thief off screen, he escapes: he is deleted, the victim is released and
    ''' Finish runs with no reward. Distances in between, or far away while still on screen, only
    ''' repeat the chase prompt.
    ''' </summary>
    Private Shared Sub Fleeing()

        If IsCriminalDead(criminals(0)) Then Return
        If IsCivilianDead(civilians(0)) Then Return

        If GTA.Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) < 5 Then
            If GTA.Game.LocalPlayer.GetTargetedPed = criminals(0) Then
                missionState = eMissionState.Arresting
            Else
                Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Aim your weapon at the ~r~perp~w~ to make him surrender", 2000)
            End If
        ElseIf GTA.Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) > 45 AndAlso criminals(0).isOnScreen = False Then
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "The ~r~suspect ~w~escaped!", 5000)
            criminals(0).Delete()
            civilians(0).NoLongerNeeded()
            Finish()
        Else
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Chase down the ~r~suspect!", 2000)
        End If
    End Sub

    ''' <summary>
    ''' Checks the victim on each call, so his death fails the callout even mid-arrest. On call 30
    ''' the thief is deleted before Finish, which only releases peds that Callouts.Exists reports.
    ''' </summary>
    Private Shared Sub Arresting()

        If IsCriminalDead(criminals(0)) Then Return
        If IsCivilianDead(civilians(0)) Then Return

        arrestTicks += 1
        If arrestTicks = 1 Then
            GTA.Game.LocalPlayer.Character.SayAmbientSpeech("ARREST_PLAYER")
            GTA.Game.LocalPlayer.Character.Task.ShootAt(criminals(0), GTA.ShootMode.Stupid, 15000)
            criminals(0).DropCurrentWeapon()
            criminals(0).Task.ClearAll()
            criminals(0).RelationshipGroup = GTA.RelationshipGroup.Special
            criminals(0).NoLongerNeeded()
            criminals(0).Task.HandsUp(2000)
            criminals(0).SayAmbientSpeech("ARRESTED")
        End If
        If arrestTicks = 15 Then
            criminals(0).Task.ClearAll()
            criminals(0).Task.PlayAnimation(New GTA.AnimationSet("busted"), "idle_2_hands_up", 7.0F, GTA.AnimationFlags.Loop)
            GTA.Game.LocalPlayer.Character.SayAmbientSpeech("ARREST_PED")
        End If
        If arrestTicks = 30 Then

            GTA.Game.FadeScreenOut(3000, True)

            ' The thief is deleted while the screen fades out, before Finish releases the victim
            ' and the blip.
            criminals(0).Delete()

            Finish()
            GTA.Game.LocalPlayer.Character.Task.ClearAll()
            GTA.Game.FadeScreenIn(3000, False)

            ObjectVars.lcpdFunc.musicr()
            ObjectVars.lcpdFunc.AddOneToArrestCount()
            GTA.Game.LocalPlayer.Money += 400
            arrestTicks = 0
            Callouts.DisplayText(Callouts.eDisplayTextType.Radio, "Be advised, suspect in custody.", 5000)
        End If
    End Sub

    ''' <summary>
    ''' The thief going down is the win here, so only the victim goes through IsCivilianDead. When
    ''' the thief is no longer alive and well, Finish runs, followed by the police report, a reward
    ''' of 400 and a radio message. While he is still up, the call does nothing.
    ''' </summary>
    Private Shared Sub Fighting()

        If IsCivilianDead(civilians(0)) Then Return

        If criminals(0).isAliveAndWell = False Then
            Finish()
            GTA.Native.Function.Call("TRIGGER_POLICE_REPORT", New GTA.Native.Parameter() _
                            {"SCRIPTED_REPORTS_VIGILANTE_TARGET_KILLED"})
            ObjectVars.lcpdFunc.musicr()
            GTA.Game.LocalPlayer.Money += 400
            Callouts.DisplayText(Callouts.eDisplayTextType.Radio, "Suspect taken down.", 3000)
        End If
    End Sub

    ''' <summary>
    ''' Entry point that drives the callout; each call runs at most one handler. From Off, it resets
    ''' the lists and arrestTicks, moves to Started and runs it in the same call. Exceptions go to
    ''' the game console and leave missionState as it was, so the same handler runs again on the
    ''' next call.
    ''' </summary>
    Public Shared Sub MuggingTick()
        Try
            If missionState = eMissionState.Off Then
                ClearAllLists()
                arrestTicks = 0
                missionState = eMissionState.Started
            End If
            Select Case missionState
                Case eMissionState.Started
                    Started()
                Case eMissionState.WaitingForArrival
                    WaitingForArrival()
                Case eMissionState.Arrived
                    Arrived()
                Case eMissionState.Fleeing
                    Fleeing()
                Case eMissionState.Arresting
                    Arresting()
                Case eMissionState.Fighting
                    Fighting()

            End Select
        Catch ex As Exception
            GTA.Game.Console.Print(ex.ToString)
        End Try
    End Sub

#Region "Methods"

    ''' <summary>
    ''' Ends the callout through Finish, then sends the radio disregard message.
    ''' </summary>
    Private Shared Sub FailedToSpawn()
        Finish()
        ObjectVars.lcpdFunc.DisplayMessage("radio", "Disregard, incident is code 4.", 5000, False)
    End Sub


    ''' <summary>
    ''' Blocks ambient reactions and keeps later scripted tasks; ClearAll in between leaves the ped
    ''' with no task.
    ''' </summary>
    Private Shared Sub BlockEvents(ByVal ped As GTA.Ped)
        ped.BlockPermanentEvents = True
        ped.Task.ClearAll()
        ped.Task.AlwaysKeepTask = True
    End Sub

    ''' <summary>
    ''' Runs Finish and the failure text before returning True, so the caller returns at once.
    ''' </summary>
    Private Shared Function IsCriminalDead(ByVal ped As GTA.Ped) As Boolean
        If ped.isAliveAndWell = False Then
            Finish()
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "~r~Mission Failed~n~~w~The suspect died.", 5000)
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Same as IsCriminalDead but for the victim, with its own failure text; Finish has run by the
    ''' time True comes back.
    ''' </summary>
    Private Shared Function IsCivilianDead(ByVal ped As GTA.Ped) As Boolean
        If ped.isAliveAndWell = False Then
            Finish()
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "~r~Mission Failed~n~~w~The victim died.", 5000)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' New lists replace the old ones without touching their peds; Finish releases them.
    ''' </summary>
    Private Shared Sub ClearAllLists()
        criminals = New List(Of GTA.Ped)
        civilians = New List(Of GTA.Ped)
        crim_blips = New List(Of GTA.Blip)
    End Sub

    ''' <summary>
    ''' Frees all peds, blips and states the mission is finished.
    ''' </summary>
    Private Shared Sub Finish()
        For Each criminal In criminals
            If Callouts.Exists(criminal) Then
                criminal.NoLongerNeeded()
            End If
        Next
        For Each civilian In civilians
            If Callouts.Exists(civilian) Then
                ' ClearAll before NoLongerNeeded drops the hands-up, flee or cower task, so the
                ' released victim is not left running it.
                civilian.Task.ClearAll()
                civilian.NoLongerNeeded()
            End If
        Next
        For Each crim_blip In crim_blips
            If Callouts.Exists(crim_blip) Then
                crim_blip.Delete()
            End If
        Next
        ' Setting the local state to Off makes the next MuggingTick call start over with fresh
        ' lists.
        missionState = eMissionState.Off
        Callouts.missionState = Callouts.eMissionState.Off

    End Sub

#End Region

End Class
End Namespace
