' Wraps a game ped in a BasePed subclass whose constructors each forward unchanged to the base.
' The shared CreatePed overloads mirror four of those constructors as factory calls. ToGTAPed
' gives back the wrapped handle held in the base's _ped field. A widening conversion lets a
' GTA.Player be used wherever a Ped is expected by wrapping the player's character.
Imports GTA
Imports CSharp.Wrapper

Namespace CSharp
    Public Class Ped
        Inherits BasePed

        Public Sub New()
            MyBase.New()

        End Sub
        Public Sub New(Ped As GTA.Ped)
            MyBase.New(Ped)

        End Sub
        Public Sub New(Position As GTA.Vector3)
            MyBase.New(Position)

        End Sub
        Public Sub New(Model As GTA.Model, Position As GTA.Vector3)
            MyBase.New(Model, Position)

        End Sub
        Public Sub New(Position As GTA.Vector3, Gender As GTA.Gender)
            MyBase.New(Position, Gender)

        End Sub
        Public Sub New(Model As GTA.Model, Position As GTA.Vector3, [Type] As GTA.RelationshipGroup)
            MyBase.New(Model, Position, [Type])

        End Sub


        Public Shared Function CreatePed(Position As GTA.Vector3) As Ped
            Return New Ped(Position)
        End Function

        Public Shared Function CreatePed(Model As GTA.Model, Position As GTA.Vector3) As Ped
            Return New Ped(Model, Position)
        End Function

        Public Shared Function CreatePed(Position As GTA.Vector3, Gender As GTA.Gender) As Ped
            Return New Ped(Position, Gender)
        End Function

        Public Shared Function CreatePed(Model As GTA.Model, Position As GTA.Vector3, [Type] As GTA.RelationshipGroup) As Ped
            Return New Ped(Model, Position, [Type])
        End Function

        ''' <summary>
        ''' Returns the base class's _ped field as it stands, without checking that it is set or
        ''' still exists.
        ''' </summary>
        Public Function ToGTAPed() As GTA.Ped
            Return _ped
        End Function

        ''' <summary>
        ''' Widening makes the conversion implicit, and each conversion builds a new Ped around
        ''' source.Character, so converting the same player twice gives two separate wrapper
        ''' objects.
        ''' </summary>
        Public Shared Widening Operator CType(source As GTA.Player) As Ped
            Return New Ped(source.Character)
        End Operator

    End Class
End Namespace
