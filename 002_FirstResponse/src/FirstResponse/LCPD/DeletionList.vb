Imports GTA

Namespace FirstResponse.LCPD
''' <summary>
''' Entities that other scripts leave behind. On each tick, an entity is deleted (delete True) or
''' given up once the player is farther than its distance from its position (the entity's own when
''' none is given), or once its seconds are over (-1: no time limit).
''' </summary>
Public Class DeletionList
    Inherits Script

    Private Class Item
        Public Entity As GTA.Entity
        Public Distance As Single
        Public Position As Vector3
        Public Deletes As Boolean
        Public Timed As Boolean
        Public TimeLeft As Integer
    End Class

    Private Shared items As New List(Of Item)

    Public Sub New()
        Interval = 1000
    End Sub

    Public Shared Sub Add(ByVal entity As GTA.Entity, ByVal distance As Single, ByVal position As Vector3, ByVal delete As Boolean, ByVal seconds As Integer)
        items.Add(New Item With {.Entity = entity, .Distance = distance, .Position = position, .Deletes = delete, .Timed = seconds >= 0, .TimeLeft = seconds * 1000})
    End Sub

    Private Sub DeletionList_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Tick
        For Each i As Item In items.ToArray()
            If Not i.Entity.Exists() Then
                items.Remove(i)
                Continue For
            End If
            Dim pos As Vector3 = i.Position
            If pos = New Vector3(0, 0, 0) Then pos = i.Entity.Position
            If i.Timed Then i.TimeLeft -= Interval
            If Player.Character.Position.DistanceTo(pos) > i.Distance OrElse (i.Timed AndAlso i.TimeLeft <= 0) Then
                If i.Deletes Then i.Entity.Delete() Else i.Entity.NoLongerNeeded()
                items.Remove(i)
            End If
        Next
    End Sub
End Class
End Namespace
