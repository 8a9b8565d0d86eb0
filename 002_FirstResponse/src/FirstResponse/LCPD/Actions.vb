Imports GTA
Imports System.Windows.Forms

Namespace FirstResponse.LCPD
''' <summary>
''' Binds the player's duty keys from the [CONTROLS] section of the ini. Each key calls the
''' running instance in ObjectVars at the moment it is pressed.
''' </summary>
Public Class Actions
    Inherits Script

    ''' <summary>
    ''' The first argument is the ini key read under [CONTROLS] and the second is the key used when
    ''' the ini gives none. Every default here carries Alt except F5, F6 and F8.
    ''' </summary>
    Public Sub New()
        ObjectVars.lcpdActions = Me
        Bind("Backup|Police", Keys.F5, Sub() lcpdBackup.BackupCall1())
        Bind("Backup|Noose", Keys.F6, Sub() lcpdBackup.NooseCall())
        ' Emergency lights, and only these, are reached as ObjectVars.EmergencyLights inside the
        ' lambda. Each lambda is only stored by BindKey and runs when its key is pressed.
        Bind("Lights|Mode", Keys.Alt Or Keys.L, Sub() ObjectVars.EmergencyLights.ToggleMode())
        Bind("Flashlight|Toggle", Keys.Alt Or Keys.G, Sub() lcpdflash.ToggleLight())
        Bind("Arrest|Arrest", Keys.Alt Or Keys.H, Sub() lcpdArrest.arr())
        Bind("Traffic|PullOver", Keys.Alt Or Keys.S, Sub() lcpdPull.Pull())
        Bind("Frisk|Frisk", Keys.Alt Or Keys.F, Sub() lcpdFrisk.FriskPed())
        Bind("Disarm|Disarm", Keys.Alt Or Keys.D, Sub() lcpddisarm.DisarmNearestPed())
        Bind("Trunk|Restock", Keys.Alt Or Keys.T, Sub() lcpdboot.RestockFromTrunk())
        Bind("Partner|Attack", Keys.Alt Or Keys.D1, Sub() lcpdpartner.Attackped())
        Bind("Partner|Arrest", Keys.Alt Or Keys.D2, Sub() lcpdpartner.Arrestped())
        Bind("Partner|Regroup", Keys.Alt Or Keys.D3, Sub() lcpdpartner.Regroup())
        Bind("Partner|Weapon", Keys.Alt Or Keys.D4, Sub() lcpdpartner.Tossweapon())
        Bind("Speech|Gun", Keys.Alt Or Keys.Z, Sub() lcpdVarious.Gunspeech())
        Bind("Speech|Baton", Keys.Alt Or Keys.X, Sub() lcpdVarious.Batonspeech())
        Bind("Speech|Chase", Keys.Alt Or Keys.C, Sub() lcpdVarious.Chasespeech())
        Bind("Speech|Scare", Keys.Alt Or Keys.V, Sub() lcpdVarious.Scarespeech())
        Bind("Speech|Intimidate", Keys.Alt Or Keys.I, Sub() lcpdVarious.Intimidatespeech())
        Bind("Coffee|Hold", Keys.Alt Or Keys.K, Sub() lcpdVarious.Coffee())
        Bind("Coffee|Drink", Keys.Alt Or Keys.J, Sub() lcpdVarious.Coffeedrink())
        Bind("Radio|Hold", Keys.Alt Or Keys.R, Sub() lcpdVarious.Radio())
        Bind("Radio|Talk", Keys.Alt Or Keys.E, Sub() lcpdVarious.Radiotalk())
        Bind("Other|Run", Keys.Alt Or Keys.U, Sub() lcpdVarious.Coprun())
        Bind("Debug|Headshot", Keys.Alt Or Keys.O, Sub() lcpdVarious.spawnpedtoheadshotplayer())
        Bind("Debug|Recover", Keys.F8, Sub() lcpddebug.debugs())
    End Sub

    ''' <summary>
    ''' A modifier in the ini value (e.g. Alt+H) is passed to BindKey as its own flag.
    ''' </summary>
    Private Sub Bind(ByVal name As String, ByVal def As Keys, ByVal d As KeyPressDelegate)
        ' Keys is a flags value: the KeyCode bits hold the key itself, and Shift, Control and Alt
        ' are separate high bits. So an ini value of Alt+H arrives as Keys.H Or Keys.Alt.
        Dim k As Keys = Settings.GetValueKey(name, "CONTROLS", def)
        ' Worked example: k = Keys.Alt Or Keys.H gives the key H with shift False, control False
        ' and alt True, while a plain F5 gives all three False. The key is masked with
        ' Keys.KeyCode because BindKey takes the modifiers as separate arguments.
        BindKey(k And Keys.KeyCode, (k And Keys.Shift) = Keys.Shift, (k And Keys.Control) = Keys.Control, (k And Keys.Alt) = Keys.Alt, d)
    End Sub
End Class
End Namespace
