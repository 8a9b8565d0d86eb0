' Drives the last vehicle's siren according to a light mode that ToggleMode cycles, and counts the
' player's deaths toward the officers-down total. The constructor stores this script in
' ObjectVars.EmergencyLights, so other code can reach it to call ToggleMode. Each tick first
' checks for a new death and then acts on lightmode: mode 1 pulses the siren with a counter, mode
' 2 flips it each tick, mode 3 holds it on, and mode 0 does nothing. ToggleMode steps through 0,
' 1, 2, 3 and back to 0, and it zeroes the counter so that mode 1's pulse starts from the
' beginning.
Imports System.Windows.Forms
Imports GTA

Namespace FirstResponse.Main
Public Class EmergencyLights
    Inherits Script
    ''' <summary>
    ''' Tick count for mode 1's siren pulse. Modes 2 and 3 and ToggleMode reset it to 0.
    ''' </summary>
    Dim counter As Integer = 0
    Dim counter2 As Integer = 0
    Dim counter3 As Integer = 0
    Dim pc As GTA.Player
    Dim object1 As GTA.Object
    Dim object2 As GTA.Object
    Dim bool1 As Boolean = False
    ''' <summary>
    ''' Latch that counts each death once. It is set on the first tick with health below 1 and
    ''' cleared only after health is back at 1 or more.
    ''' </summary>
    Dim isPlayerDead As Boolean = False
    Dim bluetop As New Light
    Dim bluetop2 As New Light
    Dim bluetop3 As New Light
    Dim bluetop4 As New Light
    Dim bluetop5 As New Light
    Dim bluetop6 As New Light
    Dim redtop As New Light
    Dim redtop2 As New Light
    Dim redtop3 As New Light
    Dim redtop4 As New Light
    Dim redtop5 As New Light
    Dim redtop6 As New Light
    Dim yellowtop1 As New Light
    Dim yellowtop2 As New Light
    Dim yellowtop3 As New Light
    Dim yellowtop4 As New Light
    Dim yellowtop5 As New Light
    Dim frontright As New Light
    Dim frontleft As New Light

    Dim grillright As New Light
    Dim grillleft As New Light

    Dim backright As New Light
    Dim backleft As New Light

    Public Sub New()
        ObjectVars.EmergencyLights = Me
        ' Interval is in milliseconds, so mode 1's pulse timing follows from this value of 10 ms
        ' per tick.
        Interval = 10
    End Sub

    Private Sub LightScript_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Tick
        ' Both the health test and the latch are needed, or every tick while dead would add
        ' another officer down.
        If (Player.Character.Health < 1) And (Me.isPlayerDead = False) Then
            Me.isPlayerDead = True
            ObjectVars.lcpdFunc.AddOneToOfficersDownCount()
        ElseIf (Player.Character.Health >= 1) And (Me.isPlayerDead = True) Then
            Me.isPlayerDead = False
        End If

        ' The counter is raised before the checks, so from a reset it reads 1, 2, 3. The siren is
        ' switched off at 4, on at 8 and off at 12, where the counter wraps to 0. At 10 ms per
        ' tick that cycle takes about 120 ms.
        If lightmode = 1 Then
            ' Without a last vehicle nothing runs, so the counter holds its value until a vehicle
            ' exists.
            If Exists(Player.LastVehicle) Then

                counter = counter + 1

                If Player.Character.isInVehicle Then
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", Player.Character, "PULL_OVER", "M_Y_COP_BLACK", 1, 1, 2)
                    Player.Character.CancelAmbientSpeech()
                End If
                If counter = 0 Then

                    Native.Function.Call("SWITCH_CAR_SIREN", Player.LastVehicle, True)


                End If
                If counter = 4 Then

                    Native.Function.Call("SWITCH_CAR_SIREN", Player.LastVehicle, False)

                End If
                If counter = 8 Then


                    Native.Function.Call("SWITCH_CAR_SIREN", Player.LastVehicle, True)

                End If
                If counter = 12 Then

                    Native.Function.Call("SWITCH_CAR_SIREN", Player.LastVehicle, False)

                    counter = 0
                End If
                If Player.Character.isInVehicle Then
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", Player.Character, "PULL_OVER", "M_Y_COP_BLACK", 1, 1, 2)
                    Player.Character.CancelAmbientSpeech()
                End If
            End If
        End If
        ' Reads the current siren state and writes its opposite, so the siren flips on every tick.
        If lightmode = 2 Then
            If Exists(Player.LastVehicle) Then
                counter = 0
                Dim bOn = Native.Function.Call(Of Boolean)("IS_CAR_SIREN_ON", Player.LastVehicle)
                If bOn = True Then
                    Native.Function.Call("SWITCH_CAR_SIREN", Player.LastVehicle, False)
                Else
                    Native.Function.Call("SWITCH_CAR_SIREN", Player.LastVehicle, True)
                End If
            End If
        End If
        ' Switches the siren on every tick, so it stays on for as long as mode 3 lasts.
        If lightmode = 3 Then
            If Exists(Player.LastVehicle) Then
                If Player.Character.isInVehicle Then
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", Player.Character, "PULL_OVER", "M_Y_COP_BLACK", 1, 1, 2)
                    Player.Character.CancelAmbientSpeech()
                End If
                Native.Function.Call("SWITCH_CAR_SIREN", Player.LastVehicle, True)
                If Player.Character.isInVehicle Then
                    Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", Player.Character, "PULL_OVER", "M_Y_COP_BLACK", 1, 1, 2)
                    Player.Character.CancelAmbientSpeech()
                End If
                counter = 0
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any value other than 0, 1 or 2 goes to the last branch and sets the mode back to 0. Every
    ''' branch shows a 2000 ms message and zeroes counter.
    ''' </summary>
    Public Sub ToggleMode()
        If lightmode = 0 Then
            ObjectVars.lcpdFunc.DisplayMessage("info", "Emergency Lighting Mode 1 ~n~~y~ACTIVATED", 2000, False)
            counter = 0
            lightmode = 1
        ElseIf lightmode = 1 Then
            ObjectVars.lcpdFunc.DisplayMessage("info", "Emergency Lighting Mode 2 ~n~~y~ACTIVATED", 2000, False)
            counter = 0
            lightmode = 2
        ElseIf lightmode = 2 Then
            ObjectVars.lcpdFunc.DisplayMessage("info", "Emergency Lighting Mode 3 ~n~~y~ACTIVATED", 2000, False)
            counter = 0
            lightmode = 3
        Else
            ObjectVars.lcpdFunc.DisplayMessage("info", "Emergency Lighting ~n~~y~DEACTIVATED", 2000, False)
            counter = 0
            lightmode = 0
        End If
    End Sub

End Class
End Namespace
