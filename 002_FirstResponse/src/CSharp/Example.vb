' Shows a game message saying it was called from VB.NET, then creates a Flashlight and toggles its
' light once.
Imports FirstResponse.LCPD
Imports GTA

Namespace CSharp
    Public Class Example
        Public Shared Sub Test()
            Game.DisplayText("I'm written in C# and was called from VB.NET")
            CallVBNET()
        End Sub
        Private Shared Sub CallVBNET()
            Dim light As Flashlight = New FirstResponse.LCPD.Flashlight()
            light.ToggleLight()
        End Sub
    End Class
End Namespace
