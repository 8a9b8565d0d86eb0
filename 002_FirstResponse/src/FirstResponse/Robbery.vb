' Runs a two-stage robbery callout as a state machine driven by repeated calls to RobberyTick. The
' first tick spawns a getaway car and two armed suspects seated in it, each with a red route blip.
' Later ticks wait until the player is within 40 units of the first suspect, then spawn backup,
' remove the blips and hand the car to lcpdChase. The shared lists hold every spawned entity so
' Finish can release them if setup fails.
Imports GTA

Namespace FirstResponse
	Public Class Robbery
		Private Enum eMissionState
			Off
			Started
			WaitingForArrival
			Finished
		End Enum

		''' <summary>
		''' Shared across ticks; filled by Started and recreated empty by ClearAllLists when a new
		''' callout begins.
		''' </summary>
		Private Shared criminals As New List(Of Ped)
		Private Shared vehicles As New List(Of Vehicle)
		Private Shared crim_blips As New List(Of Blip)

		Private Shared missionState As eMissionState = eMissionState.Off

		Private Shared Sub Started()
			Dim vehModel As Model = "merit"

			' The vehicle is created and checked before any suspect, because each suspect is
			' warped into vehicles(0).
			Dim suspectVehicle As Vehicle = World.CreateVehicle(vehModel, Game.LocalPlayer.Character.Position.Around(90))

			If Callouts.Exists(suspectVehicle) Then
				vehicles.Add(suspectVehicle)
				suspectVehicle.PlaceOnNextStreetProperly()


				Dim pedModel As Model = "M_Y_STREET_04"
				Dim suspect1 As Ped = World.CreatePed(pedModel, Game.LocalPlayer.Character.Position.Around(10), RelationshipGroup.Special)

				Dim pedModel2 As Model = "M_Y_STREET_04"
				Dim suspect2 As Ped = World.CreatePed(pedModel2, Game.LocalPlayer.Character.Position.Around(10), RelationshipGroup.Special)

				criminals.Add(suspect1)
				criminals.Add(suspect2)


				For Each suspect As Ped In criminals
					If Callouts.Exists(suspect) Then

						lcpdFunc.setupcriminal(suspect)
						suspect.Weapons.Glock.Ammo = 1000

						' The first suspect takes the free driver seat; the second then finds it
						' occupied and goes to any passenger seat.
						If vehicles(0).isSeatFree(VehicleSeat.Driver) Then
							suspect.WarpIntoVehicle(vehicles(0), VehicleSeat.Driver)
						Else
							suspect.WarpIntoVehicle(vehicles(0), VehicleSeat.AnyPassengerSeat)
						End If

						Dim crimBlip As Blip = Blip.AddBlip(suspect)

						With crimBlip
							.Friendly = False
							.ShowOnlyWhenNear = False
							.RouteActive = True
						End With

						crim_blips.Add(crimBlip)
					Else
						Callouts.DisplayText(Callouts.eDisplayTextType.Radio, "Disregard, incident is code 4.", 5000)
						lcpdFunc.AppendLog("Error in mission set-up. Mission: Robbery.  Reason: criminal or criminal2 didn't exist.", "CALLOUTS")
						' Finish releases whatever was already added, including the car and any
						' earlier suspect, and sets both state values to Off.
						Finish()
						Exit Sub
					End If

				Next
			Else
				Callouts.DisplayText(Callouts.eDisplayTextType.Radio, "Disregard, incident is code 4.", 5000)
				lcpdFunc.AppendLog("Error in mission set-up. Mission: Robbery.  Reason: vehicle1 didn't exist.", "CALLOUTS")
				Finish()
				Exit Sub
			End If

			missionState = eMissionState.WaitingForArrival
		End Sub

		Private Shared Sub WaitingForArrival()
			' Only the first suspect's position is checked, so arrival is measured from
			' criminals(0).
			If Game.LocalPlayer.Character.Position.DistanceTo(criminals(0).Position) < 40 Then

				lcpdFunc.CreateRandomBackupCops(2)

				For Each crimBlip As Blip In crim_blips
					If Callouts.Exists(crimBlip) Then
						crimBlip.Delete()
					End If
				Next

				' Hands vehicles(0) to lcpdChase and sets both states to Off without calling
				' Finish, so the spawned entities stay in the lists until ClearAllLists replaces
				' them at the next start.
				lcpdChase.StartChase(Game.LocalPlayer, vehicles(0), 1000, False, True, True)

				missionState = eMissionState.Off
				Callouts.missionState = Callouts.eMissionState.Off


			Else
				Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Get to the ~r~Suspects", 2000)
			End If
		End Sub

		Public Shared Sub RobberyTick()
			' Off means a fresh callout: the lists are replaced and Started runs in this same
			' tick.
			If missionState = eMissionState.Off Then
				ClearAllLists()
				missionState = eMissionState.Started
			End If

			Select Case missionState
				Case eMissionState.Started : Started()
				Case eMissionState.WaitingForArrival : WaitingForArrival()
			End Select

		End Sub

		Private Shared Sub ClearAllLists()
			criminals = New List(Of Ped)
			vehicles = New List(Of Vehicle)
			crim_blips = New List(Of Blip)
		End Sub

		Private Shared Sub Finish()

			For Each suspect As Ped In criminals
				If Callouts.Exists(suspect) Then
					suspect.NoLongerNeeded()
				End If
			Next

			For Each veh As Vehicle In vehicles
				If Callouts.Exists(veh) Then
					veh.NoLongerNeeded()
				End If
			Next

			For Each crimBlip As Blip In crim_blips
				If Callouts.Exists(crimBlip) Then
					crimBlip.Delete()
				End If
			Next

			missionState = eMissionState.Off
			Callouts.missionState = Callouts.eMissionState.Off
		End Sub
	End Class
End Namespace
