' Gives the player a way to recover from a stuck state: the screen is faded back in, control and
' movement are given back, tasks are cleared, any attached board is released and health is reset,
' followed by two console hints shown two seconds apart.
Imports GTA
Imports FirstResponse.LCPD.Globals

Namespace FirstResponse.LCPD
    Public Class Debug
        Inherits Script
        Public Sub New()
            ' Stores the instance in ObjectVars.lcpddebug so that other code can reach debugs
            ' through that shared field.
            ObjectVars.lcpddebug = Me
        End Sub
        Public Sub debugs()
            Game.FadeScreenIn(2000, False)
            Player.Character.FreezePosition = False
            Player.CanControlCharacter = True
            Player.Character.Animation.Play(New AnimationSet("amb@security_idles_d"), "idle_play_with_belt", 7.0F, AnimationFlags.Unknown01)
            Player.Character.Task.ClearAll()
            ' board is released only while it still exists in the world.
            If Exists(board) Then
                board.Detach()
                board.NoLongerNeeded()
            End If
            Player.Character.Health = 100
            lcpdFunc.DisplayMessage("info", "Debug completed, if any scripts have crashed you need to reload them", 2000, True)
            ' Pauses this script for the same 2000 ms that the first message is shown, so the
            ' second message only appears after the first has had its time on screen.
            Wait(2000)
            lcpdFunc.DisplayMessage("info", "To reload scripts open the console - PRESS ( ' ) and type reloadscripts", 2000, True)
        End Sub
    End Class
End Namespace
