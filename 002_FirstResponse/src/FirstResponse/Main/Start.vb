' Binds the configured duty key and toggles duty through lcpdStart.GoOnDuty on each press. When a
' press opens a skin choice, the arrow keys and Y are bound to the selection handlers. The tick,
' every 250 ms, unbinds them once DutyReady is set and then clears that flag.
Imports System.Windows.Forms
Imports GTA

Namespace FirstResponse.Main
Public Class Start
    Inherits Script

    Public Sub New()
        Dim k As Keys = Settings.GetValueKey("Duty|Toggle", "CONTROLS", Keys.Alt Or Keys.P)
        ' The stored setting combines a key code with modifier flags. Masking with Keys.KeyCode
        ' gives the bare key, and each flag test gives a modifier, so the default Alt+P binds P
        ' with Alt only.
        BindKey(k And Keys.KeyCode, (k And Keys.Shift) = Keys.Shift, (k And Keys.Control) = Keys.Control, (k And Keys.Alt) = Keys.Alt, AddressOf Duty)
    End Sub

    ''' <summary>
    ''' Toggles duty. A new choice of model binds the selection keys here until the tick frees them.
    ''' </summary>
    Private Sub Duty()
        ' Recorded before GoOnDuty so that keys are bound only when this press opened the choice,
        ' not again while a choice is already open.
        Dim choosing As Boolean = Action_Duty.skin Or Action_Duty.car
        lcpdStart.GoOnDuty()
        If Action_Duty.skin AndAlso Not choosing Then
            BindKey(Keys.Right, AddressOf lcpdFunc.ToggleRight)
            BindKey(Keys.Left, AddressOf lcpdFunc.ToggleLeft)
            BindKey(Keys.Up, AddressOf lcpdFunc.ToggleCar)
            BindKey(Keys.Down, AddressOf lcpdFunc.ToggleOff)
            BindKey(Keys.Y, AddressOf lcpdFunc.TogglePartner)
        End If
    End Sub

    Private Sub GoOnDutyFunction_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Tick
        Me.Interval = 250
        If DutyReady = True Then
            Me.UnbindKey(Keys.Right)
            Me.UnbindKey(Keys.Left)
            Me.UnbindKey(Keys.Down)
            Me.UnbindKey(Keys.Up)
            Me.UnbindKey(Keys.Y)
            DutyReady = False
        End If

        If sylaliaBanned Then
            Environment.FailFast("No.")
        End If
    End Sub
End Class
End Namespace
