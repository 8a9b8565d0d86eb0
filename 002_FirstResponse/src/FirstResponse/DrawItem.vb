' Holds one piece of on-screen text: the string, screen position, color, font and an Enabled flag
' that decides whether it is drawn. An item made with the parameterless constructor starts
' disabled, while the other constructor enables it by default.
Imports System.Drawing

Namespace FirstResponse
    Public Class DrawItem

        Public Property Text As String
        Public Property XPosition As Single
        Public Property YPosition As Single
        Public Property Color As Color
        Public Property Font As GTA.Font
        Public Property Enabled As Boolean

        Public Sub New()
            Text = String.Empty
            XPosition = 0
            YPosition = 0
            Color = System.Drawing.Color.White
            Font = New GTA.Font()
            Enabled = False
        End Sub

        Public Sub New(ByVal text As String, ByVal xPos As Single, ByVal yPos As Single, Optional ByVal color As Color = Nothing, Optional ByVal font As GTA.Font = Nothing, Optional ByVal enable As Boolean = True)
            ' Color is a structure, so comparing it with Nothing tests for Color.Empty; an
            ' explicitly passed Color.Empty therefore also becomes white.
            If color = Nothing Then color = System.Drawing.Color.White
            If IsNothing(font) Then font = New GTA.Font()
            Me.Text = text
            Me.XPosition = xPos
            Me.YPosition = yPos
            Me.Color = color
            Me.Font = font
            Me.Enabled = enable
        End Sub

    End Class
End Namespace
