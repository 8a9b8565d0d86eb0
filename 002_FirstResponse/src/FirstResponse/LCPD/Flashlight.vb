Imports GTA
Imports System.Drawing

Namespace FirstResponse.LCPD
    Public Class Flashlight
        Inherits Script

        Private pc As Player
        Private light As New Light
        Private light2 As New Light

        Public Sub New()
            ' An interval of 1 makes the tick run as often as the host allows, so the lights keep
            ' following the character.
            Interval = 1
        End Sub

        Public Sub ToggleLight()
            ' Toggling is ignored while in a vehicle, and the flag stays unchanged.
            If Exists(Player.Character.CurrentVehicle) = False Then
                GlobalVars.flashlon = Not GlobalVars.flashlon
                If GlobalVars.flashlon Then
                    ObjectVars.lcpdFunc.DisplayMessage("info", "Weapon flashlight switched on.", 2000, True)
                Else
                    ObjectVars.lcpdFunc.DisplayMessage("info", "Weapon flashlight switched off.", 2000, True)
                    light.Disable()
                    light2.Disable()
                    GlobalVars.flashlon = False
                End If
            End If
        End Sub

        Private Sub LightScript_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick
            ' Set here, not in New: CSharp.Example creates another Flashlight, which never ticks.
            ObjectVars.lcpdflash = Me
            If GlobalVars.flashlon Then
                If (Player.Character.Weapons.CurrentType = Weapon.Handgun_Glock) Or (Player.Character.Weapons.CurrentType = Weapon.Handgun_DesertEagle) Or (Player.Character.Weapons.CurrentType = Weapon.Episodic_7) Then
                    light.Position = Player.Character.GetBonePosition(Bone.RightHand)
                    light.Color = Color.WhiteSmoke
                    light.Range = 3.0F
                    light.Intensity = 20.0F


                    light.Enabled = True
                    If Game.isGameKeyPressed(GameKey.Aim) Then
                        ' Offset (0, 2, 1) is in the character's own frame: two units forward and
                        ' one up.
                        light2.Position = Player.Character.GetOffsetPosition(New Vector3(0, 2, 1))
                        light2.Color = Color.WhiteSmoke
                        light2.Range = 3.5F
                        light2.Intensity = 15.0F


                        light2.Enabled = True

                    Else
                        ' Releasing aim hides only this second light; the hand light stays on.
                        light2.Disable()
                    End If

                Else
                    light.Disable()
                    ObjectVars.lcpdFunc.DisplayMessage("info", "The flashlight attachment only works with handguns", 2000, False)
                    ' Clearing the flag stops this message repeating; the next tick's else branch
                    ' then disables light2 if it was still on.
                    GlobalVars.flashlon = False
                End If

            Else
                If light.Enabled Then
                    light.Disable()
                End If
                If light2.Enabled Then
                    light2.Disable()
                End If
            End If
        End Sub
    End Class
End Namespace
