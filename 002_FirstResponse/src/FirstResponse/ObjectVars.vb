' Provides one shared reference slot for each LCPD feature class, plus the emergency lights and
' the LCMD main object, as module fields so features can reach one another. Nothing here creates
' an instance, so each slot stays Nothing until something assigns it.
Imports AdvancedHookManaged
Imports FirstResponse.LCPD
Namespace FirstResponse
Public Module ObjectVars
    Public EmergencyLights As Main.EmergencyLights
    Public lcpdStart As LCPD.Start
    Public lcpdActions As LCPD.Actions
    Public lcpdArrest As LCPD.Arrest
    Public lcpdPull As LCPD.PullOver
    Public lcpdBackup As LCPD.Backup
    Public lcpdBlock As LCPD.Roadblock
    Public lcpdChase As LCPD.Chase
    Public lcpdFrisk As LCPD.Frisk
    Public lcpddebug As LCPD.Debug
    Public lcpdflash As LCPD.Flashlight
    Public lcpdFunc As LCPD.Functions
    Public lcpdVarious As LCPD.Various
    Public lcpdpartner As LCPD.Partner
    Public lcpddisarm As LCPD.Disarm
    Public lcpdboot As LCPD.Carboot
    Public lcpdhardcore As CSharp.LCPD.Hardcore
    Public lcpdcallouts As CSharp.LCPD.Callouts

    Public GTATextClass As System.Guid


    Public lcmdFunc As LCMD.Main

End Module

End Namespace
