' Disarms one nearby armed ped with a scripted melee counter. The ped must hold a weapon, must not
' be shooting, must be within 3 units and must be neither getting up nor in a vehicle. When these
' hold, both characters turn to face each other, play paired disarm animations, and the ped drops
' its weapon. The constructor stores the instance in ObjectVars.lcpddisarm so DisarmNearestPed can
' be called from elsewhere. The method runs synchronously through Wait calls, blocking this script
' for about 1.7 seconds.
Imports System
Imports System.Media
Imports System.Windows.Forms
Imports GTA
Imports GTA.Native
Imports FirstResponse
Namespace FirstResponse.LCPD
Public Class Disarm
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
    Private driver As Ped
    Private pdblip As Blip
    Private lastveh As Boolean = False
    Private pccar As Boolean = False
    Private friskcounter As Integer = 0
    Private coparveh As Vehicle
    Dim group As Group = Player.Group

    Public Sub New()
        ObjectVars.lcpddisarm = Me
    End Sub

    Public Sub DisarmNearestPed()
        Try
            Dim p As Ped = lcpdFunc.getclosestped(3.0F)
            If (Exists(p) AndAlso p.Weapons.CurrentType <> Weapon.Unarmed AndAlso Not p.isShooting) Then
                If (p.Position.DistanceTo(Player.Character.Position) < 3.0F AndAlso Not p.isGettingUp AndAlso Not p.isInVehicle()) Then
                    p.Task.ClearAll()
                    ' Clearing both task queues first stops existing tasks from overriding the
                    ' turn and the animations that follow.
                    pc.Task.ClearAll()

                    Native.Function.Call("TASK_TURN_CHAR_TO_FACE_CHAR", New Parameter() {p, pc})
                    Native.Function.Call("TASK_TURN_CHAR_TO_FACE_CHAR", New Parameter() {pc, p})
                    ' Gives the two turn tasks 700 ms to complete before the disarm animation
                    ' starts.
                    Wait(700)

                    ' Freezing the ped, taking away player control and blocking ragdoll on both
                    ' keeps the paired animations aligned; each of these is undone right after the
                    ' drop.
                    p.FreezePosition = True
                    Player.CanControlCharacter = False
                    Player.Character.PreventRagdoll = True
                    p.PreventRagdoll = True
                    Native.Function.Call("REQUEST_ANIMS", New Parameter() {"melee_counters"})
                    Player.Character.Task.PlayAnimation(New AnimationSet("melee_counters"), "disarm_knife_r", 6.0F, AnimationFlags.Unknown01)
                    p.Task.PlayAnimation(New AnimationSet("melee_counters"), "disarmed_knife_r", 6.0F, AnimationFlags.Unknown01)
                    Wait(1000) 'Always time your drop weapon call with animation!
                    p.DropCurrentWeapon()
                    Player.CanControlCharacter = True
                    p.FreezePosition = False
                    Player.Character.PreventRagdoll = False '(v0.9.0.6)
                    p.PreventRagdoll = False '(v0.9.0.6)
                    p.ChangeRelationship(RelationshipGroup.Player, Relationship.Hate)

                End If
            End If
        Catch ex As Exception
            ' Errors are logged under the ARREST tag and the player gets control back. Nothing is
            ' retried.
            Player.CanControlCharacter = True
            ' Restoring control and ragdoll here means a failure partway through the sequence does
            ' not leave the player locked in place.
            Player.Character.PreventRagdoll = False
            lcpdFunc.AppendLog("Error: " + ex.Message + " Source: " + ex.Source + " TargetSite: " + ex.TargetSite.ToString + "StackTrace: " + ex.StackTrace, "ARREST")
        End Try
    End Sub

End Class
End Namespace
