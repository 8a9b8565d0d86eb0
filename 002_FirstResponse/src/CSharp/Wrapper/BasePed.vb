Imports GTA

Namespace CSharp.Wrapper
    ''' <summary>
    ''' Holds the game ped in _ped: each constructor either wraps a given ped or creates one.
    ''' </summary>
    Public Class BasePed
        Protected _ped As GTA.Ped

        Public Sub New()
            Me.New(Game.LocalPlayer.Character.Position)
        End Sub
        Public Sub New(Ped As GTA.Ped)
            _ped = Ped
        End Sub
        Public Sub New(Position As GTA.Vector3)
            _ped = World.CreatePed(Position)
        End Sub
        Public Sub New(Model As GTA.Model, Position As GTA.Vector3)
            _ped = World.CreatePed(Model, Position)
        End Sub
        Public Sub New(Position As GTA.Vector3, Gender As GTA.Gender)
            _ped = World.CreatePed(Position, Gender)
        End Sub
        Public Sub New(Model As GTA.Model, Position As GTA.Vector3, [Type] As GTA.RelationshipGroup)
            _ped = World.CreatePed(Model, Position, [Type])
        End Sub
    End Class
End Namespace
