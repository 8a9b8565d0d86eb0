' Binds B, held with Shift, Control and Alt together, to call medic backup through Functions.
Imports FirstResponse
Imports GTA
Imports System.Windows.Forms

Namespace CSharp.LCPD
    Friend Class Keybindings
        Inherits Script
        Public Sub New()
            BindKey(Keys.B, True, True, True, New KeyPressDelegate(AddressOf Functions.CallMedicBackup))
        End Sub
    End Class
End Namespace
