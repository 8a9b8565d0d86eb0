' Lets the on-duty player summon police or NOOSE help. Each request checks the shared on-duty flag
' and has the player's character speak a line chosen by its model. It then hands the spawning and
' the on-screen notice to the shared helper held in ObjectVars.
Imports GTA
Imports System
Imports System.Windows.Forms
Namespace FirstResponse.LCPD
Public Class Backup
Inherits Script
    Private ReadOnly Property pc As Ped 'Refers to the character of the player
        Get
            Return Player.Character
        End Get
    End Property
    Dim units As Int32
    ''' <summary>
    ''' Publishes this instance through ObjectVars so other scripts can reach its request methods;
    ''' the 250 ms interval sets how often the script ticks.
    ''' </summary>
    Sub New()
        ObjectVars.lcpdBackup = Me
        Interval = 250
    End Sub
    Public Sub BackupCall1()
        If GlobalVars.OnDuty = 1 Then
            ' Police models get the radio backup request line, and any other model falls back to a
            ' generic fight shout, so backup spawns whatever the outfit.
            If pc.Model = "M_Y_COP" Or pc.Model = "M_M_FatCop_01" Or pc.Model = "M_Y_COP_TRAFFIC" Or pc.Model = "M_Y_STROOPER" Or pc.Model = "M_Y_Clubfit" Then
                pc.SayAmbientSpeech("REQUEST_BACKUP")
            Else
                pc.SayAmbientSpeech("fight")
            End If
            ObjectVars.lcpdFunc.CreateRandomBackupCops(1)
            ObjectVars.lcpdFunc.DisplayMessage("help", "Police assistance en-route", 2500, True)
        Else
            ObjectVars.lcpdFunc.DisplayMessage("help", "You must be on duty to call for assistance!", 2500, True)
        End If
    End Sub

    Public Sub NooseCall()
        If GlobalVars.OnDuty = 1 Then
            ' Only the fat cop model uses the SWAT request line; the other police models use the
            ' wanted-level-five line instead.
            If pc.Model = "M_M_FatCop_01" Then
                pc.SayAmbientSpeech("REQUEST_SWAT")
            ElseIf pc.Model = "M_Y_COP" Or pc.Model = "M_Y_COP_TRAFFIC" Or pc.Model = "M_Y_Strooper" Or pc.Model = "M_Y_clubfit" Then
                pc.SayAmbientSpeech("WANTED_LEVEL_INC_TO_5")
            Else
                pc.SayAmbientSpeech("fight")
            End If
            ObjectVars.lcpdFunc.CreateNooseBackup(1, Game.LocalPlayer.Character.Position)
            ObjectVars.lcpdFunc.DisplayMessage("help", "NOOSE assistance en-route", 2500, True)
        Else
            ObjectVars.lcpdFunc.DisplayMessage("help", "You must be on duty to request NOOSE assistance", 2500, True)
        End If
    End Sub
    Private Sub Spawnheli()

    End Sub

End Class
End Namespace
