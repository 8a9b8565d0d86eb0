' Lets the player restock from the trunk of a nearby police car. When the player is on foot behind
' one, the character lowers the weapon, opens the boot and plays a search animation. It then gains
' shotgun and pistol ammo plus full armour, and closes the boot. Blocking Wait calls keep the door
' movements in step with the animations, and any exception goes to the shared log.
Imports GTA
Imports GTA.Native


Namespace FirstResponse.LCPD
Public Class Carboot
    Inherits GTA.Script
    Private cop As New AnimationSet("cop")
    Private night As New AnimationSet("amb@nightclub_ext")
    Private ReadOnly Property pc As Ped
        Get
            Return Player.Character
        End Get
    End Property
    Private ap As Ped
    Private shooting As Boolean = False
    

    Private gun As Boolean = False
    Private myc As Integer = 0
    Private checkp As New Checkpoint
    Private copset As New AnimationSet("cop")
    Private counter2 As Integer = 0
    Private driver As Ped
    Private pdblip As Blip
    Private lastveh As Boolean = False
    Private pccar As Boolean = False
    Private friskcounter As Integer = 0
    Private coparveh As Vehicle
    Private group As Group = Player.Group
    ''' <summary>
    ''' Registers this instance in ObjectVars so other scripts can trigger the restock, and runs the
    ''' script every 500 ms.
    ''' </summary>
    Public Sub New()
        ObjectVars.lcpdboot = Me
        Interval = 500
    End Sub
    Public Sub RestockFromTrunk()
        Try
            ' Only the closest vehicle within 5 units is considered, and sitting in any vehicle
            ' skips the whole restock.
            Dim copcar As Vehicle = World.GetClosestVehicle(pc.Position, 5)
            If Exists(copcar) AndAlso Not Exists(Player.Character.CurrentVehicle) Then
                If ObjectVars.lcpdFunc.isCopCar(copcar.Model) Then
                    ' The spot 3.5 units behind the car's origin, along its own axes, marks the
                    ' trunk, and the player must stand within 2.5 units of it.
                    If Player.Character.Position.DistanceTo(copcar.GetOffsetPosition(New Vector3(0, -3.5, 0))) < 2.5 Then
                        Native.Function.Call("SET_CURRENT_CHAR_WEAPON", pc, 0)
                        Player.Character.Task.PlayAnimation(New GTA.AnimationSet("amb@bridgecops"), "open_boot", 5, AnimationFlags.Unknown01)
                        Wait(800)
                        copcar.Door(VehicleDoor.Trunk).Open()
                        ' Matching the car's heading turns the player, who stands behind the car,
                        ' to face the open trunk for the search animation.
                        Player.Character.Heading = copcar.Heading
                        Player.Character.Task.PlayAnimation(cop, "copm_searchboot", 5, AnimationFlags.Unknown05)
                        Wait(5000)
                        ' Ammo is added rather than set, so repeated restocks stack, while armour
                        ' is simply set to full.
                        Player.Character.Weapons.BasicShotgun.Ammo += 12
                        Player.Character.Weapons.Glock.Ammo += 17
                        Player.Character.Armor = 100
                        Native.Function.Call("SET_CURRENT_CHAR_WEAPON", pc, 10)
                        Player.Character.Task.PlayAnimation(New GTA.AnimationSet("misscopbootsearch"), "close_boot", 5, AnimationFlags.Unknown01)
                        Wait(400)
                        copcar.Door(VehicleDoor.Trunk).Close()
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures are logged under a trunk tag with message, source, target site and stack
            ' trace.
            ObjectVars.lcpdFunc.AppendLog("Error: " & ex.Message & " Source: " & ex.Source & " TargetSite: " & ex.TargetSite.ToString & "StackTrace: " & ex.StackTrace, "CAR TRUNK")
        End Try
    End Sub

End Class
End Namespace
