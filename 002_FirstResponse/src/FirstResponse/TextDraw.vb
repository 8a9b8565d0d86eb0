Imports GTA
Imports System.Drawing
Imports System.Collections.Generic

Namespace FirstResponse
Public Class TextDraw

    Inherits Script

    ''' <summary>
    ''' This collection will contain all of the <see cref=" FirstResponse.DrawItem "/> objects added.
    ''' </summary>
    Private Shared items As New List(Of DrawItem)

    ''' <summary>
    ''' Adds a drawing item.
    ''' </summary>
    ''' <param name="drawItem">The <see cref="FirstResponse.DrawItem"/> to add.</param>
    ''' <returns>The <see cref="FirstResponse.DrawItem"/> passed.</returns>
    Public Shared Function AddText(ByVal drawItem As DrawItem) As DrawItem
        ' Duplicates are not checked, and an item added twice is drawn twice.
        items.Add(drawItem)
        Return drawItem
    End Function

    ''' <summary>
    ''' Adds and creates a drawing item.
    ''' </summary> 
    ''' <returns>The created <see cref="FirstResponse.DrawItem"/>.</returns>
    Public Shared Function AddText(ByVal text As String, ByVal xPos As Single, ByVal yPos As Single, Optional ByVal color As Color = Nothing, Optional ByVal font As GTA.Font = Nothing, Optional ByVal enable As Boolean = True) As DrawItem
        Return AddText(New DrawItem(text, xPos, yPos, color, font, enable))
    End Function

    ''' <summary>
    ''' Removes a drawing item.
    ''' </summary>
    ''' <param name="drawItem">The <see cref="FirstResponse.DrawItem"/> to remove.</param>
    ''' <remarks>The DrawItem is set to null after this function.</remarks>
    Public Shared Sub RemoveText(ByRef drawItem As DrawItem)
        items.Remove(drawItem)
        drawItem = Nothing
    End Sub

    ''' <summary>
    ''' Handles the drawing of all items in sight.
    ''' </summary>
    Private Sub onPerFrameDrawing(ByVal sender As Object, ByVal e As GraphicsEventArgs) Handles MyBase.PerFrameDrawing
        ' Scaling is set before the chat check, so it applies on every frame.
        e.Graphics.Scaling = CType(1, FontScaling)

        If GlobalVars.NetworkIsChatOpen Then Exit Sub ' dont draw if the chat is open (so we dont draw ontop of it)

        For Each item In items
            ' Disabled items remain in the list and are only skipped.
            If item.Enabled Then
                e.Graphics.DrawText(item.Text, item.XPosition, item.YPosition, item.Color, item.Font)
            End If
        Next
    End Sub

End Class
End Namespace
