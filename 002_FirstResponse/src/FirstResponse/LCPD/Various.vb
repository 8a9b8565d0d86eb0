' Plays the player's ambient police speech lines and upper-body animations, and toggles hand-held
' coffee cup and radio props. Speech methods pick a line from the situation, such as whether the
' targeted ped is armed or the player is in a vehicle, often with a random choice among lines.
' Coffee and Radio attach or release a prop and set holdingCoffee or holdingRadio. Coffeedrink and
' Radiotalk need that flag set and otherwise show an error, so the toggle must come before the
' matching action. The constructor registers the instance in ObjectVars.
Imports GTA
Imports GTA.Native

Namespace FirstResponse.LCPD
    Public Class Various
        Inherits Script

        Private state3 As State = state.off
        Private ppos As Vector3
        Private ReadOnly Property pc As Ped
            Get
                Return Player.Character
            End Get
        End Property
        Dim amb_coffee As GTA.Object
        Dim amb_juice_bot As GTA.Object
        Dim vb As Vehicle
        Dim p1 As Ped
        Dim sentry As GTA.Object
        Dim check1 As New Checkpoint
        Dim check2 As New Checkpoint
        Dim blip1 As Blip
        Dim blip2 As Blip
        Dim gun1 As GTA.Object
        Dim gun2 As GTA.Object
        Dim holdingCoffee As Boolean = False
        Dim holdingRadio As Boolean = False
        Dim coffeemug As GTA.Object
        Dim radioProp As GTA.Object
        Dim booly As Boolean = False

       
        Sub New()
            ObjectVars.lcpdVarious = Me
            Interval = 600
        End Sub

        Sub Gunspeech()
            If Exists(Player.GetTargetedPed) Then
                Dim p2 As Ped = Player.GetTargetedPed()
                ' The targeted ped is passed to lcpdFunc.Wanted before any line is chosen, whether
                ' or not it is armed.
                lcpdFunc.Wanted(p2)
                If Player.GetTargetedPed.Weapons.CurrentType <> GTA.Weapon.Unarmed Then
                    ' Any result other than 1 falls through to SPOT_WEAPON, so the else branch
                    ' takes every other value.
                    Dim ru As Integer = lcpdFunc.GenerateRandomValue(2, 1)
                    If ru = 1 Then
                        Player.Character.SayAmbientSpeech("SPOT_GUN")
                    Else
                        Player.Character.SayAmbientSpeech("SPOT_WEAPON")
                    End If
                Else
                    ' Three-way pick: 1 and 2 get their own lines and every other value gives
                    ' DRAW_GUN.
                    Dim ru As Integer = lcpdFunc.GenerateRandomValue(3, 1)
                    If ru = 1 Then
                        Player.Character.SayAmbientSpeech("SPOT_CRIME")
                    ElseIf ru = 2 Then
                        Player.Character.SayAmbientSpeech("SURROUNDED")
                    Else
                        Player.Character.SayAmbientSpeech("DRAW_GUN")
                    End If
                End If

            ElseIf Game.isGameKeyPressed(87) Then
                ' Reached with nobody targeted while game key 87 is held; it uses the same
                ' three-way choice as an unarmed target but does not call Wanted.
                Dim ru As Integer = lcpdFunc.GenerateRandomValue(3, 1)
                If ru = 1 Then
                    Player.Character.SayAmbientSpeech("SPOT_CRIME")
                ElseIf ru = 2 Then
                    Player.Character.SayAmbientSpeech("SURROUNDED")
                Else
                    Player.Character.SayAmbientSpeech("DRAW_GUN")
                End If
            End If
        End Sub

        Sub Batonspeech()
            Player.Character.SayAmbientSpeech("DRAW_BATON")
        End Sub

        Sub Coverspeech()
        End Sub

        Sub Chasespeech()
            ' Inside any vehicle the megaphone line plays; on foot the solo chase line plays.
            If Exists(Player.Character.CurrentVehicle) Then
                Player.Character.SayAmbientSpeech("MEGAPHONE_FOOT_PURSUIT")
            Else
                Player.Character.SayAmbientSpeech("CHASE_SOLO")
            End If
        End Sub

        Sub spawnpedtoheadshotplayer()
            ' The shooter is created 6 units in front of the player and given 50 ms to appear; if
            ' it still does not exist, nothing else happens.
            Dim shooter As Ped = World.CreatePed(Player.Character.GetOffsetPosition(New Vector3(0, 6, 0)))
            Wait(50)
            If Exists(shooter) Then
                Dim headPosition As New Vector3
                headPosition = Player.Character.GetBonePosition(Bone.Head)
                shooter.Weapons.Glock.Ammo = 100
                Native.Function.Call("SET_CURRENT_CHAR_WEAPON", shooter, 7)
                ' The heading is the player's heading minus 180, which turns the shooter back
                ' toward the player; for a player heading of 90 the shooter gets -90, the same as
                ' 270.
                shooter.Heading = Player.Character.Heading - 180
                Native.Function.Call("FIRE_PED_WEAPON", shooter, headPosition.X, headPosition.Y, headPosition.Z)
                ' The shooter is deleted straight after the single shot, so only the shot itself
                ' remains.
                shooter.Delete()
            End If
        End Sub

        Sub testptfx()
        End Sub

        Sub Scarespeech()
            ' In a vehicle one of two pull-over lines is chosen at random; on foot the FIGHT line
            ' always plays.
            If Exists(Player.Character.CurrentVehicle) Then
                Dim ru As Integer = lcpdFunc.GenerateRandomValue(2, 1)
                If ru = 1 Then
                    Player.Character.SayAmbientSpeech("PULL_OVER_WARNING")
                Else
                    Player.Character.SayAmbientSpeech("PULL_OVER")
                End If
            Else
                Player.Character.SayAmbientSpeech("FIGHT")
            End If
        End Sub

        Sub Intimidatespeech()
            If Exists(Player.Character.CurrentVehicle) Then
                Player.Character.SayAmbientSpeech("Get_Out_Of_Car_Megaphone")
            Else
                Player.Character.SayAmbientSpeech("INTIMIDATE")
            End If
        End Sub

        Sub Coffee()
            If holdingCoffee = False Then
                ' The cup is created 10 units above the player and then attached to the right hand
                ' at zero offset and rotation, so where it spawns does not show.
                coffeemug = World.CreateObject("amb_coffee", Player.Character.GetOffsetPosition(New Vector3(0, 0, 10)))
                If Exists(coffeemug) Then
                    coffeemug.AttachToPed(pc, Bone.RightHand, New Vector3(0, 0, 0), New Vector3(0, 0, 0))
                    Native.Function.Call("REQUEST_ANIMS", "amb@coffee_hold")
                    Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", pc, "hold_coffee", "amb@coffee_hold", 4.0, True, 0, 0, 0, -1)
                    ' holdingCoffee changes only when the object exists. If creation fails, the next call
                    ' tries again.
                    holdingCoffee = True
                End If
            Else
                ' If the cup no longer exists, the next call takes a new one.
                If Exists(coffeemug) Then
                    coffeemug.Detach()
                    coffeemug.NoLongerNeeded()
                End If
                holdingCoffee = False
            End If
        End Sub

        Sub Coffeedrink()
            ' If the flag is set but the cup has gone, neither the animation nor the error
            ' appears.
            If holdingCoffee = True Then
                If Exists(coffeemug) Then
                    Native.Function.Call("REQUEST_ANIMS", "amb@coffee_idle_m")
                    Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", pc, "drink_a", "amb@coffee_idle_m", 4.0, False, 0, 0, 0, -1)
                End If
            Else
                lcpdFunc.DisplayMessage("error", "You must get a coffee cup first", 3000, True)
            End If
        End Sub

        Sub Radio()
            If holdingRadio = False Then
                radioProp = World.CreateObject("amb_walkietalkie", Player.Character.GetOffsetPosition(New Vector3(0, 0, 10)))
                If Exists(radioProp) Then
                    ' Attached at zero offset like the coffee cup, and holdingRadio follows the same
                    ' rules as holdingCoffee.
                    radioProp.AttachToPed(pc, Bone.RightHand, New Vector3(0, 0, 0), New Vector3(0, 0, 0))
                    holdingRadio = True
                End If
            Else
                If Exists(radioProp) Then
                    radioProp.Detach()
                    radioProp.NoLongerNeeded()
                End If
                holdingRadio = False
            End If
        End Sub

        Sub Radiotalk()
            If holdingRadio = True Then
                If Exists(radioProp) Then
                    Native.Function.Call("REQUEST_ANIMS", "cop_wander_radio")
                    Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", pc, "walk_answer_radio_a", "cop_wander_radio", 4.0, False, 0, 0, 0, -1)
                End If
            Else
                lcpdFunc.DisplayMessage("error", "You need to be holding the radio first", 3000, True)
            End If
        End Sub

        Sub Coprun()
            ' Both branches request the same animation set and differ only in which of the two
            ' pistol partial animations plays.
            Dim nb As Integer = lcpdFunc.GenerateRandomValue(2, 1)
            Native.Function.Call("REQUEST_ANIMS", "gun@cops")
            If nb = 1 Then
                Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", Player.Character, "pistol_partial_a", "gun@cops", 7.0, True, 0, 0, 0, -1)
            Else
                Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", Player.Character, "pistol_partial_b", "gun@cops", 7.0, True, 0, 0, 0, -1)
            End If
        End Sub


        Private Enum State
            Off
            Middle
            Start
            Arrive
            Donuts
            Finish
        End Enum

    End Class
End Namespace
