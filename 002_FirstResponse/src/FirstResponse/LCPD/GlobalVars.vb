Imports GTA

Namespace FirstResponse.LCPD.Globals
''' <summary>
''' The state shared by every script of the mod, reached as GlobalVars.X or as bare X.
''' </summary>
Public Module GlobalVars
    ''' <summary>
    ''' This one enum holds the stages of several flows: the numbered pull-over stages, frisk, the
    ''' arrest steps and the named sequences. PullState, ast, ArrestState and FriskState all use it,
    ''' and Off, its zero value, is the value each starts with.
    ''' </summary>
    Public Enum AllStates
        Off
        Start
        Finish
        nar1
        nar2
        nar3
        nar4
        nar5
        nar6
        nar7
        nar8
        narfors
        narfrisk1
        narfrisk2
        narseat1
        nardorr
        nardrive1
        narrelease1
        nti1
        nti2a
        nti2
        nti3
        nti4
        S2Start
        S211
        S212
        S213
        AS41
        Frisk1
        Frisk3
        Frisk4
        Frisk5
        Frisk6
        Frisk7
        Frisk8
        POStage1
        POStage2
        POStage3
        POStage4
        POStage5
        POStage6
        POStage8
        POStage9
        POStage10
        POStage10TICKET
        POStage10TICKETa
        POStage10TICKETb
        POStage10GETOUT
    End Enum

    ''' <summary>
    ''' DutyTests expect this version text in the start-up banner seen when going on duty.
    ''' </summary>
    Public LCPDVersion As String = "0.95 RC2-R2"
    Public LCPDIsBeta As Boolean = False
    Public LCPDIsDev As Boolean = False

    ''' <summary>
    ''' OnDuty is an Integer, not a Boolean. The dispatcher tests it against 1, and the tests expect
    ''' 1 on duty and 0 after going off duty.
    ''' </summary>
    Public OnDuty As Integer
    ''' <summary>
    ''' onchase turns True once the player reaches the robbers' car, and the robbery test reads it
    ''' then.
    ''' </summary>
    Public DutyReady, PartnerDec, flashlon, onchase, Hardcore, ELSInstalled, NetworkIsChatOpen As Boolean
    Public partner As Ped
    Public board As GTA.Object
    Public lightmode As Integer

    Public PullState As AllStates
    Public pulled, playerveh As Vehicle
    Public pulldriver As Ped
    Public pullcounter As Integer
    Public vecside As Vector3

    Public spawnCoordsAlgonquin(), spawnCoordsAlderney(), spawnCoordsBohan(), spawnCoordsBroker() As Vector3
    Public spawnHeadingAlgonquin(), spawnHeadingAlderney(), spawnHeadingBohan(), spawnHeadingBroker() As Double
    Public spawnCoordsLoadSuccess As Boolean

    Public sylaliaBanned, sylaliaServicesEnabled As Boolean
    Public sylaliaServicesUsername As String = ""
    Public sylaliaServicesPassword As String = ""

    ' Arrest and ticket (ast), gunpoint arrest (ArrestState) and frisk.
    Public ArrestP1, FriskP1 As Ped
    ''' <summary>
    ''' As module fields, these start at Off, the enum's zero value, until a flow moves them on.
    ''' </summary>
    Public ast, ArrestState, FriskState As AllStates
    Public ArrestCounter, ArrestScenario, crimscited As Integer
    Public ArrestClip As GTA.Object

    ' The running pursuit.
    Public p As Player
    ''' <summary>
    ''' airunit and airunit2 are the two vehicles of the running pursuit beside veh, which carries
    ''' veh_blip.
    ''' </summary>
    Public veh, airunit, airunit2 As Vehicle
    Public veh_blip As Blip
    Public driver, passenger As Ped
    Public counter, addcounter, startcounter, radiocounter, delcounter, nicount, helicount As Integer
    Public currentcountervalue, nicountvalue, hcountvalue As Integer
End Module
End Namespace
