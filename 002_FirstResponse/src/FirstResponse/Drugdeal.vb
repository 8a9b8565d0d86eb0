' Runs a drug deal callout as a per-tick state machine. DrugDealTick is called repeatedly,
' dispatches on the shared missionState to one handler, and each handler advances the state when
' its condition is met. Started spawns two armed dealers with blips, and the arrival steps wait
' for the player to come within 150 and then 15 units. Arrived then rolls a random number to pick
' one of three outcomes: both fight, one flees while the other fights, or one surrenders while the
' other flees. Every handler indexes the criminals and crim_blips lists as 0 and 1, so Started
' must fill both first. Finish releases everything and sets the state back to Off, both here and
' in Callouts.
Namespace FirstResponse
Public Class DrugDeal
    Private Enum eMissionState
        Off
        Started
        WaitingForArrival
        Arrived
        BothFight
        FleeFight
        SurrenderFlee
        Arresting
        Finished
    End Enum
    ''' <summary>
    ''' Stays at Off between runs; when DrugDealTick sees Off, it resets the lists and spawns a new
    ''' pair.
    ''' </summary>
    Private Shared missionState As eMissionState = eMissionState.Off

    ''' <summary>
    ''' Counts DrugDealTick calls spent in the Arresting state; Arresting acts on the values 1, 15
    ''' and 30, then resets it to 0.
    ''' </summary>
    Private Shared arrestTicks As Integer

    ''' <summary>
    ''' Index 0 is the dealer who flees in the FleeFight and SurrenderFlee outcomes and is the one
    ''' arrested; index 1 is the one who fights or surrenders.
    ''' </summary>
    Private Shared criminals As New List(Of GTA.Ped)
    ''' <summary>
    ''' Kept parallel to criminals: crim_blips(i) marks criminals(i), which lets handlers delete the
    ''' right blip when a dealer goes down.
    ''' </summary>
    Private Shared crim_blips As New List(Of GTA.Blip)

    ''' <summary>
    ''' Picks a spawn point, creates both dealers, arms and blips them, then advances to
    ''' WaitingForArrival; a dealer that does not exist aborts the callout through FailedToSpawn.
    ''' </summary>
    Private Shared Sub Started()

        Dim spawnCoord As GTA.Vector3
        Dim heading As Double

        ' A return value of 0 counts as success, with spawnCoord and heading filled by reference;
        ' otherwise a pavement point near a random position about 100 units away is used, and
        ' heading keeps its default of 0.
        If GlobalVars.spawnCoordsLoadSuccess AndAlso ObjectVars.lcpdFunc.getSpawnCoordWithinDistance(GTA.Game.LocalPlayer.Character.Position, 50, 200, spawnCoord, heading) = 0 Then
        Else
            ObjectVars.lcpdFunc.AppendLog("[DRUGDEAL] Unable to load coords!", "CALLOUTS")
            spawnCoord = GTA.World.GetNextPositionOnPavement(GTA.Game.LocalPlayer.Character.Position.Around(100))
        End If

        '//Spawn 2 drug dealers
        Dim criminal As GTA.Ped = GTA.World.CreatePed(New GTA.Model("M_Y_DRUG_01"), spawnCoord, GTA.RelationshipGroup.Special)
        ' The second dealer stands two units along the first dealer's local Y axis; if the first
        ' ped was not created, both use spawnCoord.
        Dim criminal2 As GTA.Ped = GTA.World.CreatePed(New GTA.Model("M_Y_DRUG_01"), If(Callouts.Exists(criminal), criminal.GetOffsetPosition(New GTA.Vector3(0, 2, 0)), spawnCoord), GTA.RelationshipGroup.Special)
        criminals.Add(criminal)
        criminals.Add(criminal2)


        '//Criminal Cycle:  Set heading Give weapon
        For Each crim As GTA.Ped In criminals
            If Callouts.Exists(crim) Then
                crim.Heading = heading
                crim.Weapons.Glock.Ammo = 100
            Else
                ' FailedToSpawn calls Finish, so missionState is already Off when Return leaves
                ' Started.
                FailedToSpawn()
                ObjectVars.lcpdFunc.AppendLog("Error in mission set-up. Mission: drugsdeal.  Reason: criminal or criminal2 didnt exist.  Spawncoord: " + spawnCoord.ToString, "CALLOUTS")
                Return
            End If
        Next
        'end Cylce

        '//Make them face towards each other
        criminals(1).Task.TurnTo(criminals(0))
        criminals(0).Task.TurnTo(criminals(1))


        'Block Events and add blip
        For Each crim As GTA.Ped In criminals
            ' BlockEvents clears tasks, which also clears the TurnTo tasks given above;
            ' WaitingForArrival issues them again.
            BlockEvents(crim)
            Dim crim_blip As GTA.Blip = GTA.Blip.AddBlip(crim)
            With crim_blip
                .Friendly = False
                .ShowOnlyWhenNear = False
                .RouteActive = False
            End With
            crim_blips.Add(crim_blip)
        Next
        ' Overrides the loop's settings for the second dealer only, so the route points at
        ' criminals(1) and only that blip is hidden when the player is far away.
        crim_blips(1).ShowOnlyWhenNear = True
        crim_blips(1).RouteActive = True
        'End Block Events

        missionState = eMissionState.WaitingForArrival
    End Sub

    ''' <summary>
    ''' Fails the mission if either dealer is no longer alive and well. Once the player is within
    ''' 150 units, it sets both dealers looping the argue animation and moves to Arrived.
    ''' </summary>
    Private Shared Sub WaitingForArrival()
        If IsCriminalDead(criminals(0)) Then Return
        If IsCriminalDead(criminals(1)) Then Return

        If GTA.Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) < 150 Then
            '//Secondary make sure they face each other
            criminals(1).Task.TurnTo(criminals(0))
            criminals(0).Task.TurnTo(criminals(1))

            For Each criminal In criminals  '//Make a loop so that it works no matter how many criminals are present
                criminal.Task.ClearAll()
                ' The isPlaying check stops the animation from restarting when it is already
                ' running.
                If criminal.Animation.isPlaying(New GTA.AnimationSet("argue"), "street_argue_f_b") = False Then
                    criminal.Task.PlayAnimation(New GTA.AnimationSet("argue"), "street_argue_f_b", 7.0F, GTA.AnimationFlags.Loop)
                End If
            Next

            missionState = eMissionState.Arrived
        Else
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Get to the ~r~crime scene", 2000)
        End If

    End Sub

    ''' <summary>
    ''' Under 15 units, one roll from Callouts.GetRandomValue(1, 100) picks the outcome: below 46
    ''' gives BothFight, 46 to 89 gives FleeFight, and anything else gives SurrenderFlee. For
    ''' example, 45 makes both dealers attack, 60 makes criminals(0) run while criminals(1) attacks,
    ''' and 95 makes criminals(1) raise his hands while criminals(0) runs.
    ''' </summary>
    Private Shared Sub Arrived()
        If IsCriminalDead(criminals(0)) Then Return
        If IsCriminalDead(criminals(1)) Then Return

        If GTA.Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) < 15 Then
            Dim random = Callouts.GetRandomValue(1, 100)
            If random < 46 Then
                For Each criminal In criminals
                    criminal.Enemy = True
                    criminal.RelationshipGroup = GTA.RelationshipGroup.Criminal
                    criminal.Task.ClearAll()
                    criminal.Task.FightAgainst(GTA.Game.LocalPlayer.Character)
                    criminal.WillUseCarsInCombat = False
                Next
                Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Take down the ~r~suspects!", 5000)
                missionState = eMissionState.BothFight
            ElseIf random < 90 Then
                For Each criminal In criminals
                    criminal.Task.ClearAll()
                    criminal.Enemy = True
                Next
                criminals(0).Task.FleeFromChar(GTA.Game.LocalPlayer.Character)
                crim_blips(0).Color = 14
                criminals(1).RelationshipGroup = GTA.RelationshipGroup.Criminal
                criminals(1).WillUseCarsInCombat = False
                criminals(1).Task.FightAgainst(GTA.Game.LocalPlayer.Character)
                Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Take down the ~r~attacker ~w~ and arrest the ~y~fleeing suspect!", 5000)
                missionState = eMissionState.FleeFight

            Else
                criminals(1).Task.ClearAll()
                ' The surrendering dealer holds his hands up for 999999 ms and loses his blip,
                ' leaving criminals(0) as the only marked target.
                criminals(1).Task.HandsUp(999999)
                crim_blips(1).Delete()
                criminals(0).Task.ClearAll()
                criminals(0).Enemy = True
                criminals(0).Task.FleeFromChar(GTA.Game.LocalPlayer.Character)
                crim_blips(0).Color = 14
                Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Arrest the ~y~fleeing suspect!", 5000)
                missionState = eMissionState.SurrenderFlee
            End If
        Else
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Get to the ~r~crime scene", 2000)
        End If
    End Sub

    ''' <summary>
    ''' Killing the dealers is the goal here, so IsCriminalDead is not used. When both are down,
    ''' Finish runs and the player is paid 400. When only one is down, that dealer's blip is
    ''' deleted, and this repeats on each call until the other one falls too.
    ''' </summary>
    Private Shared Sub BothFight()

        If criminals(0).isAliveAndWell = True AndAlso criminals(1).isAliveAndWell = True Then
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Take down the ~r~suspects ~w~!", 5000)
        ElseIf criminals(0).isAliveAndWell = False AndAlso criminals(1).isAliveAndWell = False Then
            ' Finish runs before the reward, so the state is already Off even if a later step
            ' throws inside DrugDealTick's Try.
            Finish()
            ObjectVars.lcpdFunc.musicr()
            GTA.Game.LocalPlayer.Money += 400
            GTA.Native.Function.Call("TRIGGER_POLICE_REPORT", New GTA.Native.Parameter() _
                    {"SCRIPTED_REPORTS_VIGILANTE_TARGET_KILLED"})
            Callouts.DisplayText(Callouts.eDisplayTextType.Radio, "Suspects taken down, over.", 5000)
        ElseIf criminals(0).isAliveAndWell = False Then
            crim_blips(0).Delete()
        ElseIf criminals(1).isAliveAndWell = False Then
            crim_blips(1).Delete()
        End If

    End Sub

    ''' <summary>
    ''' Fails the mission if criminals(0), the fleeing dealer, dies. Once criminals(1), the
    ''' attacker, is no longer alive, his blip goes and the state drops to SurrenderFlee to finish
    ''' the chase.
    ''' </summary>
    Private Shared Sub FleeFight()

        If IsCriminalDead(criminals(0)) Then
            ' IsCriminalDead has already run Finish and shown the failure text; this adds only the
            ' police report before returning.
            GTA.Native.Function.Call("TRIGGER_POLICE_REPORT", New GTA.Native.Parameter() _
                            {"SCRIPTED_REPORTS_VIGILANTE_TARGET_KILLED"})
            Return
        End If

        If criminals(1).isAlive = False Then
            crim_blips(1).Delete()
            missionState = eMissionState.SurrenderFlee
        Else
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Take down the ~r~attacker ~w~ and arrest the ~y~fleeing suspect~w~!", 5000)
        End If


    End Sub

    ''' <summary>
    ''' Starts the arrest when the player is within 5 units and targeting criminals(0). Beyond 90
    ''' units with the dealer off screen, he escapes and Finish ends the callout with no reward. Any
    ''' other case, such as 60 units or 120 units while still on screen, only repeats the chase
    ''' prompt.
    ''' </summary>
    Private Shared Sub SurrenderFlee()
        If IsCriminalDead(criminals(0)) Then
            GTA.Native.Function.Call("TRIGGER_POLICE_REPORT", New GTA.Native.Parameter() _
                            {"SCRIPTED_REPORTS_VIGILANTE_TARGET_KILLED"})
            Return
        End If

        If GTA.Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) < 5 Then
            If GTA.Game.LocalPlayer.isTargetting(criminals(0)) = True Then
                missionState = eMissionState.Arresting
            Else
                Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Aim your weapon at the ~y~perp~w~ to make him surrender", 2000)
            End If
        ElseIf GTA.Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) > 90 AndAlso criminals(0).isOnScreen = False Then
            Finish()
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "The ~y~suspect ~w~escaped!", 2000)
        Else
            Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Chase down the ~y~suspect!", 2000)
        End If
    End Sub

    ''' <summary>
    ''' Runs as a scripted sequence over several calls. On call 1 the dealer drops his weapon and
    ''' raises his hands; on call 15 he plays the busted loop. On call 30 the screen fades, the ped
    ''' is deleted, Finish runs, the player is paid and AddOneToArrestCount is called. The delay
    ''' between steps depends on how often DrugDealTick is called.
    ''' </summary>
    Private Shared Sub Arresting()
        If IsCriminalDead(criminals(0)) Then Return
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
            criminals(0).Delete()

            ' Finish runs after Delete and releases only the peds and blips that Callouts.Exists
            ' reports.
            Finish()

            GTA.Game.LocalPlayer.Character.Task.ClearAll()
            GTA.Game.FadeScreenIn(3000, False)

            ObjectVars.lcpdFunc.musicr()
            ObjectVars.lcpdFunc.AddOneToArrestCount()
            GTA.Game.LocalPlayer.Money += 400
            ' Reset here as well as in DrugDealTick's Off branch, so a new run always starts
            ' counting from 1.
            arrestTicks = 0
            Callouts.DisplayText(Callouts.eDisplayTextType.Radio, "Be advised, suspect in custody.", 5000)
        End If

    End Sub

    ''' <summary>
    ''' Entry point that drives the callout; each call runs at most one state handler. From Off, it
    ''' first resets the lists and arrestTicks and moves to Started, which runs in the same call.
    ''' Exceptions are printed to the game console and swallowed, so a failing handler leaves
    ''' missionState unchanged and runs again on the next call.
    ''' </summary>
    Public Shared Sub DrugDealTick()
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
                Case eMissionState.BothFight
                    BothFight()
                Case eMissionState.FleeFight
                    FleeFight()
                Case eMissionState.SurrenderFlee
                    SurrenderFlee()
                Case eMissionState.Arresting
                    Arresting()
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
    ''' BlockPermanentEvents stops the ped from reacting to ambient events, and AlwaysKeepTask keeps
    ''' the scripted tasks it is given later; ClearAll in between leaves it with no task.
    ''' </summary>
    Private Shared Sub BlockEvents(ByVal ped As GTA.Ped)
        ped.BlockPermanentEvents = True
        ped.Task.ClearAll()
        ped.Task.AlwaysKeepTask = True
    End Sub

    ''' <summary>
    ''' Fails the whole callout as a side effect: Finish and the failure text run before True is
    ''' returned, so every caller returns at once.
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
    ''' New lists replace the old ones without touching their peds; Finish is the place where peds
    ''' and blips are released.
    ''' </summary>
    Private Shared Sub ClearAllLists()
        criminals = New List(Of GTA.Ped)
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
        For Each crim_blip In crim_blips
            If Callouts.Exists(crim_blip) Then
                crim_blip.Delete()
            End If
        Next
        ' Setting the local state to Off makes the next DrugDealTick start over at ClearAllLists.
        missionState = eMissionState.Off
        Callouts.missionState = Callouts.eMissionState.Off
    End Sub

#End Region

End Class
End Namespace
