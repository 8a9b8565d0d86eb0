' Runs a shooting callout that is either a real armed gang or a prank call, as a state machine
' advanced by each ShootingTick call. Started picks a spawn point and rolls for a prank; a real
' call spawns four armed suspects kept passive, with a route blip at index 0 of crim_blips and
' hidden blips for the suspects at 1 to 4. Later states either turn the suspects hostile and wait
' for all four to be down, or make the player inspect an empty scene on foot. Finish releases
' blips and suspects and resets both state values, and any exception during a tick is logged and
' ends the callout.
Imports GTA

Namespace FirstResponse
	Public Class Shooting
		Private Enum eMissionState
			Off
			Started
			WaitingForArrival
			Arrived
			CopInspect
			KillShooter
			NothingHere
		End Enum

		''' <summary>
		''' Ticks spent in NothingHere; zeroed in CopInspect and again after the prank message.
		''' </summary>
		Private Shared counter As Integer
		Private Shared criminals As List(Of Ped) = New List(Of Ped)
		Private Shared cops As List(Of Ped) = New List(Of Ped)
		Private Shared crim_blips As List(Of Blip) = New List(Of Blip)
		Private Shared missionState As eMissionState = eMissionState.Off
		''' <summary>
		''' 1 for a prank call, 0 otherwise; set once per callout in Started and read by Arrived to
		''' choose its branch.
		''' </summary>
		Private Shared prankcall As Integer = 0

		Private Shared Sub Started()
			Dim spawnCoord As Vector3
			Dim spawnHeading As Double

			' A result of 0 is treated as success and spawnCoord is used as filled by the call;
			' any other result, or no loaded coords, falls back to the pavement near a random
			' point about 100 units from the player.
			If spawnCoordsLoadSuccess AndAlso lcpdFunc.getSpawnCoordWithinDistance(Game.LocalPlayer.Character.Position, 200, 600, spawnCoord, spawnHeading) = 0 Then
				'' Success!
			Else
				lcpdFunc.AppendLog("[SHOOTING] Unable to load coords!", "CALLOUTS")
				spawnCoord = World.GetNextPositionOnPavement(Game.LocalPlayer.Character.Position.Around(100))
			End If
			Dim prankchance As Integer = CInt(lcpdFunc.GenerateRandomValue(5, 1))

			' Only a roll of 1 makes the call a prank; then no peds are spawned and the single
			' blip at spawnCoord is all crim_blips holds.
			If prankchance = 1 Then
				prankcall = 1
			Else
				prankcall = 0
			End If


			If prankcall = 1 Then
				Dim prankBlip As Blip = Blip.AddBlip(spawnCoord)
				prankBlip.RouteActive = True
				crim_blips.Add(prankBlip)

				missionState = eMissionState.WaitingForArrival
			Else

				' The Around radii 1 to 4 keep the four suspects from spawning on the same spot
				' beside the street point.
				Dim crim1 As Ped = World.CreatePed(World.GetNextPositionOnStreet(spawnCoord).Around(1), CType(RelationshipGroup.Special, Gender))
				Dim crim2 As Ped = World.CreatePed(World.GetNextPositionOnStreet(spawnCoord).Around(2), CType(RelationshipGroup.Special, Gender))
				Dim crim3 As Ped = World.CreatePed(World.GetNextPositionOnStreet(spawnCoord).Around(3), CType(RelationshipGroup.Special, Gender))
				Dim crim4 As Ped = World.CreatePed(World.GetNextPositionOnStreet(spawnCoord).Around(4), CType(RelationshipGroup.Special, Gender))
				criminals.Add(crim1)
				criminals.Add(crim2)
				criminals.Add(crim3)
				criminals.Add(crim4)

				' Each suspect wanders with events blocked so it stays passive until Arrived turns
				' it hostile.
				For Each crim As Ped In criminals
					If Callouts.Exists(crim) Then
						crim.Task.WanderAround()
						crim.RelationshipGroup = RelationshipGroup.Special
						crim.ChangeRelationship(RelationshipGroup.Special, Relationship.Companion)

						GiveCrimRandomGun(crim)
						BlockEvents(crim)
					Else
						' One missing suspect aborts the whole callout; Finish releases the
						' suspects already added.
						FailedToSpawn()
						lcpdFunc.AppendLog("Error in mission set up, Spawncoord: " & spawnCoord.ToString(), "SHOOTING")
						Finish()
						Exit Sub
					End If
				Next

				' blip1 marks the spawn position as a route target at index 0; the suspect blips
				' stay hidden until the fight starts.
				Dim blip1 As Blip = Blip.AddBlip(crim1.Position)
				blip1.RouteActive = True

				Dim crim1blip As Blip = Blip.AddBlip(crim1)
				crim1blip.Friendly = False
				crim1blip.Display = BlipDisplay.Hidden

				Dim crim2blip As Blip = Blip.AddBlip(crim2)
				crim2blip.Friendly = False
				crim2blip.Display = BlipDisplay.Hidden

				Dim crim3blip As Blip = Blip.AddBlip(crim3)
				crim3blip.Friendly = False
				crim3blip.Display = BlipDisplay.Hidden

				Dim crim4blip As Blip = Blip.AddBlip(crim4)
				crim4blip.Friendly = False
				crim4blip.Display = BlipDisplay.Hidden

				crim_blips.Add(blip1)
				crim_blips.Add(crim1blip)
				crim_blips.Add(crim2blip)
				crim_blips.Add(crim3blip)
				crim_blips.Add(crim4blip)
				missionState = eMissionState.WaitingForArrival
			End If

		End Sub

		Private Shared Sub WaitingForArrival()
			' crim_blips(0) is the scene blip in both the prank and the real branch, so this check
			' serves both.
			If Game.LocalPlayer.Character.Position.DistanceTo(crim_blips(0).Position) < 30 Then
				missionState = eMissionState.Arrived
			Else
				Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Get to the ~y~crime scene", 2000)
			End If
		End Sub

		Private Shared Sub Arrived()

			If prankcall = 0 Then
				' The real call escalates only within 20 units, closer than the 30 that entered
				' this state.
				If Game.LocalPlayer.Character.Position.DistanceTo(crim_blips(0).Position) < 20 Then
					lcpdFunc.CreateRandomBackupCops(1)
					For Each crim As Ped In criminals
						' Unblocking events and setting hatred toward cops and the player lets
						' FightAgainstHatedTargets pick them as targets, and AlwaysKeepTask keeps
						' the fight going.
						crim.BlockPermanentEvents = False
						crim.ChangeRelationship(RelationshipGroup.Cop, Relationship.Hate)
						crim.ChangeRelationship(RelationshipGroup.Player, Relationship.Hate)
						If Hardcore = True Then
							crim.Accuracy = 100
						End If
						crim.Task.ClearAll()
						crim.Task.FightAgainstHatedTargets(100)

						crim.Task.AlwaysKeepTask = True
					Next

					Game.LocalPlayer.Character.SayAmbientSpeech("WANTED_LEVEL_INC_TO_2")
					' Indexes 1 to 4 are the suspect blips added in Started, in suspect order.
					crim_blips(1).Display = BlipDisplay.ArrowAndMap
					crim_blips(2).Display = BlipDisplay.ArrowAndMap
					crim_blips(3).Display = BlipDisplay.ArrowAndMap
					crim_blips(4).Display = BlipDisplay.ArrowAndMap

					Native.Function.Call("TRIGGER_VIGILANTE_CRIME", 2, Game.LocalPlayer.Character.Position.X, Game.LocalPlayer.Character.Position.Y, Game.LocalPlayer.Character.Position.Z)

					Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Take down the armed ~r~suspects", 5000)
					lcpdFunc.CreateRandomBackupCops(1)
					' Deleting the scene blip leaves the suspects' blips as the only markers
					' during KillShooter.
					crim_blips(0).Delete()
					missionState = eMissionState.KillShooter
				Else
					Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Get to the ~y~crime scene", 2000)
				End If
			Else
				' A prank requires the player within 5 units and out of any vehicle before
				' inspection starts.
				If Game.LocalPlayer.Character.Position.DistanceTo(crim_blips(0).Position) < 5 Then
					If Callouts.Exists(Game.LocalPlayer.Character.CurrentVehicle) Then
						Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Exit your vehicle", 2000)
					Else
						missionState = eMissionState.CopInspect
					End If
				Else
					Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Get to the ~y~crime scene", 2000)
				End If
			End If

		End Sub

		Private Shared Sub CopInspect()
			' Runs for a single tick: removes the scene blip, plays arrival speech and moves
			' straight to NothingHere.
			crim_blips(0).Delete()

			Callouts.DisplayText(Callouts.eDisplayTextType.Info, "Investigate the area", 5000)
			Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", Game.LocalPlayer.Character, "EMERG_ARRIVE_AT_SCENE", "M_Y_COP_BLACK", 1, 1, 2)
			counter = 0
			missionState = eMissionState.NothingHere
		End Sub

		Private Shared Sub KillShooter()
			' Polled every tick until all four suspects are down; the 2000 ms wait blocks this
			' script before cleanup.
			If AreCriminalsDead(criminals) Then
				Game.LocalPlayer.Money += 400
				Game.LocalPlayer.Character.SayAmbientSpeech("KILLED_SUSPECT")
				Dim npccop As Ped = lcpdFunc.GetRandomCopNearPosition(Game.LocalPlayer.Character.Position, 20)
				If Callouts.Exists(npccop) Then
					npccop.SayAmbientSpeech("SHOCKED")
				End If
				Native.Function.Call("TRIGGER_POLICE_REPORT", "SCRIPTED_REPORTS_VIGILANTE_TARGET_KILLED")
				Callouts.DisplayText(Callouts.eDisplayTextType.Radio, "Suspects taken down, over.", 5000)
				Game.WaitInCurrentScript(2000)
				Finish()
				lcpdFunc.musicr()
			End If
		End Sub

		Private Shared Sub NothingHere()
			counter += 1
			' One increment per tick, so the prank message appears on the 36th NothingHere tick.
			If counter > 35 Then
				lcpdFunc.DisplayMessage("help", "Sometimes a callout may turn out to be a prank call.  If this happens, after investigating the area you should resume patrol", 2000, False)
				Native.Function.Call("SAY_AMBIENT_SPEECH_WITH_VOICE", Game.LocalPlayer.Character, "EMERG_PRANK_CALL", "M_Y_COP_BLACK", 1, 1, 2)
				Game.WaitInCurrentScript(3000)
				counter = 0
				Finish()
			End If
		End Sub

		Public Shared Sub ShootingTick()
			Try
				If missionState = eMissionState.Off Then
					ClearAllLists()
					missionState = eMissionState.Started
				End If

				Select Case missionState
					Case eMissionState.Started : Started()
					Case eMissionState.WaitingForArrival : WaitingForArrival()
					Case eMissionState.Arrived : Arrived()
					Case eMissionState.CopInspect : CopInspect()
					Case eMissionState.KillShooter : KillShooter()
					Case eMissionState.NothingHere : NothingHere()
				End Select
				' A dead player ends the callout whatever state it is in.
				If Game.LocalPlayer.Character.isDead Then
					Finish()
				End If
			Catch ex As Exception
				lcpdFunc.AppendLog(ex.ToString(), "SHOOTING")
				Finish()
				Callouts.missionState = Callouts.eMissionState.Off
			End Try
		End Sub

		Private Shared Sub FailedToSpawn()
			Finish()
			lcpdFunc.DisplayMessage("radio", "Disregard, incident is code 4.", 5000, False)
			lcpdFunc.DisplayMessage("help", "Occasionaly a callout may not require your attendance any more, if this persists, please restart the the game.", 2000, False)
		End Sub

		Private Shared Sub ClearAllLists()
			cops = New List(Of Ped)
			crim_blips = New List(Of Blip)
		End Sub
		Private Shared Sub Finish()
			Try
				' States are reset before cleanup so the callout ends even if deleting blips or
				' releasing peds throws.
				missionState = eMissionState.Off
				Callouts.missionState = Callouts.eMissionState.Off

				For Each crimBlip As Blip In crim_blips
					If Callouts.Exists(crimBlip) Then
						crimBlip.Delete()
					End If
				Next

				For Each crim As Ped In criminals
					If Callouts.Exists(crim) Then
						crim.NoLongerNeeded()
					End If
				Next

				' criminals is emptied here, since ClearAllLists recreates only cops and
				' crim_blips.
				criminals.Clear()
			Catch ex As Exception
				lcpdFunc.AppendLog(ex.ToString(), "SHOOTING")
				missionState = eMissionState.Off
				Callouts.missionState = Callouts.eMissionState.Off
			End Try

		End Sub

		Private Shared Sub GiveCrimRandomGun(ByVal suspect As Ped)
			If Callouts.Exists(suspect) Then
				' A roll of 4, 3 or 2 gives a Glock, Uzi or AK47; any other value gives a shotgun
				' with 18 shells.
				Dim gunrn As Integer = CInt(lcpdFunc.GenerateRandomValue(4, 1))
				If gunrn = 4 Then
					suspect.Weapons.Glock.Ammo = 150
				ElseIf gunrn = 3 Then
					suspect.Weapons.Uzi.Ammo = 350
				ElseIf gunrn = 2 Then
					suspect.Weapons.AssaultRifle_AK47.Ammo = 350
				Else : suspect.Weapons.BasicShotgun.Ammo = 18
				End If
			End If
		End Sub

		Private Shared Sub BlockEvents(ByVal suspect As Ped)
			suspect.BlockPermanentEvents = True
			suspect.Task.ClearAll()
			suspect.Task.AlwaysKeepTask = True
		End Sub

		''' <summary>
		''' Counts suspects that still exist and are not alive and well; one that no longer exists
		''' is not counted, so True needs exactly four such suspects.
		''' </summary>
		Private Shared Function AreCriminalsDead(ByVal peds As List(Of Ped))
			Dim deadCount As Integer = 0
			For Each crim As Ped In peds
				If Callouts.Exists(crim) Then
					If crim.isAliveAndWell = False Then
						deadCount = deadCount + 1
					End If
				End If
			Next
			If deadCount = 4 Then
				Return True
			Else : Return False
			End If
		End Function

	End Class
End Namespace
