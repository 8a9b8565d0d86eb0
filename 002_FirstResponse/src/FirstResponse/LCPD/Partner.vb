' Gives the player's police partner orders: fight or arrest the ped the player is targeting,
' rejoin the player's group, or receive a pistol from the player in a short animated handover.
' Each public method reloads the partner from GlobalVars.partner into pa and returns at once if
' that ped does not exist, so none of them fails when there is no partner. The constructor
' registers the instance in ObjectVars.
Imports GTA
Imports GTA.Native

Namespace FirstResponse.LCPD
    Public Class Partner
        Inherits Script

        ''' <summary>
        ''' The player's character as it is now: going on duty changes the model.
        ''' </summary>
        Private ReadOnly Property pc As Ped
            Get
                Return Player.Character
            End Get
        End Property
        Dim pa As Ped
        Dim paa As Ped

        Public Sub New()
            ObjectVars.lcpdpartner = Me
        End Sub

        Public Sub Attackped()
            pa = GlobalVars.partner
            If Not Exists(pa) Then Return
            ' The target must exist and must not be the partner, a ped with a cop model, or the
            ' player, so the partner is never ordered against its own side.
            If Exists(Player.GetTargetedPed) AndAlso Not Player.GetTargetedPed = pa AndAlso Not lcpdFunc.IsCop(Player.GetTargetedPed.Model) AndAlso Not Player.GetTargetedPed = pc Then
                'Target the player's targeted ped
                Native.Function.Call("SET_CHAR_SIGNAL_AFTER_KILL", pa, True)
                Native.Function.Call("SET_CHAR_WILL_ONLY_FIRE_WITH_CLEAR_LOS", pa, True)
                Native.Function.Call("SET_DECISION_MAKER_ATTRIBUTE_TARGET_INJURED_REACTION", pa, 1)
                Native.Function.Call("SET_DECISION_MAKER_ATTRIBUTE_WEAPON_ACCURACY", pa, 45)
                Native.Function.Call("SET_DECISION_MAKER_ATTRIBUTE_TARGET_LOSS_RESPONSE", pa, 1)
                Native.Function.Call("SET_DECISION_MAKER_ATTRIBUTE_TEAMWORK", pa, 2)
                pa.Accuracy = 45
                ' Current tasks are cleared immediately so the fight starts now instead of after
                ' whatever the partner was doing.
                pa.Task.ClearAllImmediately()
                pa.Task.FightAgainst(Player.GetTargetedPed)
            End If
        End Sub
        Public Sub Arrestped()
            pa = GlobalVars.partner
            If Not Exists(pa) Then Return
            If Exists(Player.GetTargetedPed) AndAlso Not Player.GetTargetedPed = pa AndAlso Not lcpdFunc.IsCop(Player.GetTargetedPed.Model) AndAlso Not Player.GetTargetedPed = pc Then
                'Arrest the player's targeted ped
                Native.Function.Call("TASK_CHAR_ARREST_CHAR", pa, Player.GetTargetedPed)
            End If
        End Sub
        Public Sub Regroup()
            pa = GlobalVars.partner
            If Not Exists(pa) Then Return
            pa.Task.ClearAll()
            With Player.Group
                .FormationSpacing = 3
                .Formation = 5
                .FollowStatus = 1
                .AddMember(pa, True)
            End With
            Native.Function.Call("SET_CHAR_SIGNAL_AFTER_KILL", pa, True)
        End Sub
        Public Sub Tossweapon()
            pa = GlobalVars.partner
            If Not Exists(pa) Then Return
            ' Runs only when the partner stands within 5.5 units; farther away the call does
            ' nothing. The exchange waits 900 + 200 + 1000 + 300 = 2400 ms in total, and the
            ' partner is frozen and the player has no control for most of it.
            If pa.Position.DistanceTo(pc.Position) < 5.5 Then
                Native.Function.Call("TASK_TURN_CHAR_TO_FACE_CHAR", pa, pc)
                Native.Function.Call("TASK_TURN_CHAR_TO_FACE_CHAR", pc, pa)
                Wait(900)
                pa.FreezePosition = True
                Player.CanControlCharacter = False
                Player.Character.PreventRagdoll = True
                Native.Function.Call("REQUEST_ANIMS", "throw_grenade")
                Native.Function.Call("SET_CURRENT_CHAR_WEAPON", pc, 7)
                Native.Function.Call("TASK_PLAY_ANIM_NON_INTERRUPTABLE", pc, "grenade_throw_underarm_stand", "throw_grenade", 4.0, False, 0, 0, 0, -1)
                Native.Function.Call("TASK_PLAY_ANIM_NON_INTERRUPTABLE", pa, "box_catch", "misspackie2", 4.0, False, 0, 0, 0, -1)
                Wait(200)
                ' The player holds weapon 7 only for the first 200 ms of the throw animation, then
                ' switches back to 0.
                Native.Function.Call("SET_CURRENT_CHAR_WEAPON", pc, 0)
                Wait(1000)
                ' A pistol prop appears just ahead of and below the partner's origin to show the
                ' caught weapon, and it is deleted 300 ms after the partner equips the real one.
                Dim ob As GTA.Object = World.CreateObject("w_glock", pa.GetOffsetPosition(New Vector3(0.3, 0.5, -1)))
                ob.Collision = True
                pa.Weapons.Glock.Ammo = 250
                Native.Function.Call("SET_CURRENT_CHAR_WEAPON", pa, 7)
                Wait(300)
                ob.Delete()
                pa.FreezePosition = False
                Player.CanControlCharacter = True
                Player.Character.PreventRagdoll = False
            End If
        End Sub
    End Class
End Namespace
