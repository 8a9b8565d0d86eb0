' Runs a multi-stage frisk of a nearby civilian. FriskPed picks a candidate and starts the
' sequence. FriskPhase, called from the Tick handler every 500 ms, then advances the shared
' FriskState through the Frisk1 to Frisk8 stages, using FriskP1 as the subject. Each stage is a
' separate If checked in order, so a stage that sets the next state lets that next stage run in
' the same tick. Random rolls decide whether the subject flees, fights or submits, and whether the
' search finds a weapon, stolen cards or nothing; each ending path sets FriskState to Off.
Imports System
Imports System.Media
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports GTA
Imports GTA.Native
Imports FirstResponse

Namespace FirstResponse.LCPD
Public Class Frisk
    Inherits Script

    Dim cop As New AnimationSet("cop")
    Dim night As New AnimationSet("amb@nightclub_ext")
    Private ReadOnly Property pc As Ped
        Get
            Return Player.Character
        End Get
    End Property
    Dim ap As Ped
    Dim shooting As Boolean = False
    Dim gun As Boolean = False
    Dim myc As Integer = 0
    Dim checkp As New Checkpoint
    Dim copset As New AnimationSet("cop")
    Private counter2 As Integer = 0

    ''' <summary>
    ''' Registers the instance in ObjectVars.lcpdFrisk for outside callers and sets the tick
    ''' interval to 500 ms, which paces every timed stage of FriskPhase.
    ''' </summary>
    Sub New()
        ObjectVars.lcpdFrisk = Me
        interval = 500
    End Sub

    ''' <summary>
    ''' Picks the first ped within 2.75 units that passes the checks below, stores it in FriskP1 and
    ''' sets Frisk1; FriskPhase carries the frisk on from the next tick.
    ''' </summary>
    Public Sub FriskPed()
        If OnDuty = 1 Then
            If Not Exists(pc.CurrentVehicle) Then
                Dim nearby_People As Ped() = World.GetPeds(pc.Position, 2.75F)
                For Each Ped As Ped In nearby_People
                    If Exists(Ped) AndAlso Ped <> Player.Character Then
                        If Ped.isAliveAndWell AndAlso Not Ped.isOnFire AndAlso Not Ped.isInGroup AndAlso Not Ped.isSwimming Then
                            If Not lcpdFunc.IsCop(Ped.Model) Then
                                ' A combative ped only shows the message, and the loop goes on to
                                ' the next ped, so several such peds can each show it before a
                                ' calm one is chosen.
                                If Not Ped.isInCombat AndAlso Not Ped.isInMeleeCombat AndAlso Not Ped.isShooting AndAlso Not Ped.isInVehicle AndAlso Not Ped.isGettingIntoAVehicle Then
                                    FriskP1 = Ped
                                    FriskState = AllStates.Frisk1
                                    Exit For
                                Else
                                    lcpdFunc.DisplayMessage("info", "You can't frisk combative subjects!", 2000, True)
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                lcpdFunc.DisplayMessage("error", "You cannot frisk someone whilst in a vehicle!", 2000, True)
            End If
        Else
            lcpdFunc.DisplayMessage("error", "You must be on duty to search someone.", 2000, True)
        End If
    End Sub

    Private Sub FriskPhase()
        If FriskState = AllStates.Frisk1 AndAlso Exists(FriskP1) Then
            ' In Frisk1 nothing happens until Y is held; until then the prompt is printed on each
            ' tick.
            If Game.isKeyPressed(Keys.Y) Then

                Dim spot As Integer = lcpdFunc.GenerateRandomValue(1, 0)

                If spot = 0 Then
                    Player.Character.SayAmbientSpeech("SPOT_SUSPECT")
                Else
                    Player.Character.SayAmbientSpeech("SPOT_CRIME")
                End If

                ' An armed subject rolls GenerateRandomValue(3, 1): 1 starts a foot pursuit, 2
                ' arms them and starts a fight-then-flee sequence, and any other value goes on to
                ' the hands-up stage Frisk3. An unarmed subject rolls GenerateRandomValue(5, 1)
                ' instead, where only 1 flees.
                If HasCharGotWeapons(FriskP1) Then
                    Dim odds As Integer = lcpdFunc.GenerateRandomValue(3, 1)
                    If odds = 1 Then
                        lcpdFunc.InitiateFootPursuit(FriskP1)
                        FriskP1.RelationshipGroup = RelationshipGroup.Criminal
                        FriskP1.ChangeRelationship(RelationshipGroup.Cop, Relationship.Dislike)
                        FriskP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Dislike)
                        FriskState = AllStates.Off
                    ElseIf odds = 2 Then
                        FriskP1.RelationshipGroup = RelationshipGroup.Criminal
                        FriskP1.ChangeRelationship(RelationshipGroup.Cop, Relationship.Dislike)
                        FriskP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Dislike)

                        Dim weapon As Integer = lcpdFunc.GenerateRandomValue(2, 1)
                        ' Hardcore picks between an Uzi and a Desert Eagle by the second roll,
                        ' otherwise a Glock is given; the SwapWeapon call below repeats the same
                        ' choice so the subject draws the gun just given.
                        If (Hardcore = True) Then
                            If weapon = 1 Then
                                FriskP1.Weapons.Uzi.Ammo = 100
                            Else
                                FriskP1.Weapons.DesertEagle.Ammo = 100
                            End If
                        Else
                            FriskP1.Weapons.Glock.Ammo = 100
                        End If
                        ' The sequence runs in order on the subject: draw the weapon, fight the
                        ' player for up to 15000 ms, then flee.
                        Dim ts As New TaskSequence
                        ts.AddTask.SwapWeapon(If(Hardcore, If(weapon = 1, GTA.Weapon.SMG_Uzi, GTA.Weapon.Handgun_DesertEagle), GTA.Weapon.Handgun_Glock))
                        ts.AddTask.FightAgainst(Player.Character, 15000)
                        ts.AddTask.FleeFromChar(Player.Character)
                        ts.Perform(FriskP1)

                        lcpdFunc.Wanted(FriskP1)

                        FriskState = AllStates.Off
                    Else
                        FriskState = AllStates.Frisk3
                    End If
                Else
                    Dim odds As Integer = lcpdFunc.GenerateRandomValue(5, 1)
                    If odds = 1 Then
                        lcpdFunc.InitiateFootPursuit(FriskP1)
                        FriskP1.RelationshipGroup = RelationshipGroup.Criminal
                        FriskP1.ChangeRelationship(RelationshipGroup.Cop, Relationship.Dislike)
                        FriskP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Dislike)
                        FriskState = AllStates.Off
                    Else
                        FriskState = AllStates.Frisk3
                    End If
                End If
            Else
                Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Press ~y~Y~w~ to order the suspect to stop.", 2500, 1)
            End If
        End If

        ' Runs on every tick while in Frisk3, clearing and re-setting the subject's tasks each
        ' time, and prompts with gender-matched pronouns until Sprint is pressed.
        If FriskState = AllStates.Frisk3 AndAlso Exists(FriskP1) Then
            FriskP1.Task.ClearAll()
            FriskP1.Task.Wait(-1)
            FriskP1.Task.AlwaysKeepTask = True
            FriskP1.Task.ClearAll()

            Dim objPronoun As String
            Dim possPronoun As String
            If FriskP1.Gender = Gender.Female Then
                objPronoun = "her"
                possPronoun = "her"
            Else
                objPronoun = "him"
                possPronoun = "his"
            End If

            If Game.isGameKeyPressed(GameKey.Sprint) Then
                pc.SayAmbientSpeech("PLACE_HANDS_ON_HEAD")
                checkp.Visible = False
                FriskP1.BlockPermanentEvents = True
                FriskP1.FreezePosition = True
                FriskP1.BlockGestures = True
                FriskP1.Task.ClearAll()
                FriskP1.Task.ClearAll()
                FriskP1.Task.ClearAll()
                FriskState = AllStates.Frisk4
            Else
                lcpdFunc.DisplayMessage("info", "Press SPRINT to order " + objPronoun + " to put " + possPronoun + " hands up.", 1000, False)
            End If
        End If

        ' Frisk4 asks the subject to play the hands-up search pose. While isPlaying reports the
        ' pose as not playing, it retries with other flags and starts the player's cop_search
        ' animation, staying in Frisk4. Once the pose is seen playing, counter2 is reset and
        ' Frisk5 begins in this same tick.
        If FriskState = AllStates.Frisk4 AndAlso Exists(FriskP1) Then
            Native.Function.Call("REQUEST_ANIMS", New Parameter() {"cop"})
            Native.Function.Call("TASK_PLAY_ANIM_WITH_ADVANCED_FLAGS", New Parameter() {FriskP1, "armsup_2_searched_pose", "cop", 1.0F, False, 0, 0, 0, -1})
            If Not FriskP1.Animation.isPlaying(New AnimationSet("cop"), "armsup_2_searched_pose") Then
                Native.Function.Call("TASK_PLAY_ANIM_WITH_ADVANCED_FLAGS", New Parameter() {FriskP1, "armsup_2_searched_pose", "cop", 1.0F, False, 1, 1, 1, -1})
                pc.Task.PlayAnimation(New AnimationSet("cop"), "cop_search", 1.0F, AnimationFlags.Unknown01)
                FriskState = AllStates.Frisk4
            Else
                counter2 = 0
                FriskState = AllStates.Frisk5
            End If
        End If

        If FriskState = AllStates.Frisk5 Then
            ' counter2 counts ticks in Frisk5. The tick that entered Frisk5 raises it to 1, and
            ' the result is decided when it reaches 16, which is about 16 ticks or 8 seconds later
            ' at the 500 ms interval.
            If counter2 > 15 Then
                counter2 = 0
                FriskP1.FreezePosition = False

                ' A weapon found now leads to Frisk6. Otherwise, GenerateRandomValue(4, 1)
                ' returning 1 leads to stolen bank cards (Frisk7), and any other value leads to
                ' nothing found (Frisk8). Exit Sub skips the counter increment below.
                If HasCharGotWeapons(FriskP1) Then
                    pc.CancelAmbientSpeech()
                    pc.SayAmbientSpeech("FOUND_WEAPON_ON_PED")
                    FriskState = AllStates.Frisk6
                    Exit Sub
                Else
                    Randomize()
                    Dim rand As Integer = lcpdFunc.GenerateRandomValue(4, 1)
                    If rand = 1 Then
                        pc.CancelAmbientSpeech()
                        pc.SayAmbientSpeech("FOUND_STOLEN_BANK_CARDS")
                        FriskState = AllStates.Frisk7
                    Else
                        pc.CancelAmbientSpeech()
                        pc.SayAmbientSpeech("FOUND_NOTHING")
                        FriskState = AllStates.Frisk8
                    End If
                End If
            End If
            counter2 += 1
        End If
        If FriskState = AllStates.Frisk6 Then

            Dim a As Integer
            ' Rnd() is in [0, 1), so Int(Rnd() * 2 + 1) is 1 or 2 with even odds: 2 starts a foot
            ' pursuit, and 1 leaves the subject waiting to be arrested.
            a = Int(Rnd() * 2 + 1)

            If a = 2 Then
                lcpdFunc.InitiateFootPursuit(FriskP1)
                FriskState = AllStates.Off
            Else

                lcpdFunc.DisplayMessage("info", "You can arrest the suspect by pressing ALT + H", 2000, True)
                FriskP1.Task.Wait(-1)
                FriskState = AllStates.Off
            End If
        End If
        If FriskState = AllStates.Frisk7 Then

            Dim a As Integer
            ' Int(Rnd() * 4 + 1) gives 1 to 4, so the subject submits only on 3, one time in four,
            ' and otherwise flees as a criminal who dislikes cops and the player.
            a = Int(Rnd() * 4 + 1)

            If a = 3 Then
                lcpdFunc.DisplayMessage("info", "You can arrest the suspect by pressing ALT + H", 2000, True)
                FriskP1.Task.Wait(-1)
                FriskState = AllStates.Off
            Else
                FriskP1.Task.ClearAll()
                FriskP1.Task.FleeFromChar(pc)
                FriskP1.Task.AlwaysKeepTask = True
                FriskP1.RelationshipGroup = RelationshipGroup.Criminal
                FriskP1.ChangeRelationship(RelationshipGroup.Cop, Relationship.Dislike)
                FriskP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Dislike)
                FriskState = AllStates.Off
            End If
        End If
        If FriskState = AllStates.Frisk8 Then
            ' Nothing was found, so the subject is released to wander as a civilian who respects
            ' cops and the player.
            FriskP1.Task.ClearAll()
            FriskP1.Task.WanderAround()
            FriskP1.Task.AlwaysKeepTask = True
            FriskP1.PreventRagdoll = False
            FriskP1.RelationshipGroup = RelationshipGroup.Civillian_Male
            FriskP1.ChangeRelationship(RelationshipGroup.Cop, Relationship.Respect)
            FriskP1.ChangeRelationship(RelationshipGroup.Player, Relationship.Respect)
            FriskState = AllStates.Off
        End If
    End Sub

    'Shit i needed to make frisk work..
    Private Function HasCharGotWeapons(ByVal ped As Ped)
        ' Returns True when either native reports a weapon; both natives are evaluated because Or
        ' does not short-circuit. For a ped that no longer exists it returns Nothing, which reads
        ' as False in the Boolean tests that call it.
        If Exists(ped) Then
            If Native.Function.Call(Of Boolean)("HAS_CHAR_GOT_WEAPON", New Parameter() {ped, 1}) Or Native.Function.Call(Of Boolean)("IS_CHAR_ARMED", New Parameter() {ped}) Then
                Return True
            Else
                Return False
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Advances the frisk on each tick, every 500 ms as set in the constructor.
    ''' </summary>
    Private Sub Tick_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Tick
        FriskPhase()
    End Sub
End Class
End Namespace
