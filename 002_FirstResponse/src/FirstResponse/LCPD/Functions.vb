Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports GTA
Imports System.Web
Imports System.Text
Imports System.Threading

Namespace FirstResponse.LCPD
''' <summary>
''' Script subclass holding the mod's shared helpers. The game raises Tick and PerFrameDrawing on
''' it, and the instance that ticks first stores itself in ObjectVars.lcpdFunc, so other code
''' reaches these members through that reference. Its members cover the duty setup menus, backup
''' spawning, on-screen text and background web calls.
''' </summary>
Public Class Functions
    Inherits Script

    ''' <summary>
    ''' Maps each station's player spawn point (key) to the spot where the patrol car is placed
    ''' (value), and getNextPD reads it. Keys must be distinct, because Dictionary.Add throws on a
    ''' repeated Vector3 and the constructor would then fail.
    ''' </summary>
    Public PDList As New Dictionary(Of Vector3, Vector3)
    ''' <summary>
    ''' State shared by DrawText, the Tick handler and the PerFrameDrawing handler: 0 means idle, 1
    ''' means text requested and 2 means text being drawn.
    ''' </summary>
    Private LCPDdrawswitch As Integer
    Private LCPDdrawtext As String
    ''' <summary>
    ''' The Tick interval is set to this many milliseconds while the text is shown, so it decides
    ''' how long the box stays up.
    ''' </summary>
    Private LCPDdrawduration As Integer
    Private ppos As Vector3
    Private p1 As Ped
    Private vb As Vehicle
    Dim message As String
    Dim duration As Integer
    ''' <summary>
    ''' HUD text items created at most once, in ToggleOff. updateText is filled in later by the
    ''' worker thread in updateTextShow.
    ''' </summary>
    Dim versionText As DrawItem
    Dim betaText As DrawItem
    Dim updateText As DrawItem
    ''' <summary>
    ''' Shared, so every Functions instance and every thread-pool worker serialises its appends to
    ''' the single log file.
    ''' </summary>
    Shared logFileLock As New Object
    Dim lockObject0 As New Object


    ''' <summary>
    ''' Runs when the script is created and only fills PDList; the rest of the start-up happens on
    ''' the first Tick through StartUp.
    ''' </summary>
    Sub New()
        PDList.Add(New Vector3(80, 1251, 16), New Vector3(84, 1240, 16)) 'first one in line is the spawn point, second one is where the cop car spawns
        PDList.Add(New Vector3(48, 680, 15), New Vector3(54, 668, 15))
        PDList.Add(New Vector3(213, 211, 11), New Vector3(264, 205, 6))
        PDList.Add(New Vector3(992, 1876, 24), New Vector3(997, 1885, 24))
        PDList.Add(New Vector3(-407, 281, 14), New Vector3(-422, 284, 11))
        PDList.Add(New Vector3(435, 1595, 17), New Vector3(443, 1595, 17))
        PDList.Add(New Vector3(899, -355, 18), New Vector3(891, -388, 17))
        PDList.Add(New Vector3(1235, 576, 39), New Vector3(1246, 577, 39))
        PDList.Add(New Vector3(-928, 1296, 25), New Vector3(-880, 1307, 22))
        PDList.Add(New Vector3(-417, 1102, 12), New Vector3(-418, 1098, 12))
        PDList.Add(New Vector3(-1224, -234, 3), New Vector3(-1264, -238, 3))
        PDList.Add(New Vector3(2170, 449, 7), New Vector3(2161, 406, 6))
        PDList.Add(New Vector3(-382, -265, 12), New Vector3(-401, -270, 13))
    End Sub


    ''' <summary>
    ''' The path is appended straight to Game.InstallFolder, so callers pass a string that starts
    ''' with a backslash, as musicr and DisplayMessage do. Always returns False; the function has no
    ''' declared type, so the result is an Object.
    ''' </summary>
    Public Function playaudio(audiofile As String)
        My.Computer.Audio.Play(Game.InstallFolder & audiofile)
        Return False
    End Function

    ''' <summary>
    ''' FileMode.Create makes a new file or truncates an existing one, so the bytes replace any
    ''' earlier contents. Returns True after the write and close; any exception is written to the
    ''' console and the result is False.
    ''' </summary>
    Public Function ByteArrayToFile(ByVal _FileName As String, ByVal _ByteArray As Byte()) As Boolean
        Try
            ' Create the file (or empty it) for writing
            Dim _FileStream As New System.IO.FileStream(_FileName, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            ' Writes a block of bytes to this stream using data from a byte array.
            _FileStream.Write(_ByteArray, 0, _ByteArray.Length)
            ' close file stream
            _FileStream.Close()

            Return True
        Catch _Exception As Exception
            ' Error
            Console.WriteLine("Exception caught in process: {0}", _Exception.ToString())
        End Try

        ' error occured, return false
        Return False
    End Function

    ''' <summary>
    ''' Picks a random spawn point and its heading from the four loaded coordinate tables, taking
    ''' only points whose straight-line distance from startPosition is between minDistance and
    ''' maxDistance inclusive. The results come back through the ByRef arguments. The return value
    ''' is a status code: 0 when a point was found, and 1 when the tables failed to load or nothing
    ''' fell in range, in which case spawnCoords and spawnHeading are left untouched.
    ''' </summary>
    Public Function getSpawnCoordWithinDistance(ByVal startPosition As Vector3, ByVal minDistance As Double, ByVal maxDistance As Double, ByRef spawnCoords As Vector3, ByRef spawnHeading As Double)
        ' Candidate buffers indexed 0 to 2000 (VB upper bounds). Positions and headings share an
        ' index, so a pick keeps each point with its own heading.
        Dim spawnPositions(2000) As Vector3
        Dim spawnHeadings(2000) As Double
        Dim spawnPosCount As Integer = 0

        ' StartUp sets this flag only when all four resource tables loaded; without it the global
        ' arrays may be empty or unallocated.
        If GlobalVars.spawnCoordsLoadSuccess = False Then
            Return 1
        End If

        ' The same filter is repeated for each table. Each table's heading array runs parallel to
        ' its coordinate array, which is how loadcoordsfromresources fills them.
        For x As Integer = 0 To GlobalVars.spawnCoordsAlgonquin.Length - 1
            Dim v As Vector3 = GlobalVars.spawnCoordsAlgonquin(x)
            If startPosition.DistanceTo(v) <= maxDistance AndAlso startPosition.DistanceTo(v) >= minDistance Then
                spawnPositions(spawnPosCount) = v
                spawnHeadings(spawnPosCount) = GlobalVars.spawnHeadingAlgonquin(x)
                spawnPosCount = spawnPosCount + 1
            End If
        Next

        For x As Integer = 0 To GlobalVars.spawnCoordsAlderney.Length - 1
            Dim v As Vector3 = GlobalVars.spawnCoordsAlderney(x)
            If startPosition.DistanceTo(v) <= maxDistance AndAlso startPosition.DistanceTo(v) >= minDistance Then
                spawnPositions(spawnPosCount) = v
                spawnHeadings(spawnPosCount) = GlobalVars.spawnHeadingAlderney(x)
                spawnPosCount = spawnPosCount + 1
            End If
        Next

        For x As Integer = 0 To GlobalVars.spawnCoordsBohan.Length - 1
            Dim v As Vector3 = GlobalVars.spawnCoordsBohan(x)
            If startPosition.DistanceTo(v) <= maxDistance AndAlso startPosition.DistanceTo(v) >= minDistance Then
                spawnPositions(spawnPosCount) = v
                spawnHeadings(spawnPosCount) = GlobalVars.spawnHeadingBohan(x)
                spawnPosCount = spawnPosCount + 1
            End If
        Next

        For x As Integer = 0 To GlobalVars.spawnCoordsBroker.Length - 1
            Dim v As Vector3 = GlobalVars.spawnCoordsBroker(x)
            If startPosition.DistanceTo(v) <= maxDistance AndAlso startPosition.DistanceTo(v) >= minDistance Then
                spawnPositions(spawnPosCount) = v
                spawnHeadings(spawnPosCount) = GlobalVars.spawnHeadingBroker(x)
                spawnPosCount = spawnPosCount + 1
            End If
        Next

        ' GenerateRandomValue(count, 0) yields 0 to count-1, reached through ObjectVars.lcpdFunc,
        ' which is set only once StartUp has run. Example: with three candidates and Rnd()
        ' returning 0.7, Int(2.1) = 2 picks the third match.
        If spawnPosCount > 0 Then
            Dim randomIndex As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(spawnPosCount, 0)
            spawnCoords = spawnPositions(randomIndex)
            spawnHeading = spawnHeadings(randomIndex)
            Return 0
        End If

        Return 1
    End Function

    ''' <summary>
    ''' Fills the ByRef arrays from one embedded resource chosen by fileNumber: 1 broker, 2
    ''' alderney, 3 algonquin, 4 bohan. The text holds records separated by ";", each
    ''' "x,y,z,heading". Returns 0 on success, and 1 on a bad fileNumber, an empty resource or a
    ''' misplaced short record; StartUp tests the result with = 0.
    ''' </summary>
    Public Function loadcoordsfromresources(ByVal fileNumber As Integer, ByRef coordArrayPointer() As Vector3, ByRef headingPointer() As Double) As Object
        Dim tfile As String
        If fileNumber = 1 Then
            tfile = Global.My.Resources.LCDPFR_coords_broker_alleys
        ElseIf fileNumber = 2 Then
            tfile = Global.My.Resources.LCPDFR_coords_alderney_alleys
        ElseIf fileNumber = 3 Then
            tfile = Global.My.Resources.LCPDFR_coords_algonquin_alleys
        ElseIf fileNumber = 4 Then
            tfile = Global.My.Resources.LCPDFR_coords_bohan_alleys
        Else
            Game.Console.Print("[LCPDFR] invalid parameter in coord loader")
            Return 1
        End If

        If tfile.Length > 0 Then
            Dim coordCount As Integer = 0
            ' Example: "1,2,3,90;4,5,6,180;" splits into three segments, and the last is empty
            ' because of the trailing separator.
            Dim stringsArray() As String = Split(tfile, ";")
            ' ReDim Preserve to the same upper bound leaves the array as it is.
            ReDim Preserve stringsArray(stringsArray.Length - 1)
            ' The arrays are sized to the segment count, which is only an upper bound. Skipped
            ' zero points and the trailing empty segment leave slots at their default values at
            ' the end.
            ReDim coordArrayPointer(stringsArray.Length - 1)
            ReDim headingPointer(stringsArray.Length - 1)
            For Each d As String In stringsArray
                Dim innerCoordArray() As String = Split(d, ",")
                ' Fewer than four fields is how the empty trailing segment shows up. Records with
                ' more than four fields are accepted, and the extra fields are ignored.
                If innerCoordArray.Length >= 4 Then
                    ' CSng parses with the current culture. A non-numeric field throws, and this
                    ' method does not catch it.
                    Dim placeholderCoord As New Vector3(CSng(innerCoordArray(0)), CSng(innerCoordArray(1)), CSng(innerCoordArray(2)))
                    ' A record at exactly (0,0,0) is treated as a blank and skipped without being
                    ' counted.
                    If Not placeholderCoord = New Vector3(0.0, 0.0, 0.0) Then
                        coordArrayPointer(coordCount) = placeholderCoord
                        headingPointer(coordCount) = innerCoordArray(3)
                        coordCount = coordCount + 1
                    End If
                Else
                    ' A short segment is tolerated only when coordCount equals the last index,
                    ' meaning every earlier segment was stored. In the example, the empty third
                    ' segment is met with coordCount = 2 = 3 - 1. Any earlier short or zero record
                    ' makes the counts disagree, and the load fails.
                    If coordCount <> stringsArray.Length - 1 Then
                        Game.Console.Print("[LCPDFR] error in reDim'd array, length: " & innerCoordArray.Length.ToString & " coordCount: " & coordCount.ToString & "tString.length: " & stringsArray.Length.ToString)
                        Return 1
                    End If
                End If
            Next

            ' Split on a non-empty string returns at least one element, so reaching this point
            ' returns 0.
            If stringsArray.Length >= 1 Then
                Return 0
            Else
                Return 1
            End If
        Else
            Game.Console.Print("failed to load coord files!")
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Line-based form of the loader, where each line of the file must be "x,y,z,heading". Returns
    ''' 1 when the file is missing, when a line has other than exactly four fields (a blank line
    ''' included) or when the file has no lines, and 0 otherwise. On failure the arrays keep
    ''' whatever had already been stored in them.
    ''' </summary>
    Public Function loadcoordsfromfile(ByVal filename As String, ByRef coordArrayPointer() As Vector3, ByRef headingPointer() As Double)
        If Not File.Exists(filename) Then
            Return 1
        End If

        Dim f() As String = File.ReadAllLines(filename)
        Dim coordCount As Integer = 0
        ' An empty file gives an upper bound of -1, which makes zero-length arrays before the 1 is
        ' returned below.
        ReDim coordArrayPointer(f.Length - 1)
        ReDim headingPointer(f.Length - 1)

        For Each s In f
            Dim inner() As String = Split(s, ",")
            If inner.Length = 4 Then
                Dim placeholderCoord As New Vector3(CSng(inner(0)), CSng(inner(1)), CSng(inner(2)))
                If Not placeholderCoord = New Vector3(0.0, 0.0, 0.0) Then
                    coordArrayPointer(coordCount) = placeholderCoord
                    headingPointer(coordCount) = inner(3)
                    coordCount = coordCount + 1
                End If
            Else
                Return 1
            End If
        Next
        If f.Length >= 1 Then
            Return 0

        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Returns the ped nearest the player among those within radius, leaving out the player, or
    ''' Nothing when there are none. The function has no declared type, so it returns an Object.
    ''' </summary>
    Public Function getclosestped(ByVal radius As Single)
        Dim ClosestPed As Ped = Player.Character
        Dim pedCount As Integer = 0
        ' Filled from index 1; index 0 is never used.
        Dim pedArray(10) As Ped
        Dim currentPedIndex As Integer = 0
        Dim c As Integer = 0
        Dim c1 As Integer = 0
        For Each p As Ped In World.GetPeds(Player.Character.Position, radius) 'each ped near the player, other than the player
            If Exists(p) AndAlso p <> Player.Character Then
                currentPedIndex = currentPedIndex + 1
                pedCount = pedCount + 1
                ' Grows the array so that the slot after the newest ped always exists and is
                ' empty. The scan below relies on that empty slot to find the end of the list.
                If currentPedIndex + 1 >= pedArray.Length Then ReDim Preserve pedArray(currentPedIndex + 1)
                pedArray(currentPedIndex) = p
            End If
        Next
        ' The first ped is the starting best. With no peds this is Nothing, and the loop below
        ' returns it at once.
        ClosestPed = pedArray(1)
        Do
            ' c is 2 on the first pass, so each later ped is compared against the current best.
            ' Example: peds at 8, 3 and 5 units give a best of 8, then 3, and 3 stays when 5 is
            ' checked.
            c += 1
            ' The first empty slot ends the search. A ped that stopped existing between the two
            ' loops also ends it early.
            If Exists(pedArray(c)) = False Then
                Return ClosestPed
            End If
            Dim cpos As Vector3 = pedArray(c).Position
            If cpos.DistanceTo(Player.Character.Position) < ClosestPed.Position.DistanceTo(Player.Character.Position) Then
                ClosestPed = pedArray(c)
            End If
        Loop Until c > pedCount Or Exists(pedArray(c)) = False

        Return ClosestPed
    End Function

    ''' <summary>
    ''' Stores in Action_Duty.nextPD1 and nextPD2 the PDList pair whose spawn point is nearest to p
    ''' on the horizontal plane. Returns True whether or not a pair was chosen.
    ''' </summary>
    Public Function getNextPD(ByVal p As Vector3) As Boolean
        Dim ClosestPed As Ped = Player.Character
        ' A station more than 10000 units away is never chosen. If no station is closer, nextPD1
        ' and nextPD2 keep their old values.
        Dim currentDistance As Integer = 10000
        Dim distance As Integer = 0

        For Each pdSet As KeyValuePair(Of Vector3, Vector3) In PDList
            ' The distance is converted to Integer and the test below is strict, so when two
            ' stations round to the same distance the one met first in PDList order is kept.
            distance = p.DistanceTo2D(pdSet.Key)
            If currentDistance > distance Then
                currentDistance = distance
                Action_Duty.nextPD1 = pdSet.Key
                Action_Duty.nextPD2 = pdSet.Value
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Appends one line, "[time] [section] text", to a file whose name is relative to the process's
    ''' current directory; AppendAllText creates the file if it is missing. The lock stops lines
    ''' from worker threads and the game thread from interleaving.
    ''' </summary>
    Public Sub AppendLog(ByVal text As String, ByVal section As String)
        SyncLock logFileLock
            text = "[" + DateTime.Now + "] [" + section + "] " + text + Environment.NewLine
            File.AppendAllText("LCPDFRErrorLogging.txt", text)
        End SyncLock
    End Sub

    Public Sub AppendDebugLog(ByVal text As String)
    End Sub

    Public Sub CorrectComponents(ByVal vehic As Vehicle)
        If Exists(vehic) Then

        End If
    End Sub

    ''' <summary>
    ''' Picks one of four livery indices, 0 to 3, at random.
    ''' </summary>
    Public Sub Liveries(ByVal car As Vehicle)
        If Exists(car) Then
            Dim livery As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(4, 0)
            Native.Function.Call("SET_CAR_LIVERY", car, livery)
        End If
    End Sub

    ''' <summary>
    ''' GenerateRandomValue(2, 1) gives 1 or 2, so each of the two model names comes back about half
    ''' the time. The String is returned as an Object.
    ''' </summary>
    Public Function getrandomcopcar()
        Randomize()
        Dim randomcopcar As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(2, 1)
        Dim copcartype As String
        If randomcopcar = 1 Then
            copcartype = "police"
        Else
            copcartype = "police2"
        End If
        Return copcartype
    End Function

    ''' <summary>
    ''' Prepares an ordinary cop ped. It joins the Cop group, friendly to the player and hostile to
    ''' criminals, with a Glock and zero accuracy, and gets decision makers copied from the cop
    ''' combat template and the on-foot behaviour template. Permanent events stay unblocked, so the
    ''' ped still reacts to the world.
    ''' </summary>
    Public Sub setupcop(ByVal cop As Ped)
        cop.RelationshipGroup = RelationshipGroup.Cop
        cop.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
        cop.ChangeRelationship(RelationshipGroup.Criminal, Relationship.Hate)
        cop.Weapons.Glock.Ammo = 100
        cop.Accuracy = 0
        cop.BlockPermanentEvents = False
        cop.WillDoDrivebys = False
        Dim copdm As DecisionMaker = DecisionMaker.CopyCombat(DecisionMaker.CopyTemplate.Cop)
        Dim copdm2 As DecisionMaker = DecisionMaker.CopyBehavior(DecisionMaker.CopyTemplate.CopOnFoot)
        copdm.ApplyTo(cop)
        copdm2.ApplyTo(cop)
    End Sub

    ''' <summary>
    ''' Prepares a heavily armed unit: three weapons, full armour, accuracy 85, and firing only with
    ''' a clear line of sight. Unlike setupcop it does not set RelationshipGroup; the callers in
    ''' this class create these peds in RelationshipGroup.Cop.
    ''' </summary>
    Public Sub setupswatcop(ByVal cop As Ped)
        cop.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
        cop.ChangeRelationship(RelationshipGroup.Criminal, Relationship.Hate)
        cop.Weapons.DesertEagle.Ammo = 250
        cop.Weapons.BasicShotgun.Ammo = 250
        cop.Weapons.AssaultRifle_M4.Ammo = 250
        cop.Armor = 100
        cop.Accuracy = 85
        Native.Function.Call("SET_CHAR_SIGNAL_AFTER_KILL", cop, True)
        Native.Function.Call("SET_CHAR_WILL_ONLY_FIRE_WITH_CLEAR_LOS", cop, True)
        cop.BlockPermanentEvents = False

        ' Prop slot 0 gets index 0 or 1 at random, so the crews do not all look the same.
        Dim randomSwat As Integer = GenerateRandomValue(2, 1)
        If randomSwat = 1 Then
            Native.Function.Call("SET_CHAR_PROP_INDEX", cop, 0, 0)
        Else
            Native.Function.Call("SET_CHAR_PROP_INDEX", cop, 0, 1)
        End If

        Dim copdm As DecisionMaker = DecisionMaker.CopyCombat(DecisionMaker.CopyTemplate.Swat)
        Dim copdm2 As DecisionMaker = DecisionMaker.CopyBehavior(DecisionMaker.CopyTemplate.CopOnFoot)
        copdm.ApplyTo(cop)
        copdm2.ApplyTo(cop)
    End Sub

    ''' <summary>
    ''' Variant for air crew: MP5, full armour and accuracy, drive-bys and vehicle combat allowed,
    ''' and the same random prop choice as setupswatcop. No decision maker is applied.
    ''' </summary>
    Public Sub setuphelicop(ByVal cop As Ped)
        cop.RelationshipGroup = RelationshipGroup.Cop
        cop.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
        cop.ChangeRelationship(RelationshipGroup.Criminal, Relationship.Hate)
        cop.Weapons.MP5.Ammo = 1000
        cop.Armor = 100
        cop.Accuracy = 100
        cop.BlockPermanentEvents = False
        cop.WillDoDrivebys = True
        cop.WillUseCarsInCombat = True
        cop.SetPathfinding(True, True, True)
        Dim randomSwat As Integer = GenerateRandomValue(2, 1)
        If randomSwat = 1 Then
            Native.Function.Call("SET_CHAR_PROP_INDEX", cop, 0, 0)
        Else
            Native.Function.Call("SET_CHAR_PROP_INDEX", cop, 0, 1)
        End If
    End Sub

    ''' <summary>
    ''' Changes the player's model while a duty skin is being chosen. copSelected holds the index
    ''' that the next "right" press will apply. "right" applies that model and then advances; any
    ''' other direction applies the model just before copSelected without moving the index. Example
    ''' with five models and copSelected 0: right applies model 0 and leaves the index at 1, and
    ''' left then applies model 0 again because 1 - 1 = 0.
    ''' </summary>
    Public Function selectCop(ByVal direction As String) As Boolean
        ' Wraps once the index runs past the last model, so the next right press starts again at
        ' the first.
        If Action_Duty.copSelected > ModelArrays.cops.Length - 1 Then
            Action_Duty.copSelected = 0
        End If

        If direction = "right" Then
            Player.Model = ModelArrays.cops(Action_Duty.copSelected)
            Player.Character.RandomizeOutfit()
            ' Extra set-up for this model: a fixed component variation and a cop voice. The heli
            ' pilot model gets a different voice below.
            If Player.Model = "M_Y_Clubfit" Then
                Native.Function.Call("SET_CHAR_COMPONENT_VARIATION", Player.Character, 1, 1, 0)
                Player.Character.Voice = "M_Y_COP_BLACK"
            End If
            If Player.Model = "M_Y_Nhelipilot" Then
                Player.Character.Voice = "M_Y_SWAT_WHITE"
            End If
            ObjectVars.lcpdFunc.DisplayMessage("help", "press left to randomize appearance, press right to select a different model and then press up to continue", 2000, False)
            Action_Duty.copSelected += 1
            ' Enables ToggleCar, which checks this flag before moving on to choosing a car.
            Action_Duty.copModelChosen = True
        Else
            Dim selectedCopID As Integer

            ' At index 0, the previous model is the last one in the array.
            If Action_Duty.copSelected - 1 < 0 Then
                selectedCopID = ModelArrays.cops.Length - 1
            Else
                selectedCopID = Action_Duty.copSelected - 1
            End If

            Player.Model = ModelArrays.cops(selectedCopID)
            Native.Function.Call("SET_CHAR_RANDOM_COMPONENT_VARIATION", Player.Character)

            If Player.Model = "M_Y_Clubfit" Then
                Native.Function.Call("SET_CHAR_COMPONENT_VARIATION", Player.Character, 1, 1, 0)
                ' On this path the chosen flag is set only for this model; other left choices
                ' leave copModelChosen as it was.
                Action_Duty.copModelChosen = True
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Replaces the preview patrol car at the station's car spot (nextPD2, from getNextPD) with the
    ''' next or previous model and seats the player in it. The model list depends on the running
    ''' episode, and copCarSelected wraps at both ends. Example with three models: right from index
    ''' 2 gives 3, which wraps to 0, and left from 0 gives -1, which wraps to 2.
    ''' </summary>
    Public Function selectCar(ByVal direction As String) As Boolean
        Dim p As Vector3 = Action_Duty.nextPD2
        ' The previous preview car is removed first, so each press leaves only one car at the
        ' spot.
        If Exists(Action_Duty.pcopcar) Then Action_Duty.pcopcar.Delete()
        If direction = "right" Then
            Action_Duty.copCarSelected = Action_Duty.copCarSelected + 1
        Else
            Action_Duty.copCarSelected = Action_Duty.copCarSelected - 1
        End If

        'the following block deals with loading vehicles from different bases in LCPDFR based on GTA:TBOGT and GTA:IV respectively
        If Game.CurrentEpisode = GameEpisode.EpisodeTBOGT Then

            If Action_Duty.copCarSelected > ModelArrays.copcarsTBOGT.Length - 1 Then
                Action_Duty.copCarSelected = 0
            ElseIf Action_Duty.copCarSelected < 0 Then
                Action_Duty.copCarSelected = ModelArrays.copcarsTBOGT.Length - 1
            End If

            Action_Duty.pcopcar = World.CreateVehicle(ModelArrays.copcarsTBOGT(Action_Duty.copCarSelected), p)
        Else
            If Action_Duty.copCarSelected > ModelArrays.copCars.Length - 1 Then
                Action_Duty.copCarSelected = 0
            ElseIf Action_Duty.copCarSelected < 0 Then
                Action_Duty.copCarSelected = ModelArrays.copCars.Length - 1
            End If

            Action_Duty.pcopcar = World.CreateVehicle(ModelArrays.copCars(Action_Duty.copCarSelected), p)
        End If


        ' Only a car that actually spawned marks the car as chosen, and ToggleOff needs this flag.
        If Exists(Action_Duty.pcopcar) Then
            ObjectVars.lcpdFunc.DisplayMessage("help", "Press left/right to select a different model and then press down to finish", 2000, False)
            Action_Duty.pcopcar.PlaceOnGroundProperly()
            Player.Character.WarpIntoVehicle(Action_Duty.pcopcar, VehicleSeat.Driver)
            Action_Duty.copCarChosen = True
        End If
        Return True
    End Function

    ''' <summary>
    ''' True when m appears in either the base cop car list or the episode cop car list. Once the
    ''' flag is set, later matches do not change it.
    ''' </summary>
    Public Function isCopCar(ByVal m As Model) As Boolean
        Dim state As Boolean = False
        Dim CopCars() As Model = ModelArrays.copCars
        Dim CopCarsTBOGT() As Model = ModelArrays.copcarsTBOGT

        For x As Integer = 0 To CopCars.Length - 1
            If state = False AndAlso m = CopCars(x) Then state = True
        Next

        For x As Integer = 0 To CopCarsTBOGT.Length - 1
            If state = False AndAlso m = CopCarsTBOGT(x) Then state = True
        Next

        Return state
    End Function

    ''' <summary>
    ''' True when m is listed in ModelArrays.cops. Wanted and GetRandomCopNearPosition use it to
    ''' find police peds.
    ''' </summary>
    Public Function IsCop(ByVal m As [Model]) As Boolean
        Dim state As Boolean = False
        Dim PossiblePeds() As Model = ModelArrays.cops

        For x As Integer = 0 To PossiblePeds.Length - 1
            If state = False AndAlso m = PossiblePeds(x) Then state = True
        Next

        Return state
    End Function

    ''' <summary>
    ''' The same membership test, made against ModelArrays.normalcops.
    ''' </summary>
    Public Function IsNormalCop(ByVal m As [Model]) As Boolean
        Dim state As Boolean = False
        Dim PossiblePeds() As Model = ModelArrays.normalcops

        For x As Integer = 0 To PossiblePeds.Length - 1
            If state = False AndAlso m = PossiblePeds(x) Then state = True
        Next

        Return state
    End Function

    ''' <summary>
    ''' Gives the ped a large Glock ammo count so it does not run dry, then orders it to fire at the
    ''' player with a time argument of 2500.
    ''' </summary>
    Public Sub Shoot(ByVal p As Ped)
        p.Weapons(Weapon.Pistol_Glock).Ammo = 30000

        p.Task.ShootAt(Player.Character, ShootMode.ShootCharExtended, 2500)
    End Sub
    ''' <summary>
    ''' Bursts the tyres of vehicles within 5 units of p, going by their horizontal distance. Beyond
    ''' 3.5, tyres 0 and 1 burst; under 2.8, tyres 2 and 3 burst, and under 2.6 tyres 4 and 5 as
    ''' well; from 2.8 to 3.5 nothing happens. Example: a car at 2.7 loses tyres 2 and 3 only, and a
    ''' car at 2.5 loses tyres 2 to 5.
    ''' </summary>
    Public Sub DeflateTyresInArea(ByVal p As Vector3)
        For Each cv In World.GetVehicles(p, 5.0F)
            If cv.Position.DistanceTo2D(p) > 3.5F Then
                DeflateTyres(cv, 0)
                DeflateTyres(cv, 1)
            ElseIf cv.Position.DistanceTo2D(p) < 2.8F Then
                DeflateTyres(cv, 2)
                DeflateTyres(cv, 3)
                If cv.Position.DistanceTo2D(p) < 2.6F Then
                    DeflateTyres(cv, 4)
                    DeflateTyres(cv, 5)
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Tyre indices outside 0 to 5 are ignored rather than passed to the native.
    ''' </summary>
    Public Sub DeflateTyres(ByVal v As Vehicle, ByVal t As Integer)
        If t <= 5 AndAlso t >= 0 Then
            Native.Function.Call("BURST_CAR_TYRE", v, t)
        End If
    End Sub

    ''' <summary>
    ''' Clears the ped's current tasks and makes it ignore ambient events and keep the next task it
    ''' is given. Call it before assigning a task that must not be interrupted.
    ''' </summary>
    Public Sub SetPed(ByVal ped As Ped)
        ped.BlockPermanentEvents = True
        ped.Task.ClearAll()
        ped.Task.AlwaysKeepTask = True
    End Sub

    ''' <summary>
    ''' Returns an integer from minimumvalue to minimumvalue + range - 1, because Rnd() lies in [0,
    ''' 1) and Int rounds down. Example: range 2, minimum 1 and Rnd() 0.6 give Int(2.2) = 2.
    ''' Randomize reseeds from the system timer on every call. The function has no declared type, so
    ''' callers receive an Object.
    ''' </summary>
    Public Function GenerateRandomValue(ByVal range As Integer, ByVal minimumvalue As Integer) 'use this to generate a random number
        Randomize()
        Dim generatedvalue As Integer = Int(Rnd() * range + minimumvalue)
        Return generatedvalue
    End Function

    ''' <summary>
    ''' Sends amount armoured response vehicles toward the player. Each unit borrows a normal backup
    ''' car from CreateRandomBackupCopsReturnDriver only to get a road position and heading. It then
    ''' deletes that car and its crew and puts a POLPATRIOT with two M_Y_Swat peds in its place. The
    ''' two branches differ only when GlobalVars.ELSInstalled is set: that branch switches off the
    ''' borrowed car's siren and waits 250 before deleting it, and it keeps its own retry count.
    ''' </summary>
    Public Sub CreateNooseBackup(ByVal amount As Integer, ByVal target As Vector3)
        Dim pos As Vector3
        Dim failCount As Integer
        Dim failCountEls As Integer
        If GlobalVars.ELSInstalled = False Then
            For x As Integer = 0 To amount - 1
                Try
                    Dim modelSwat As New Model("M_Y_Swat")
                    Dim modelPatriot As New Model("POLPATRIOT")
                    Dim copDriver As Ped = Nothing
                    Dim copPassenger As Ped = Nothing
                    Dim copCar As Vehicle = Nothing
                    ' The target argument is replaced on each pass, by the waypoint if one is set
                    ' and otherwise by the player's position. It is then moved to whichever of the
                    ' nearest pavement node or street node is closer.
                    If Exists(Game.GetWaypoint()) Then
                        target = Game.GetWaypoint().Position
                        If World.GetNextPositionOnPavement(target).DistanceTo(target) < World.GetNextPositionOnStreet(target).DistanceTo(target) Then
                            target = World.GetNextPositionOnPavement(target)
                        Else
                            target = World.GetNextPositionOnStreet(target)
                        End If
                    Else
                        target = Game.LocalPlayer.Character.Position
                        If World.GetNextPositionOnPavement(target).DistanceTo(target) < World.GetNextPositionOnStreet(target).DistanceTo(target) Then
                            target = World.GetNextPositionOnPavement(target)
                        Else
                            target = World.GetNextPositionOnStreet(target)
                        End If
                    End If
                    CreateRandomBackupCopsReturnDriver(1, target, copCar, copDriver, copPassenger)
                    ' All three entities must exist. If the borrowed car failed to spawn, this
                    ' unit is skipped with no retry and the loop moves on.
                    If Exists(copCar) AndAlso Exists(copDriver) AndAlso Exists(copPassenger) Then
                        ' Position and heading are read before the deletions, so the replacement
                        ' stands where the borrowed car did.
                        Dim pos2 As Vector3 = copCar.Position
                        Dim heading As Single = copCar.Heading
                        copCar.Delete()
                        copDriver.Delete()
                        copPassenger.Delete()
                        copCar = World.CreateVehicle(modelPatriot, pos2)
                        If Exists(copCar) Then
                            copCar.Heading = heading
                            ' Both crew members are created at the car's position and then warped
                            ' into their seats, driver first.
                            copDriver = World.CreatePed(modelSwat, copCar.Position, RelationshipGroup.Cop)
                            copPassenger = World.CreatePed(modelSwat, copCar.Position, RelationshipGroup.Cop)
                            If Exists(copDriver) AndAlso Exists(copPassenger) Then
                                setupswatcop(copDriver)
                                setupswatcop(copPassenger)
                                copDriver.WarpIntoVehicle(copCar, VehicleSeat.Driver)
                                copPassenger.WarpIntoVehicle(copCar, VehicleSeat.RightFront)
                                Dim driverSequence As TaskSequence = New TaskSequence()
                                ' The driver drives to the player, gets out, switches to the rifle
                                ' and then wanders. The passenger gets no task of its own.
                                driverSequence.AddTask.DriveTo(Player.Character, 20.0F, False, True)
                                driverSequence.AddTask.LeaveVehicle()
                                driverSequence.AddTask.SwapWeapon(Weapon.AssaultRifle_M4)
                                driverSequence.AddTask.WanderAround()
                                copDriver.Task.PerformSequence(driverSequence)
                                copDriver.Task.AlwaysKeepTask = False
                                copDriver.BlockPermanentEvents = False
                                copCar.SirenActive = True
                                copCar.AllowSirenWithoutDriver = False
                                ' The value is 0 or 1, so the dispatch report plays about half the
                                ' time.
                                Dim cop911call As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(2, 0)
                                If cop911call = 1 Then
                                    Native.Function.Call("TRIGGER_POLICE_REPORT", "SCRIPTED_REPORTS_DISPATCH_BACKUP")
                                End If
                                ObjectVars.lcpdFunc.AddOneToNOOOSECallouts()
                                ' Each entity is handed to DeletionList, so it is cleaned up later
                                ' instead of staying in the world.
                                LCPD.DeletionList.Add(copCar, 250.0F, pos, True, 35)
                                LCPD.DeletionList.Add(copDriver, 250.0F, pos, True, 35)
                                LCPD.DeletionList.Add(copPassenger, 250.0F, pos, True, 35)
                            Else
                                ' If the crew failed to spawn, the car is removed and the whole
                                ' call ends, so any remaining units are not created.
                                If Exists(copCar) Then copCar.Delete()
                                Exit Sub
                            End If
                        Else
                            ' Lowering x repeats this unit on the next pass. failCount caps the
                            ' retries at 25 times amount, so a spot that never works cannot loop
                            ' forever. Example: with amount 2, the call stops after the 51st
                            ' failure.
                            x = x - 1
                            failCount = failCount + 1
                            target = target.Around(5.0F)
                            Game.WaitInCurrentScript(50)
                            If failCount > 25 * amount Then Exit Sub
                        End If
                    End If
                Catch ex As System.Exception
                    ' Exceptions are logged per unit under BACKUP, and the loop goes on with the
                    ' next unit.
                    AppendLog("ERROR: " + ex.ToString, "BACKUP")
                End Try
            Next
        Else
            For x As Integer = 0 To amount - 1
                Try
                    Dim modelSwat As New Model("M_Y_Swat")
                    Dim modelPatriot As New Model("POLPATRIOT")
                    Dim copDriver As Ped = Nothing
                    Dim copPassenger As Ped = Nothing
                    Dim copCar As Vehicle = Nothing

                    If Exists(Game.GetWaypoint()) Then
                        target = Game.GetWaypoint().Position
                        If World.GetNextPositionOnPavement(target).DistanceTo(target) < World.GetNextPositionOnStreet(target).DistanceTo(target) Then
                            target = World.GetNextPositionOnPavement(target)
                        Else
                            target = World.GetNextPositionOnStreet(target)
                        End If
                    Else
                        target = Game.LocalPlayer.Character.Position
                        If World.GetNextPositionOnPavement(target).DistanceTo(target) < World.GetNextPositionOnStreet(target).DistanceTo(target) Then
                            target = World.GetNextPositionOnPavement(target)
                        Else
                            target = World.GetNextPositionOnStreet(target)
                        End If
                    End If
                    CreateRandomBackupCopsReturnDriver(1, target, copCar, copDriver, copPassenger)
                    If Exists(copCar) AndAlso Exists(copDriver) AndAlso Exists(copPassenger) Then
                        Dim pos2 As Vector3 = copCar.Position
                        Dim heading As Single = copCar.Heading
                        ' Switching off the siren and waiting 250 before the borrowed car is
                        ' deleted is the one step this branch adds.
                        copCar.SirenActive = False
                        Wait(250)
                        copCar.Delete()
                        copDriver.Delete()
                        copPassenger.Delete()
                        copCar = World.CreateVehicle(modelPatriot, pos2)
                        If Exists(copCar) Then
                            copCar.Heading = heading
                            copDriver = World.CreatePed(modelSwat, copCar.Position, RelationshipGroup.Cop)
                            copPassenger = World.CreatePed(modelSwat, copCar.Position, RelationshipGroup.Cop)
                            If Exists(copDriver) AndAlso Exists(copPassenger) Then
                                setupswatcop(copDriver)
                                setupswatcop(copPassenger)
                                copDriver.WarpIntoVehicle(copCar, VehicleSeat.Driver)
                                copPassenger.WarpIntoVehicle(copCar, VehicleSeat.RightFront)
                                Dim driverSequence As TaskSequence = New TaskSequence()
                                driverSequence.AddTask.DriveTo(Player.Character, 20.0F, False, True)
                                driverSequence.AddTask.LeaveVehicle()
                                driverSequence.AddTask.SwapWeapon(Weapon.AssaultRifle_M4)
                                driverSequence.AddTask.WanderAround()
                                copDriver.Task.PerformSequence(driverSequence)
                                copDriver.Task.AlwaysKeepTask = False
                                copDriver.BlockPermanentEvents = False
                                copCar.SirenActive = True
                                copCar.AllowSirenWithoutDriver = False
                                Dim cop911call As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(2, 0)
                                If cop911call = 1 Then
                                    Native.Function.Call("TRIGGER_POLICE_REPORT", "SCRIPTED_REPORTS_DISPATCH_BACKUP")
                                End If
                                ObjectVars.lcpdFunc.AddOneToNOOOSECallouts()
                                LCPD.DeletionList.Add(copCar, 250.0F, pos, True, 35)
                                LCPD.DeletionList.Add(copDriver, 250.0F, pos, True, 35)
                                LCPD.DeletionList.Add(copPassenger, 250.0F, pos, True, 35)
                            Else
                                If Exists(copCar) Then copCar.Delete()
                                Exit Sub
                            End If
                        Else
                            ' Same retry rule as the other branch, counted in failCountEls.
                            x = x - 1
                            failCountEls = failCountEls + 1
                            target = target.Around(5.0F)
                            Game.WaitInCurrentScript(50)
                            If failCountEls > 25 * amount Then Exit Sub
                        End If
                    End If
                Catch ex As System.Exception
                    AppendLog("ERROR: " + ex.ToString, "BACKUP")
                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Overload that aims at the player's position. On its first attempt the main overload replaces
    ''' the target anyway.
    ''' </summary>
    Public Sub CreateRandomBackupCops(ByVal amount As Integer)
        CreateRandomBackupCops(amount, Game.LocalPlayer.Character.Position)
    End Sub
    ''' <summary>
    ''' Reads HARDCORE from the OTHER section of the script settings, defaulting to False when the
    ''' key is absent.
    ''' </summary>
    Public Function IsHardcoreMode()
        Dim hardcoreCheck As Boolean = Settings.GetValueBool("HARDCORE", "OTHER", False)
        If hardcoreCheck Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Spawns amount standard patrol cars whose crews drive to the target and get out, using the
    ''' game's emergency-service native. A failed spawn is retried with the target moved within 5
    ''' units, with at most 25 times amount failures for the whole call.
    ''' </summary>
    Public Sub CreateRandomBackupCops(ByVal amount As Integer, ByVal target As Vector3)
        Dim i As Integer

        For x As Integer = 0 To amount - 1
            Try
                ' Pointers built from a Type serve as output slots that the native fills with the
                ' created handles.
                Dim copCarPointer As Native.Pointer = GetType(Vehicle)  'Code can be shortened a lot, but DO NOT create copdriver and copbuddy var's. This will cause a crash!
                Dim copDriverPointer As Native.Pointer = GetType(Ped)
                Dim copBuddyPointer As Native.Pointer = GetType(Ped)
                ' 0 or 1 picks POLICE or POLICE2 with equal odds.
                Dim bckMdl As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(2, 0)
                Dim spawnerModel As Integer
                If bckMdl = 0 Then
                    spawnerModel = New Model("POLICE").Hash
                Else
                    spawnerModel = New Model("POLICE2").Hash
                End If

                Dim ncCreated As Boolean = False
                If Exists(Game.GetWaypoint()) Then
                    ' While no attempt has failed (i = 0), the target is reset to the waypoint, or
                    ' to the player below. After a failure the nudged target is kept, so later
                    ' units start near the last nudged point.
                    If i = 0 Then target = Game.GetWaypoint().Position
                    ' Uses the pavement node when it is closer to the target than the street node,
                    ' and the street node otherwise.
                    If World.GetNextPositionOnPavement(target).DistanceTo(target) < World.GetNextPositionOnStreet(target).DistanceTo(target) Then
                        Native.Function.Call("REQUEST_MODEL", spawnerModel)
                        ncCreated = Native.Function.Call(Of Boolean)("CREATE_EMERGENCY_SERVICES_CAR_THEN_WALK", spawnerModel, World.GetNextPositionOnPavement(target).X, World.GetNextPositionOnPavement(target).Y, World.GetNextPositionOnPavement(target).Z, copCarPointer, copDriverPointer, copBuddyPointer)
                    Else
                        Native.Function.Call("REQUEST_MODEL", spawnerModel)
                        ncCreated = Native.Function.Call(Of Boolean)("CREATE_EMERGENCY_SERVICES_CAR_THEN_WALK", spawnerModel, World.GetNextPositionOnStreet(target).X, World.GetNextPositionOnStreet(target).Y, World.GetNextPositionOnStreet(target).Z, copCarPointer, copDriverPointer, copBuddyPointer)
                    End If
                Else
                    If i = 0 Then target = Game.LocalPlayer.Character.Position
                    If World.GetNextPositionOnPavement(target).DistanceTo(target) < World.GetNextPositionOnStreet(target).DistanceTo(target) Then
                        Native.Function.Call("REQUEST_MODEL", spawnerModel)
                        ncCreated = Native.Function.Call(Of Boolean)("CREATE_EMERGENCY_SERVICES_CAR_THEN_WALK", spawnerModel, World.GetNextPositionOnPavement(target).X, World.GetNextPositionOnPavement(target).Y, World.GetNextPositionOnPavement(target).Z, copCarPointer, copDriverPointer, copBuddyPointer)
                    Else
                        Native.Function.Call("REQUEST_MODEL", spawnerModel)
                        ncCreated = Native.Function.Call(Of Boolean)("CREATE_EMERGENCY_SERVICES_CAR_THEN_WALK", spawnerModel, World.GetNextPositionOnStreet(target).X, World.GetNextPositionOnStreet(target).Y, World.GetNextPositionOnStreet(target).Z, copCarPointer, copDriverPointer, copBuddyPointer)
                    End If
                End If
                If Not ncCreated Then
                    ' Same retry pattern as CreateNooseBackup: x is lowered to repeat this unit,
                    ' the target moves, and the script waits 50 before trying again.
                    x = x - 1
                    i = i + 1
                    target = target.Around(5.0F)
                    Game.WaitInCurrentScript(50)
                    If i > 25 * amount Then Exit Sub
                    Continue For
                Else
                    ' The dispatch report plays about half the time. This overload never reads
                    ' back the spawned handles.
                    Dim cop911call As Integer = ObjectVars.lcpdFunc.GenerateRandomValue(2, 0)
                    If cop911call = 1 Then
                        Native.Function.Call("TRIGGER_POLICE_REPORT", "SCRIPTED_REPORTS_DISPATCH_BACKUP")
                    End If
                End If
            Catch ex As System.Exception
                AppendLog("ERROR: " + ex.ToString, "BACKUP")
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Overload that spawns at the player's current position.
    ''' </summary>
    Public Sub CreateRandomBackupCopsReturnDriver(ByVal amount As Integer, ByRef copCar As Vehicle, ByRef copDriver As Ped, ByRef copPassenger As Ped)
        CreateRandomBackupCopsReturnDriver(amount, Game.LocalPlayer.Character.Position, copCar, copDriver, copPassenger)
    End Sub

    ''' <summary>
    ''' Spawns police cars at exactly the target with the driver-returning native and hands back the
    ''' car and its two peds through the ByRef arguments. With amount above 1, only the last unit is
    ''' returned. If every attempt fails, the ByRef arguments keep the values the caller passed in,
    ''' so callers test them with Exists.
    ''' </summary>
    Public Sub CreateRandomBackupCopsReturnDriver(ByVal amount As Integer, ByVal target As Vector3, ByRef copCar As Vehicle, ByRef copDriver As Ped, ByRef copPassenger As Ped)
        Dim i As Integer = 0

        For x As Integer = 0 To amount - 1
            Dim copCarPointer As Native.Pointer = GetType(Vehicle)
            Dim copDriverPointer As Native.Pointer = GetType(Ped)
            Dim copBuddyPointer As Native.Pointer = GetType(Ped)
            ' This method always uses the basic police car model, unlike CreateRandomBackupCops,
            ' which picks between two.
            Dim spawnerModel As Integer = Model.BasicPoliceCarModel.Hash
            Native.Function.Call("REQUEST_MODEL", spawnerModel)
            ' There is no snapping to pavement or street: the native gets the raw target, and
            ' retries nudge it by up to 5 units.
            Dim ncCreated As Boolean = Native.Function.Call(Of Boolean)("CREATE_EMERGENCY_SERVICES_CAR_RETURN_DRIVER", spawnerModel, target.X, target.Y, target.Z, copCarPointer, copDriverPointer, copBuddyPointer)
            If Not ncCreated Then
                x = x - 1
                i = i + 1
                target = target.Around(5.0F)
                Game.WaitInCurrentScript(50)
                If i > 25 * amount Then Exit Sub
                Continue For
            Else

                ' The filled pointers are read back as Native.Parameter values and cast to the
                ' entity types.
                copCar = CType(CType(copCarPointer, Native.Parameter).Value, Vehicle)
                copDriver = CType(CType(copDriverPointer, Native.Parameter).Value, Ped)
                copPassenger = CType(CType(copBuddyPointer, Native.Parameter).Value, Ped)

                ' The siren and forced lights are switched on, and the backup statistic is sent.
                Native.Function.Call("SWITCH_CAR_SIREN", copCar, 1)
                Native.Function.Call("FORCE_CAR_LIGHTS", copCar, 2)
                ObjectVars.lcpdFunc.AddOneToBackupCount()
            End If
            'dont delete the vehicle and replace it a 2nd or even 3rd time... i deleted this to get the backup cops to spawn the lightbar a 2e time and that gave unwanted results.
        Next

    End Sub

    ''' <summary>
    ''' Acts only when p is the driver of c. It clears p's tasks, gives it a car mission with cp as
    ''' the other vehicle, and then flags c as a convoy car.
    ''' </summary>
    Public Sub SetConvoyPartner(ByVal p As Ped, ByVal c As Vehicle, ByVal cp As Vehicle)
        If c.GetPedOnSeat(VehicleSeat.Driver) = p Then
            p.Task.ClearAll()
            Native.Function.Call("TASK_CAR_MISSION", p, c, cp, 12, 40.0F, 1, 1, 1)
            Native.Function.Call("MARK_CAR_AS_CONVOY_CAR", c)
        End If
    End Sub

    ''' <summary>
    ''' Puts the ped in the Criminal group, wanted by police, willing to fight from and with cars,
    ''' and marked as an enemy. It also respects the Criminal group, so criminals do not fight each
    ''' other.
    ''' </summary>
    Public Sub setupcriminal(ByVal ped As Ped)
        If Exists(ped) Then
            ped.RelationshipGroup = RelationshipGroup.Criminal
            ped.WantedByPolice = True
            ped.WillDoDrivebys = True
            ped.WillUseCarsInCombat = True
            ped.WillFlyThroughWindscreen = True
            ped.SetPathfinding(True, True, True)

            ped.Enemy = True
            ped.ChangeRelationship(RelationshipGroup.Criminal, Relationship.Respect)
        End If
    End Sub

    ''' <summary>
    ''' Queues text for the 500 by 500 box drawn in drawtext_PFD. Nothing shows until the next Tick
    ''' moves the state to 2, and the box then stays until the following Tick, duration milliseconds
    ''' later. A second call made before then replaces the text.
    ''' </summary>
    Public Sub DrawText(ByVal text As String, ByVal duration As Integer)
        LCPDdrawduration = duration
        LCPDdrawtext = text
        LCPDdrawswitch = 1
    End Sub

    ''' <summary>
    ''' The mod's start, on this script's first tick. lcpdFunc is set here, not in New, because
    ''' CSharp's medic backup may create another Functions, which never ticks.
    ''' </summary>
    Private Sub StartUp()
        ObjectVars.lcpdFunc = Me
        GlobalVars.Hardcore = IsHardcoreMode()
        GlobalVars.sylaliaServicesUsername = Settings.GetValueString("USERNAME", "SERVICES", "")
        GlobalVars.sylaliaServicesPassword = Settings.GetValueString("PASSWORD", "SERVICES", "")
        GlobalVars.sylaliaServicesEnabled = Settings.GetValueBool("ENABLED", "SERVICES", False)
        Callouts.enabled = Settings.GetValueBool("CALLOUTS", "OTHER", True)
        ' Uses And, not AndAlso, so all four tables are loaded even when an earlier one fails. The
        ' flag is True only when every loader returns 0, and getSpawnCoordWithinDistance returns 1
        ' without searching otherwise.
        GlobalVars.spawnCoordsLoadSuccess = loadcoordsfromresources(1, GlobalVars.spawnCoordsBroker, GlobalVars.spawnHeadingBroker) = 0 And loadcoordsfromresources(2, GlobalVars.spawnCoordsAlderney, GlobalVars.spawnHeadingAlderney) = 0 And loadcoordsfromresources(3, GlobalVars.spawnCoordsAlgonquin, GlobalVars.spawnHeadingAlgonquin) = 0 And loadcoordsfromresources(4, GlobalVars.spawnCoordsBohan, GlobalVars.spawnHeadingBohan) = 0
        Statistics.prepareStatistics()
        ' The ban check is sent even when the services setting is off, because SylaLiaServicesCall
        ' always lets the "banned" variable through.
        CheckBanned()
    End Sub

    ''' <summary>
    ''' Interval is reset to 2000 on every tick, so only the tick that moves the state from 1 to 2
    ''' uses the caller's duration. Example: DrawText("x", 5000) is picked up within about 2000 ms
    ''' and shown for 5000 ms; the next tick then clears it and puts the interval back at 2000.
    ''' </summary>
    Private Sub drawtext_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Tick
        ' StartUp sets lcpdFunc to Me, so this runs once per instance unless another instance
        ' replaces the reference.
        If ObjectVars.lcpdFunc IsNot Me Then StartUp()
        Interval = 2000

        If LCPDdrawswitch = 1 Then
            Interval = LCPDdrawduration
            LCPDdrawswitch = 2
        ElseIf LCPDdrawswitch = 2 Then
            LCPDdrawswitch = 0
        End If

    End Sub

    ''' <summary>
    ''' Draws the box and then the text on every frame while the state is 2. The rectangle is drawn
    ''' first, so the text appears over it.
    ''' </summary>
    Private Sub drawtext_PFD(ByVal sender As Object, ByVal e As GTA.GraphicsEventArgs) Handles MyBase.PerFrameDrawing
        If LCPDdrawswitch = 2 Then
            e.Graphics.DrawRectangle(5.0F, 5.0F, 500.0F, 500.0F, System.Drawing.Color.DarkSlateGray)
            Dim t As New System.Drawing.RectangleF(5.0F, 5.0F, 500.0F, 500.0F)
            e.Graphics.DrawText(LCPDdrawtext, t)
        End If
    End Sub

    Public Sub musicr()
        playaudio("\scripts\LCPDFR\Audio\MP.wav")
    End Sub
    ''' <summary>
    ''' Routes a right press to the active menu: the skin menu when Action_Duty.skin is set,
    ''' otherwise the car menu when Action_Duty.car is set. The Boolean results are stored only to
    ''' be discarded.
    ''' </summary>
    Public Sub ToggleRight()

        If Action_Duty.skin Then
            Action_Duty.trashvar = ObjectVars.lcpdFunc.selectCop("right")
        ElseIf Action_Duty.car Then
            Action_Duty.trashvar = ObjectVars.lcpdFunc.selectCar("right")
        End If
    End Sub

    ''' <summary>
    ''' Plays the cuffed idle clip on the upper body only, so the ped can still walk. REQUEST_ANIMS
    ''' is issued just before the task every time.
    ''' </summary>
    Public Sub CuffPed(ByVal ped As Ped)
        If Exists(ped) Then
            Native.Function.Call("REQUEST_ANIMS", "move_m@h_cuffed")
            Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", ped, "idle", "move_m@h_cuffed", 4.0, True, 0, 0, 0, -1)
        End If

    End Sub

    ''' <summary>
    ''' Same clip and call as CuffPed, but with the fifth argument False instead of True.
    ''' </summary>
    Public Sub Uncuff(ByVal ped As Ped)
        If Exists(ped) Then
            Native.Function.Call("REQUEST_ANIMS", "move_m@h_cuffed")
            Native.Function.Call("TASK_PLAY_ANIM_SECONDARY_UPPER_BODY", ped, "idle", "move_m@h_cuffed", 4.0, False, 0, 0, 0, -1)
        End If

    End Sub
    ''' <summary>
    ''' Mirror of ToggleRight for left presses.
    ''' </summary>
    Public Sub ToggleLeft()

        If Action_Duty.skin Then
            Action_Duty.trashvar = ObjectVars.lcpdFunc.selectCop("left")
        ElseIf Action_Duty.car Then
            Action_Duty.trashvar = ObjectVars.lcpdFunc.selectCar("left")
        End If

    End Sub
    ''' <summary>
    ''' Moves from choosing a skin to choosing a car, but only once a skin has been chosen. After
    ''' this, ToggleRight and ToggleLeft drive selectCar.
    ''' </summary>
    Public Sub ToggleCar()
        If Action_Duty.copModelChosen = True Then
            Action_Duty.car = True
            Action_Duty.skin = False
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "~y~[INFO]~w~ Use the left/right arrow keys to select a car model.", 5000, 1)
        End If
    End Sub

    ''' <summary>
    ''' Finishes the duty menu once both a skin and a car have been chosen. It returns the player to
    ''' the saved position, moves the chosen car to the nearest street, seats the player, clears the
    ''' menu flags and equips the player, then runs a timed welcome sequence. The waits block this
    ''' script's ticks for about 10 seconds, or 15 when a partner is taken.
    ''' </summary>
    Public Sub ToggleOff()

        If Action_Duty.copModelChosen = True AndAlso Action_Duty.copCarChosen = True Then
            Dim playerPed As Ped = Player.Character

            ' OnDuty = 1 is the state that SpawnPartner checks before doing anything.
            GlobalVars.OnDuty = 1
            playerPed.Position = Action_Duty.savepos
            Player.CanControlCharacter = True

            Native.Function.Call("SET_CAMERA_CONTROLS_DISABLED_WITH_PLAYER_CONTROLS", 1)
            ' The preview car was left at the station, so it is moved to the street node nearest
            ' the player's restored position before the player is seated.
            Action_Duty.pcopcar.Position = World.GetNextPositionOnStreet(Player.Character.Position)
            Action_Duty.pcopcar.PlaceOnNextStreetProperly()

            playerPed.WarpIntoVehicle(Action_Duty.pcopcar, VehicleSeat.Driver)
            Action_Duty.bnopolice = True
            Action_Duty.copCarChosen = False
            Action_Duty.copModelChosen = False
            Action_Duty.car = False
            Action_Duty.skin = False

            playerPed.Armor = 100
            playerPed.Weapons.Glock.Ammo = 200
            playerPed.Weapons.BaseballBat.Ammo = 51
            ' Makes the player friendly toward the Cop group; setupcop already makes cops
            ' companions of the player.
            playerPed.ChangeRelationship(RelationshipGroup.Cop, Relationship.Companion)

            If Exists(playerPed.CurrentVehicle) Then 'this is to fix the speed issue with the dodge police car
                CorrectComponents(playerPed.CurrentVehicle)
            End If
            Game.WaitInCurrentScript(2000)
            ObjectVars.lcpdFunc.DisplayMessage("help", "Press ~INPUT_TEXT_CHAT_Y~ to have a partner assist you.", 5000, True)
            ' Opens the window in which TogglePartner will spawn a partner. The window stays open
            ' until TogglePartner clears this flag.
            GlobalVars.PartnerDec = True

            Game.WaitInCurrentScript(8000)

            ' If the flag has been cleared during the 8000 wait, as TogglePartner does, a further
            ' 5000 is waited before the rest runs.
            If GlobalVars.PartnerDec = False Then
                Game.WaitInCurrentScript(5000)
            End If
            World.UnlockAllIslands()
            Native.Function.Call("CLEAR_NEWS_SCROllBAR")
            Native.Function.Call("ADD_STRING_TO_NEWS_SCROllBAR", "WELCOME TO THE LCPD FIRST RESPONSE MOD VERSION " & GlobalVars.LCPDVersion & "! -- ")
            Native.Function.Call("ADD_STRING_TO_NEWS_SCROllBAR", "DEVELOPED BY GARROBEX MEDIA. -- ")
            Native.Function.Call("ADD_STRING_TO_NEWS_SCROllBAR", "THIS IS LCPDFR VERSION " & GlobalVars.LCPDVersion & " " & ReturnBetaTest() & ". -- ")
            Native.Function.Call("ADD_STRING_TO_NEWS_SCROllBAR", "Visit the OFFICIAL LCPDFR web site at www.policemod.example -- ")
            Native.Function.Call("ADD_STRING_TO_NEWS_SCROllBAR", "Want to get involved with LCPDFR?  visit www.policemod.example for details. -- ")
            Native.Function.Call("ADD_STRING_TO_NEWS_SCROllBAR", "THIS IS LCPDFR VERSION " & GlobalVars.LCPDVersion & " " & ReturnBetaTest() & ". -- ")
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "You're now an on duty police officer", 5000, 1)
            GlobalVars.DutyReady = True
            ' The IsNothing checks add each HUD item only once, so going on duty again does not
            ' stack duplicate text.
            If IsNothing(versionText) Then
                versionText = TextDraw.AddText("LCPD First Response Mod V" & GlobalVars.LCPDVersion, 0.73F, 0.965F, System.Drawing.Color.Tan, Nothing, True)
            End If
            ' A developer build takes precedence over a beta build for the red label.
            If GlobalVars.LCPDIsDev = True Then
                If IsNothing(betaText) Then
                    betaText = TextDraw.AddText("Developer build.", 0.73F, 0.935F, System.Drawing.Color.Red, Nothing, True)
                End If
            ElseIf GlobalVars.LCPDIsBeta = True Then
                If IsNothing(betaText) Then
                    betaText = TextDraw.AddText("Beta testing build.", 0.73F, 0.935F, System.Drawing.Color.Red, Nothing, True)
                End If
            End If
            ' updateText is created before the worker is queued, because updateTextShow writes to
            ' it from the thread pool.
            If SylaLiaServicesEnabled() Then
                If IsNothing(updateText) Then
                    updateText = TextDraw.AddText("", 0.73F, 0.915F, System.Drawing.Color.Red, New GTA.Font(0.02F, FontScaling.ScreenUnits), True)
                End If
                ' The update check runs off the game thread, so the web request does not stall the
                ' script.
                ThreadPool.QueueUserWorkItem(AddressOf updateTextShow)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Thread-pool worker that asks the update server for the latest version string, sending this
    ''' version and whether it is a beta. It shows the reply in updateText when the reply differs
    ''' from GlobalVars.LCPDVersion. The whole response body is compared, so any extra characters in
    ''' the reply count as a difference. Network and other errors are logged under UPDATECHECK.
    ''' </summary>
    Public Sub updateTextShow(ByVal threadData As Object)
        Try
            Dim updateQuery As String = "check.php?version=" & GlobalVars.LCPDVersion
            If GlobalVars.LCPDIsBeta Then
                updateQuery = updateQuery & "&beta=yes"
            Else
                updateQuery = updateQuery & "&beta=no"
            End If

            Dim webRequest As WebRequest = WebRequest.Create("http://update.policemod.example/" + updateQuery)
            ' GetResponse blocks this worker thread, not the game thread, until the reply arrives.
            Dim webResponse As WebResponse = webRequest.GetResponse()
            Dim webStream As System.IO.StreamReader = New System.IO.StreamReader(webResponse.GetResponseStream())
            Dim latestUpdate As String = webStream.ReadToEnd()
            webResponse.Close()
            If latestUpdate <> GlobalVars.LCPDVersion Then
                updateText.Text = "A new version is available: " + latestUpdate
            End If
        Catch ex As Exception
            ObjectVars.lcpdFunc.AppendLog(ex.ToString, "UPDATECHECK")
        End Try
    End Sub

    ''' <summary>
    ''' Suffix used in the news text: "BETA" for beta builds, otherwise an empty string.
    ''' </summary>
    Public Function ReturnBetaTest() As String
        If GlobalVars.LCPDIsBeta Then
            Return "BETA"
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Spawns one partner only while the prompt from ToggleOff is open. Clearing PartnerDec closes
    ''' the prompt and also makes ToggleOff wait the extra 5000.
    ''' </summary>
    Public Sub TogglePartner()
        If GlobalVars.PartnerDec = True Then
            SpawnPartner()
            GlobalVars.PartnerDec = False
            ObjectVars.lcpdFunc.DisplayMessage("info", "Your partner is now assisting you.", 2000, True)
        End If
    End Sub
    ''' <summary>
    ''' Makes the ped flee from the player with no time limit and marks it as a criminal, wanted by
    ''' police and a priority target. It then calls Wanted, so nearby cops go after it.
    ''' </summary>
    Public Sub InitiateFootPursuit(ByVal ped As Ped)
        If Exists(ped) Then
            ped.Task.ClearAll()
            ped.SayAmbientSpeech("GENERIC_FUCK_OFF")
            ped.Task.FleeFromChar(Player.Character, True, -1)

            ped.Enemy = True
            ped.WantedByPolice = True
            ped.RelationshipGroup = RelationshipGroup.Criminal
            ped.SetPathfinding(True, True, True)
            ped.ChangeRelationship(RelationshipGroup.Criminal, Relationship.Respect)
            ped.PriorityTargetForEnemies = True
            ped.RelationshipGroup = RelationshipGroup.Criminal
            ped.RelationshipGroup = RelationshipGroup.Criminal

            Wanted(ped)
        End If
    End Sub

    ''' <summary>
    ''' Marks the ped as wanted and sets every cop model within 50 units, other than the player, to
    ''' fight it and to hate the Criminal group. Cops are found with IsCop, so only listed models
    ''' respond.
    ''' </summary>
    Public Sub Wanted(ByVal ped As Ped)
        If Exists(ped) Then
            ped.RelationshipGroup = RelationshipGroup.Criminal
            ped.WantedByPolice = True
            For Each m As Ped In World.GetPeds(ped.Position, 50.0F)
                If m <> Player.Character Then
                    If ObjectVars.lcpdFunc.IsCop(m.Model) Then
                        m.Task.FightAgainst(ped)
                        m.ChangeRelationship(RelationshipGroup.Criminal, Relationship.Hate)
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Gives an on-duty player a partner that matches the player's model, placed in a passenger
    ''' seat of the player's last vehicle. Listed models spawn a copy of themselves and get setupcop
    ''' or setupswatcop; any other model falls back to the game's emergency-service native. Nothing
    ''' happens unless GlobalVars.OnDuty is 1.
    ''' </summary>
    Public Sub SpawnPartner()
        If GlobalVars.OnDuty = 1 Then
            Dim group As Group = Player.Group
            ' These settings apply to the player's group. Only the fallback branch below adds the
            ' partner to the group.
            group.FollowStatus = 1
            group.FormationSpacing = 3.5F
            group.Formation = 5
            If Player.Model = "M_M_FBI" Then
                ' The partner is created within 10 units of the last vehicle, in the Cop group,
                ' before being warped into the car.
                GlobalVars.partner = World.CreatePed("M_M_FBI", Player.LastVehicle.Position.Around(10.0F), RelationshipGroup.Cop)
                If Exists(GlobalVars.partner) Then
                    ObjectVars.lcpdFunc.setupcop(GlobalVars.partner)
                    GlobalVars.partner.WillUseCarsInCombat = True
                    GlobalVars.partner.WillFlyThroughWindscreen = True
                    GlobalVars.partner.WarpIntoVehicle(Player.LastVehicle, VehicleSeat.AnyPassengerSeat)
                    GlobalVars.partner.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                End If
            ElseIf Player.Model = "M_Y_SWAT" Then
                GlobalVars.partner = World.CreatePed("M_Y_SWAT", Player.LastVehicle.Position.Around(10.0F), RelationshipGroup.Cop)
                If Exists(GlobalVars.partner) Then
                    GlobalVars.partner.WarpIntoVehicle(Player.LastVehicle, VehicleSeat.AnyPassengerSeat)
                    ObjectVars.lcpdFunc.setupswatcop(GlobalVars.partner)
                    GlobalVars.partner.WillUseCarsInCombat = True
                    GlobalVars.partner.WillFlyThroughWindscreen = True
                    GlobalVars.partner.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                End If
            ElseIf Player.Model = "M_Y_NHELIPILOT" Then
                GlobalVars.partner = World.CreatePed("M_Y_NHELIPILOT", Player.LastVehicle.Position.Around(10.0F), RelationshipGroup.Cop)
                If Exists(GlobalVars.partner) Then
                    GlobalVars.partner.WarpIntoVehicle(Player.LastVehicle, VehicleSeat.AnyPassengerSeat)
                    ObjectVars.lcpdFunc.setupswatcop(GlobalVars.partner)
                    GlobalVars.partner.WillUseCarsInCombat = True
                    GlobalVars.partner.WillFlyThroughWindscreen = True
                    GlobalVars.partner.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                End If
            ElseIf Player.Model = "M_Y_COP_TRAFFIC" Then
                GlobalVars.partner = World.CreatePed("M_Y_COP_TRAFFIC", Player.LastVehicle.Position.Around(10.0F), RelationshipGroup.Cop)
                If Exists(GlobalVars.partner) Then
                    GlobalVars.partner.WarpIntoVehicle(Player.LastVehicle, VehicleSeat.AnyPassengerSeat)
                    ObjectVars.lcpdFunc.setupcop(GlobalVars.partner)
                    GlobalVars.partner.WillUseCarsInCombat = True
                    GlobalVars.partner.WillFlyThroughWindscreen = True
                    GlobalVars.partner.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                End If
            ElseIf Player.Model = "M_M_Armoured" Then
                GlobalVars.partner = World.CreatePed("M_M_Armoured", Player.LastVehicle.Position.Around(10.0F), RelationshipGroup.Cop)
                If Exists(GlobalVars.partner) Then
                    GlobalVars.partner.WarpIntoVehicle(Player.LastVehicle, VehicleSeat.AnyPassengerSeat)
                    ObjectVars.lcpdFunc.setupcop(GlobalVars.partner)
                    GlobalVars.partner.WillUseCarsInCombat = True
                    GlobalVars.partner.WillFlyThroughWindscreen = True
                    GlobalVars.partner.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                End If
            ElseIf Player.Model = "M_Y_Clubfit" Then
                GlobalVars.partner = World.CreatePed("M_Y_Clubfit", Player.LastVehicle.Position.Around(10.0F), RelationshipGroup.Cop)
                If Exists(GlobalVars.partner) Then
                    ' The same component variation and voice that selectCop applies for this
                    ' model.
                    Native.Function.Call("SET_CHAR_COMPONENT_VARIATION", GlobalVars.partner, 1, 1, 0)
                    GlobalVars.partner.Voice = "M_Y_COP_BLACK"
                    GlobalVars.partner.WarpIntoVehicle(Player.LastVehicle, VehicleSeat.AnyPassengerSeat)
                    ObjectVars.lcpdFunc.setupcop(GlobalVars.partner)
                    GlobalVars.partner.WillUseCarsInCombat = True
                    GlobalVars.partner.WillFlyThroughWindscreen = True
                    GlobalVars.partner.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                End If
            Else
                ' Fallback: spawns a patrol car with a driver and a passenger at the player, keeps
                ' only the driver as the partner, and deletes the extra ped and the car.
                Dim OutVehiclePointer As Native.Pointer = GetType(Vehicle)
                Dim outDriverpointer As Native.Pointer = GetType(Ped) 'code can be made shorter but DO NOT THEN Combine these two seperate declarations -buddymodel and partnerodmel-
                Dim outPartnerPointer As Native.Pointer = GetType(Ped) 'putting them into the function below causes the game to exit when called.
                Dim spawnModel As Integer = Model.CurrentPoliceCarModel.Hash
                Native.Function.Call("REQUEST_MODEL", spawnModel)
                Native.Function.Call("CREATE_EMERGENCY_SERVICES_CAR_RETURN_DRIVER", spawnModel, Player.Character.Position.X, Player.Character.Position.Y, Player.Character.Position.Z, OutVehiclePointer, outDriverpointer, outPartnerPointer)
                Dim partnerCar As Vehicle = CType(CType(OutVehiclePointer, Native.Parameter).Value, Vehicle)
                Dim partnerDriverNC As Ped = CType(CType(outDriverpointer, Native.Parameter).Value, Ped)
                Dim partnerPartnerNC As Ped = CType(CType(outPartnerPointer, Native.Parameter).Value, Ped)
                ' The driver is moved and the extras deleted only when all three entities exist;
                ' otherwise GlobalVars.partner is left unchanged.
                If Exists(partnerDriverNC) AndAlso Exists(partnerPartnerNC) AndAlso Exists(partnerCar) Then
                    partnerDriverNC.WarpIntoVehicle(Player.LastVehicle, VehicleSeat.AnyPassengerSeat)
                    partnerPartnerNC.Delete()
                    partnerCar.Delete()
                    partnerDriverNC.ChangeRelationship(RelationshipGroup.Player, Relationship.Companion)
                    ' Joins the player's group, so the partner follows the formation set above.
                    group.AddMember(partnerDriverNC, True)
                    GlobalVars.partner = partnerDriverNC
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Spawns a vehicle of the given model at the position through the CREATE_CAR native and
    ''' returns it, or Nothing if it did not appear. The function has no declared type, so the
    ''' result is an Object.
    ''' </summary>
    Public Function CreateCar(ByVal model As Model, ByVal position As Vector3)
        Dim modelHash As Integer = model.Hash
        Dim outCarPointer As Native.Pointer = GetType(Vehicle)
        Native.Function.Call("REQUEST_MODEL", modelHash)
        Native.Function.Call("CREATE_CAR", modelHash, position.X, position.Y, position.Z, outCarPointer, 1)
        Dim v As Vehicle = CType(CType(outCarPointer, Native.Parameter).Value, Vehicle)
        If Exists(v) Then
            Return v
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Shows a message unless the network chat is open. type picks the style: "error", "info" and
    ''' "radio" add a coloured tag, "none" adds nothing, and "help" goes to AdvancedHookManaged's
    ''' help box, which ignores duration and swallows errors. Any other type shows nothing, but the
    ''' beep still plays.
    ''' </summary>
    Public Sub DisplayMessage(ByVal type As String, ByVal message As String, ByVal duration As Integer, ByVal beep As Boolean) 'network compatible
        ' Returning here also skips the beep.
        If GlobalVars.NetworkIsChatOpen Then Exit Sub
        If beep = True Then
            playaudio("\scripts\LCPDFR\Audio\INFOBEEP.wav")
        End If
        If type = "error" Then
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "~r~[ERROR]~w~ " + message, duration, 1)
        End If
        If type = "info" Then
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "~y~[INFO]~w~ " + message, duration, 1)
        End If
        If type = "radio" Then
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", "~b~[RADIO]~w~ " + message, duration, 1)
        End If
        If type = "help" Then
            Try
                AdvancedHookManaged.AGame.PrintText(message)
            Catch ex As Exception

            End Try
        End If
        If type = "none" Then
            Native.Function.Call("PRINT_STRING_WITH_LITERAL_STRING_NOW", "STRING", message, duration, 1)
        End If
    End Sub

    ''' <summary>
    ''' Returns a per-install identifier kept in a GUID file under the mod's scripts folder. A
    ''' missing, unreadable, empty or malformed file lands in the Catch, which creates a new Guid
    ''' and writes it over the file, so later calls return the same value.
    ''' </summary>
    Public Function GetGuid() As Guid
        Dim tGuid As String
        Try
            tGuid = File.ReadAllText(Game.InstallFolder & "\scripts\LCPDFR\GUID")
            ' Empty content is thrown on purpose, so it reaches the same regeneration path as a
            ' failed read.
            If tGuid = "" Or tGuid = Nothing Then
                Throw (New Exception)
            End If
            Return New Guid(tGuid)
        Catch ex As Exception
            Dim readyGuid = Guid.NewGuid
            File.WriteAllText(Game.InstallFolder & "\scripts\LCPDFR\GUID", readyGuid.ToString)
            Return readyGuid
        End Try
    End Function

    ''' <summary>
    ''' Returns the last cop within radius, leaving out the player, in the order World.GetPeds lists
    ''' them, or Nothing when there is none. The result is typed as Object.
    ''' </summary>
    Public Function GetRandomCopNearPosition(ByVal position As Vector3, ByVal radius As Single)
        Dim c As Integer = 0
        Dim outCop As Ped = Nothing
        For Each p As Ped In World.GetPeds(position, radius)
            If Exists(p) AndAlso p <> Player.Character AndAlso ObjectVars.lcpdFunc.IsCop(p.Model) Then
                outCop = p
            End If
        Next
        ' Exists also rejects a cop that was removed between the scan and the return.
        If Exists(outCop) Then Return outCop Else Return Nothing
    End Function

    ''' <summary>
    ''' Debug helper that prints to the game console every object whose rounded coordinates match
    ''' the player's on all three axes. VB rounds Single to Integer, and the strict tests against p
    ''' ± 1 then pass only for equal integers. Example: a player at (10.4, 5.6, 3.0) becomes (10, 6,
    ''' 3), and an object at (9.8, 6.2, 2.9) also becomes (10, 6, 3) and is printed.
    ''' </summary>
    Public Sub GetNearestObjects()
        Dim bX As Boolean = False
        Dim bY As Boolean = False
        Dim bZ As Boolean = False
        Dim pX As Integer = Player.Character.Position.X
        Dim pY As Integer = Player.Character.Position.Y
        Dim pZ As Integer = Player.Character.Position.Z
        For Each o As GTA.Object In World.GetAllObjects()
            bX = False : bY = False : bZ = False
            Dim aX As Integer = o.Position.X
            Dim aY As Integer = o.Position.Y
            Dim aZ As Integer = o.Position.Z
            If aX < pX + 1 AndAlso aX > pX - 1 Then
                bX = True
            End If
            If aY < pY + 1 AndAlso aY > pY - 1 Then
                bY = True
            End If
            If aZ < pZ + 1 AndAlso aZ > pZ - 1 Then
                bZ = True
            End If
            If bX Then
                If bY Then
                    If bZ Then
                        Game.Console.Print(o.Model.ToString & "->" & o.ToString)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Holds one statistics or ban-check request. SylaLiaServicesCall fills the public fields and
    ''' queues SendService on the thread pool, so each request has its own object and no fields are
    ''' shared between threads.
    ''' </summary>
    Private Class SylaLiaServicesThread
        Public variable As String
        Public action As String
        Public value As String
        Public randomNumber As String
        Dim inStream As System.IO.StreamReader
        Dim webRequest As System.Net.HttpWebRequest
        Dim webresponse As System.Net.HttpWebResponse = Nothing
        Dim checksum As String

        ''' <summary>
        ''' Returns the MD5 of the input's ASCII bytes as 32 lowercase hex characters. Non-ASCII
        ''' characters become "?" before hashing.
        ''' </summary>
        Private Function getMD5Hash(ByVal strToHash As String) As String
            'Create new MD5 Crypto Service Provider
            Dim md5Obj As New System.Security.Cryptography.MD5CryptoServiceProvider()

            'Convert string into byte array
            Dim bytesToHash() As Byte = System.Text.Encoding.ASCII.GetBytes(strToHash)

            'Calculate the MD5 hash
            bytesToHash = md5Obj.ComputeHash(bytesToHash)

            'Get hexadecimal string from computed hash
            Dim strResult As String = ""
            For Each b As Byte In bytesToHash
                ' "x2" gives two lowercase hex digits per byte, keeping leading zeros.
                strResult += b.ToString("x2")
            Next
            Return strResult
        End Function

        ''' <summary>
        ''' Builds the checksum from the four request fields joined with fixed separators, sends a
        ''' GET with them in the query string, and acts on the reply. Only the credentials are
        ''' URL-encoded; the other values are inserted as they are. Any failure is logged under
        ''' STATISTICS.
        ''' </summary>
        Public Sub SendService(ByVal ThreadStateData As Object)

            Try
                checksum = getMD5Hash("SALT_PART_1" & variable & "SALT_PART_2" & action & "SALT_PART_3" & value & "SALT_PART_4" & randomNumber)
                ' An empty username setting sends the request without credentials.
                If GlobalVars.sylaliaServicesUsername = "" Then
                    webRequest = System.Net.WebRequest.Create("http://stats.policemod.example/cops/usagestats/endpoint.php?variable=" & variable & "&action=" & action & "&value=" & value & "&randomNumber=" & randomNumber & "&checksum=" & checksum)
                Else
                    webRequest = System.Net.WebRequest.Create("http://stats.policemod.example/cops/usagestats/endpoint.php?variable=" & variable & "&action=" & action & "&value=" & value & "&randomNumber=" & randomNumber & "&checksum=" & checksum & "&username=" & HttpUtility.UrlEncode(GlobalVars.sylaliaServicesUsername) & "&password=" & HttpUtility.UrlEncode(GlobalVars.sylaliaServicesPassword))

                End If

                ' Blocks this worker thread, not the game thread, until the server replies.
                webresponse = webRequest.GetResponse()
                inStream = New StreamReader(webresponse.GetResponseStream)
                Dim response As String = inStream.ReadToEnd()
                webresponse.Close()
                ' An "okay" reply to an add is logged as a success; any other reply to an add is
                ' ignored.
                If response = "okay" And action = "add" Then
                    ObjectVars.lcpdFunc.AppendLog("Sucessfully updated '" & variable & "' on GARROBEX Media servers.", "STATISTICS")
                ElseIf variable = "banned" And action = "check" Then
                    ' A "banned" reply writes a marker file under the mod folder, only if it is
                    ' not there yet, and sets GlobalVars.sylaliaBanned. Any other reply to the
                    ' check leaves both as they are.
                    If response = "banned" Then
                        If Not IO.File.Exists(Game.InstallFolder & "\Scripts\LCPDFR\banned") Then
                            Dim objWriter As System.IO.StreamWriter
                            objWriter = System.IO.File.CreateText(Game.InstallFolder & "\Scripts\LCPDFR\banned")
                            objWriter.WriteLine("true")
                            objWriter.Close()
                        End If
                        GlobalVars.sylaliaBanned = True
                        ObjectVars.lcpdFunc.AppendLog("Computer is banned!", "CORE")
                    End If
                End If

            Catch ex As Exception
                ObjectVars.lcpdFunc.AppendLog(ex.ToString, "STATISTICS")
            End Try

        End Sub


    End Class

    ''' <summary>
    ''' Mirrors the ENABLED setting that StartUp reads from the SERVICES section.
    ''' </summary>
    Private Function SylaLiaServicesEnabled() As Boolean
        If GlobalVars.sylaliaServicesEnabled Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Queues a request on the thread pool and returns at once, without waiting for the result.
    ''' Requests are dropped while the services are disabled, except the "banned" check, which is
    ''' always sent. The Boolean result is never assigned, so it is always False.
    ''' </summary>
    Private Function SylaLiaServicesCall(ByVal variable As String, ByVal action As String, ByVal value As String) As Boolean
        Try
            If Not SylaLiaServicesEnabled() And variable <> "banned" Then
                Exit Function
            End If
            ' A new time-seeded Random is made for each call. Next gives a non-negative Integer,
            ' which is converted to a string for the request and the checksum.
            Dim rN As New Random
            Dim randomValue = rN.Next()
            Dim sylaliaThread As New SylaLiaServicesThread
            sylaliaThread.variable = variable
            sylaliaThread.action = action
            sylaliaThread.value = value
            sylaliaThread.randomNumber = randomValue
            ThreadPool.QueueUserWorkItem(AddressOf sylaliaThread.SendService)
        Catch ex As System.Exception
            ObjectVars.lcpdFunc.AppendLog(ex.ToString, "STATISTICS")
        End Try
    End Function

    ''' <summary>
    ''' Each AddOneTo method reports one event of its kind by sending the value 1 with the "add"
    ''' action under its own variable name.
    ''' </summary>
    Public Sub AddOneToChaseCount()
        Dim chaseCount As Integer
        chaseCount = 1
        SylaLiaServicesCall("chases", "add", chaseCount.ToString)
    End Sub

    Public Sub AddOneToArrestCount()
        Dim arrestCount As Integer
        arrestCount = 1
        SylaLiaServicesCall("arrests", "add", arrestCount.ToString)
    End Sub

    Public Sub AddOneToCitationCount()
        Dim citationCount As Integer
        citationCount = 1
        SylaLiaServicesCall("tickets", "add", citationCount.ToString)
    End Sub

    Public Sub AddOneToBackupCount()
        Dim backupCount As Integer
        backupCount = 1
        SylaLiaServicesCall("backup", "add", backupCount.ToString)
    End Sub

    Public Sub AddOneToNOOOSECallouts()
        Dim nooseCalloutsCount As Integer
        nooseCalloutsCount = 1
        SylaLiaServicesCall("noose", "add", nooseCalloutsCount.ToString)
    End Sub

    Public Sub AddOneToHelicopters()
        Dim helicoptersCount As Integer
        helicoptersCount = 1
        SylaLiaServicesCall("helis", "add", helicoptersCount.ToString)
    End Sub

    Public Sub AddOneToOfficersDownCount()
        Dim officersDownCount As Integer
        officersDownCount = 1
        SylaLiaServicesCall("officersdown", "add", officersDownCount.ToString)
    End Sub

    Public Sub AddOneToAccidentalDeathCount()
        Dim accidentsCount As Integer
        accidentsCount = 1
        SylaLiaServicesCall("accidents", "add", accidentsCount.ToString)
    End Sub

    ''' <summary>
    ''' Sends the ban check for this host. The reply is handled in SendService, which sets
    ''' GlobalVars.sylaliaBanned.
    ''' </summary>
    Public Sub CheckBanned()
        SylaLiaServicesCall("banned", "check", "host")
    End Sub


End Class
End Namespace
