' Switches the player on or off police duty and, on every tick, keeps an on-duty player clear of
' police attention. Going on duty saves the current model, skin and a nearby position into
' Action_Duty, calls lcpdFunc.getNextPD with the player's position and then moves the player to
' Action_Duty.nextPD1 with control taken away for model browsing. Going off duty restores what was
' saved. The tick handler reads Action_Duty.bnopolice, which the off-duty branch clears.
Imports GTA
Imports System.Windows.Forms
Imports FirstResponse

Namespace FirstResponse.LCPD
    Public Class Start
        Inherits Script

        Public states As Integer = 0
        ''' <summary>
        ''' Makes the shout play once per jacking: it is set on the first tick a jack is seen and
        ''' cleared on the first tick without one.
        ''' </summary>
        Private hasaskedtoleavevehicle As Boolean = False

        Public Sub New()
            ObjectVars.lcpdStart = Me
        End Sub

        Public Sub GoOnDuty()
            ' Any value other than 0 takes the off-duty branch, which resets it to 0.
            If GlobalVars.OnDuty = 0 Then

                Game.Console.Print("// LCPD FIRST RESPONSE")
                Game.Console.Print("// V" & GlobalVars.LCPDVersion & " (December 2010)")
                Game.Console.Print("// Developed by Example Studios")
                Game.Console.Print("// Script contributions by the Example Studios Team, Alex Doe and Sam Roe")
                Game.Console.Print("// © Copyright 2010-2011, Example Studios")
                Game.Console.Print("---------------------------------------------------------------------")
                Game.Console.Print("// Using Luxart Emergency Lighting System: " & GlobalVars.ELSInstalled)
                Game.Console.Print("// Using Hardcore Mode: " & GlobalVars.Hardcore)

                lcpdFunc.DisplayMessage("help", "Welcome to LCPDFR - Follow the on-screen instructions to get started.", 2000, False)

                Native.Function.Call("CLEAR_ALL_CHAR_PROPS", Player.Character)
                Wait(100)
                Action_Duty.savedmodel = Player.Character.Model
                Action_Duty.SavedSkin = Player.Character.Skin
                ' The saved position is a point about 1 unit from the player rather than the exact
                ' spot.
                Action_Duty.savepos = World.GetPositionAround(Player.Character.Position, 1)
                lcpdFunc.getNextPD(Player.Character.Position)
                Player.Character.Position = Action_Duty.nextPD1
                Native.Function.Call("SET_CAMERA_CONTROLS_DISABLED_WITH_PLAYER_CONTROLS", 0)
                Player.CanControlCharacter = False
                Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "Use the left & right arrow keys to browse models.", 5000, 1)
                Action_Duty.skin = True
                Action_Duty.copModelChosen = False
                Action_Duty.copCarChosen = False

            Else

                ' The model is applied before the skin template because changing the model
                ' replaces the character whose skin is then set; both are skipped unless a valid
                ' model and a skin were saved.
                If Action_Duty.savedmodel.isValid AndAlso Action_Duty.SavedSkin IsNot Nothing Then
                    Player.Model = Action_Duty.savedmodel
                    Player.Character.Skin.Template = Action_Duty.SavedSkin
                End If
                GlobalVars.OnDuty = 0
                If Exists(Action_Duty.pcopcar) Then Action_Duty.pcopcar.Delete()
                Action_Duty.bnopolice = False
                lcpdFunc.DisplayMessage("help", "You're no longer on duty as a police officer.", 2000, False)

            End If
        End Sub

        Private Sub NCClear(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick
            If Action_Duty.bnopolice Then
                ' While bnopolice is set, these are reapplied every tick, so any wanted level the
                ' game raises is wiped on the next tick and the player stays in the Cop
                ' relationship group.
                If Player.WantedLevel >= 1 Then Player.WantedLevel = 0
                Player.Character.RelationshipGroup = RelationshipGroup.Cop
                Game.WantedMultiplier = 0
            End If
            If Native.Function.Call(Of Boolean)("IS_PED_JACKING", Player.Character) Then
                If hasaskedtoleavevehicle = False Then
                    Player.Character.SayAmbientSpeech("GET_OUT_OF_CAR_SHOUT")
                    hasaskedtoleavevehicle = True
                End If
            Else
                If hasaskedtoleavevehicle = True Then hasaskedtoleavevehicle = False
            End If
        End Sub


    End Class

End Namespace
