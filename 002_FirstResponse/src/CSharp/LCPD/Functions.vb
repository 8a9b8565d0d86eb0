' Spawns an ambulance crew at the player's position and hands the driver, passenger and vehicle to
' an AdvancedHook medic task, but only while the player is on duty. CallMedicBackup relies on
' CreateEmergencyServicesCarReturnDriver. That function first blocks in RequestModel until both
' models are loaded, then calls the game native with three pointers and reads them back only on
' success. Exists guards each returned handle before it is converted to a wrapper type. Task
' failures are logged under a MEDIC tag, and every on-screen message swallows its own print
' errors.
Imports System.Security.Permissions
Imports GTA
Imports FirstResponse
Imports AdvancedHookManaged
Imports CSharp

Namespace CSharp.LCPD
    Friend Class Functions

        ''' <summary>
        ''' Does nothing unless GlobalVars.OnDuty is exactly 1, so any other value, including 0,
        ''' skips the call silently.
        ''' </summary>
        Public Shared Sub CallMedicBackup()
            If GlobalVars.OnDuty = 1 Then
                Dim pos As GTA.Vector3 = GTA.Game.LocalPlayer.Character.Position
                Dim driver As GTA.Ped = Nothing
                Dim passenger As GTA.Ped = Nothing
                Dim veh As GTA.Vehicle = Nothing
                ' If the native fails, the ByRef outputs stay Nothing, so the Exists checks below
                ' fall through to the unavailable message.
                CreateEmergencyServicesCarReturnDriver("AMBULANCE", "M_Y_PMEDIC", pos, driver, passenger, veh)

                If Exists(driver) AndAlso Exists(passenger) AndAlso Exists(veh) Then
                    Dim medic As APed = TypeConverter.ConvertToAPed(driver)
                    Dim medic2 As APed = TypeConverter.ConvertToAPed(passenger)
                    Dim medicCar As AVehicle = TypeConverter.ConvertToAVehicle(veh)

                    Try
                        ' If the task throws, the error is logged and the method exits early, so
                        ' the en-route message is only shown after the task call succeeds.
                        medic.TaskMedicTreatInjuredPed(medic2, medicCar)
                    Catch t As Exception
                        Dim functions As FirstResponse.LCPD.Functions = New FirstResponse.LCPD.Functions()
                        functions.AppendLog("Error calling medic backup:" & t.Message, "MEDIC")

                        Try
                            ' Print errors are caught and dropped so a display failure cannot
                            ' escape from the backup request.
                            AGame.PrintText("Medical assistance unavailable at this time")
                        Catch ex As Exception
                        End Try
                        Exit Sub
                    End Try

                    Try
                        AGame.PrintText("Medical assistance en-route")
                    Catch ex As Exception
                    End Try
                Else
                    Try
                        AGame.PrintText("Medical assistance unavailable at this time")
                    Catch ex As Exception
                    End Try
                End If
            End If
        End Sub

        ''' <summary>
        ''' Blocks the calling script, yielding one frame at a time through WaitInCurrentScript(0),
        ''' until the model reports loaded; there is no timeout, so a name that never loads keeps
        ''' the loop waiting.
        ''' </summary>
        Public Shared Sub RequestModel(name As String)
            Dim [mod] As GTA.Model = New GTA.Model(name)
            GTA.Native.Function.Call("REQUEST_MODEL", [mod].Hash)

            While Not HasModelLoaded(name)
                GTA.Game.WaitInCurrentScript(0)
            End While
        End Sub

        ''' <summary>
        ''' Only queries the load state of the model's hash and never requests it, so it can return
        ''' False indefinitely unless RequestModel was called.
        ''' </summary>
        Public Shared Function HasModelLoaded(name As String) As Boolean
            Dim [mod] As GTA.Model = New GTA.Model(name)
            Return GTA.Native.Function.Call(Of Boolean)("HAS_MODEL_LOADED", [mod].Hash)
        End Function

        ''' <summary>
        ''' Both models are loaded before the native call, and each load blocks until it is
        ''' complete.
        ''' </summary>
        Public Shared Function CreateEmergencyServicesCarReturnDriver(name As String, pedName As String, pos As GTA.Vector3, ByRef driver As GTA.Ped, ByRef passenger As GTA.Ped, ByRef vehicle As GTA.Vehicle) As Boolean
            RequestModel(name)
            RequestModel(pedName)

            ' The pointer types match the handles expected back; the vehicle pointer ptr3 goes
            ' first in the native's arguments, followed by ptr1 for the driver and ptr2 for the
            ' passenger.
            Dim ptr1 As GTA.Native.Pointer = GetType(GTA.Ped)
            Dim ptr2 As GTA.Native.Pointer = GetType(GTA.Ped)
            Dim ptr3 As GTA.Native.Pointer = GetType(GTA.Vehicle)

            Dim response As Boolean = GTA.Native.Function.Call(Of Boolean)("CREATE_EMERGENCY_SERVICES_CAR_RETURN_DRIVER", New GTA.Model(name).Hash, pos.X, pos.Y, pos.Z, ptr3, ptr1, ptr2)
            GTA.Game.Console.Print("Response: " & response.ToString())

            ' The outputs are written only when the native reports success; otherwise the caller's
            ' references keep whatever they held before.
            If response Then
                'Get the pointer once the native call has finished
                driver = CType(CType(ptr1, GTA.Native.Parameter).Value, GTA.Ped)
                passenger = CType(CType(ptr2, GTA.Native.Parameter).Value, GTA.Ped)
                vehicle = CType(CType(ptr3, GTA.Native.Parameter).Value, GTA.Vehicle)
            End If

            Return response
        End Function

        ''' <summary>
        ''' Returns True only for a non-null object whose Exists() is True, and checks for null
        ''' before any member is accessed.
        ''' </summary>
        Public Shared Function Exists(obj As GTA.base.[Object]) As Boolean
            If obj IsNot Nothing Then

                If obj.Exists() Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        End Function

    End Class
End Namespace
