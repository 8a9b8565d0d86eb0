Imports GTA

Namespace FirstResponse
''' <summary>
''' The callout dispatcher and what the five callouts share. The host runs it as
''' CSharp.LCPD.Callouts, so it exists once.
''' </summary>
Public MustInherit Class Callouts
    Inherits Script

    Public Enum eMissionState
        Off
        DrugDeal
        Mugging
        Robbery
        Shooting
        Suicidal
    End Enum

    Public Enum eDisplayTextType
        Info
        Radio
    End Enum

    Public Shared missionState As eMissionState = eMissionState.Off
    ''' <summary>
    ''' The installer's Callouts choice, read at start.
    ''' </summary>
    Public Shared enabled As Boolean
    Private Shared rnd As New Random
    Private Shared announcements() As String = {"", "Reports of a drug deal in progress, respond code 2.", "Reports of a mugging in progress, respond code 3.", "Reports of an armed robbery, suspects fleeing in a vehicle.", "Reports of shots fired, all units respond code 3.", "Reports of a suicidal person with a weapon, respond code 2."}
    Private idleTicks As Integer
    Private nextCallout As Integer = GetRandomValue(120, 360)

    Public Sub New()
        ' Every callout step runs once per 250 ms tick.
        Interval = 250
    End Sub

    ''' <summary>
    ''' On duty, with callouts enabled and none running, one of the five is picked 30 to 90 seconds
    ''' after the last, announced, and stepped every tick until its Finish sets Off.
    ''' </summary>
    Private Sub Callouts_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick
        Select Case missionState
            Case eMissionState.Off
                If GlobalVars.OnDuty = 1 AndAlso enabled Then
                    idleTicks += 1
                    If idleTicks >= nextCallout Then
                        idleTicks = 0
                        nextCallout = GetRandomValue(120, 360)
                        missionState = GetRandomValue(1, 5)
                        DisplayText(eDisplayTextType.Radio, announcements(missionState), 5000)
                    End If
                End If
            Case eMissionState.DrugDeal : DrugDeal.DrugDealTick()
            Case eMissionState.Mugging : Mugging.MuggingTick()
            Case eMissionState.Robbery : Robbery.RobberyTick()
            Case eMissionState.Shooting : Shooting.ShootingTick()
            Case eMissionState.Suicidal : Suicidal.SuicidalTick()
        End Select
    End Sub

    ''' <summary>
    ''' Shows the text as lcpdFunc.DisplayMessage shows "info" and "radio".
    ''' </summary>
    Public Shared Sub DisplayText(ByVal type As eDisplayTextType, ByVal text As String, ByVal duration As Integer)
        ObjectVars.lcpdFunc.DisplayMessage(LCase(type.ToString()), text, duration, False)
    End Sub

    ''' <summary>
    ''' A whole number from min to max, both included.
    ''' </summary>
    Public Shared Function GetRandomValue(ByVal min As Integer, ByVal max As Integer) As Integer
        Return rnd.Next(min, max + 1)
    End Function

    Public Shared Shadows Function Exists(ByVal obj As GTA.base.Object) As Boolean
        Return obj IsNot Nothing AndAlso obj.Exists()
    End Function
End Class
End Namespace
