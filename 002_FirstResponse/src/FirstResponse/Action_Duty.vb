' Holds the duty feature's shared state as public module-level fields, so any code in the project
' can read and write them without an instance. Values last as long as the loaded module and start
' at their type defaults: Nothing for object handles, False for flags and 0 for integers. No
' member here sets an order for writes, so consistency between related fields depends entirely on
' the code that assigns them.
Imports System.Reflection
Imports System.IO.Ports
Imports GTA
Imports AdvancedHookManaged
Imports System.Windows.Forms
Imports GTA.Native
Imports Keys = System.Windows.Forms.Keys
Imports CSharp

Namespace FirstResponse
Public Module Action_Duty
    Public ped1 As GTA.Ped
    Public bnopolice, sirenson As Boolean
    Public pcopcar, sirencar As GTA.Vehicle
    Public anims, anims1 As GTA.AnimationSet

    Public SavedSkin As GTA.SkinTemplate
    Public use, usef, usea As Integer
    Public suspect As GTA.Ped
    Public count As Integer
    Public searched As GTA.Ped
    Public sus As GTA.Ped
    Public suscar As GTA.Vehicle
    Public use4 As Integer
    Public susr As GTA.RelationshipGroup
    Public savepos As GTA.Vector3
    Public copModelChosen, copCarChosen, skin, car As Boolean
    Public savedmodel As GTA.Model
    Public arrg As GTA.RelationshipGroup
    Public guncop As Boolean
    Public pulled As GTA.Vehicle
    Public pulldriver As GTA.Ped
    Public pulling As Integer
    Public polpos1, polpos2 As GTA.Vector3
    Public crim As Boolean
    Public nextPD1, nextPD2 As GTA.Vector3
    Public copCarSelected, copSelected As Integer
    Public trashvar As Boolean
    Public ar1 As Integer
    Public arrestpur As Boolean
    Public wanted As Boolean
    Public searched1, searched2 As GTA.Ped

    Public ylol, ylol2 As Boolean
    Public attempts As Integer
    ''' <summary>
    ''' GTA.Vector3 is a structure, so these positions start as zero vectors rather than Nothing and
    ''' cannot be tested for being unset by a null check.
    ''' </summary>
    Public vec5, vec6, vecc, vecc1, vecc2, vecc3, vecin, ar11, ar22, vec3, vecinf, vec4 As GTA.Vector3
    Public sk As GTA.SkinTemplate
    Public sm As GTA.Model
    Public st, goto1, gotoval, goto2, gotoval2, turn1, turnval As GTA.Vector3
End Module
End Namespace
