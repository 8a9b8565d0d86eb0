' Injects single keyboard presses and releases into the Windows input queue through the User32
' SendInput call, addressing keys by hardware scan code. sendKey builds one KEYBOARD_INPUT record
' and marks it as scan-code input. It adds the extended and key-up flags when needed and throws if
' SendInput reports anything other than exactly one inserted event. press and release are wrappers
' that fix the direction.
Imports GTA
Imports System.Runtime.InteropServices

Namespace FirstResponse.LCPD
    Public Class inputSimulator
        Inherits Script

        Private Const INPUT_MOUSE As UInt32 = 0
        Private Const INPUT_KEYBOARD As Integer = 1
        Private Const INPUT_HARDWARE As Integer = 2

        Private Const KEY_EXTENDED As UInt32 = &H1
        Private Const KEY_UP As UInt32 = &H2
        Private Const KEY_UNICODE As UInt32 = &H4
        Private Const KEY_SCANCODE As UInt32 = &H8

        Private Const XBUTTON1 As UInt32 = &H1
        Private Const XBUTTON2 As UInt32 = &H2

        Private Const MOUSEEVENTF_MOVE As UInt32 = &H1
        Private Const MOUSEEVENTF_LEFTDOWN As UInt32 = &H2
        Private Const MOUSEEVENTF_LEFTUP As UInt32 = &H4
        Private Const MOUSEEVENTF_RIGHTDOWN As UInt32 = &H8
        Private Const MOUSEEVENTF_RIGHTUP As UInt32 = &H10
        Private Const MOUSEEVENTF_MIDDLEDOWN As UInt32 = &H20
        Private Const MOUSEEVENTF_MIDDLEUP As UInt32 = &H40
        Private Const MOUSEEVENTF_XDOWN As UInt32 = &H80
        Private Const MOUSEEVENTF_XUP As UInt32 = &H100
        Private Const MOUSEEVENTF_WHEEL As UInt32 = &H800
        Private Const MOUSEEVENTF_VIRTUALDESK As UInt32 = &H4000
        Private Const MOUSEEVENTF_ABSOLUTE As UInt32 = &H8000

        ''' <summary>
        ''' Laid out to match the native INPUT record for a keyboard event: 4+2+2+4+4+4 bytes of
        ''' fields plus 8 bytes of padding make 28 bytes, and that size is what sendKey passes as
        ''' structSize.
        ''' </summary>
        Private Structure KEYBOARD_INPUT
            Public type As UInt32
            Public vk As UInt16
            Public scanCode As UInt16
            Public flags As UInt32
            Public time As UInt32
            Public extrainfo As UInt32
            ' Pad so struct is the same size as a MouseInput object.
            Public padding1 As UInt32
            Public padding2 As UInt32
        End Structure

        <DllImport("User32.dll")> Private Shared Function SendInput(ByVal numberOfInputs As UInt32, <MarshalAs(UnmanagedType.LPArray, SizeConst:=1, SizeParamIndex:=0)> ByVal input() As KEYBOARD_INPUT, ByVal structSize As Integer) As UInt32
        End Function

        Private Sub press(ByVal scanCode As Integer)
            sendKey(scanCode, True)
        End Sub

        Private Sub release(ByVal scanCode As Integer)
            sendKey(scanCode, False)
        End Sub

        Public Sub sendKey(ByVal scanCode As Integer, ByVal press As Boolean)
            Dim input(0) As KEYBOARD_INPUT
            input(0) = New KEYBOARD_INPUT()
            input(0).type = INPUT_KEYBOARD
            ' With KEY_SCANCODE set, the vk field is left at 0 and Windows identifies the key from
            ' scanCode instead.
            input(0).flags = KEY_SCANCODE
            ' A high byte of E0 marks an extended key. For example, E04D sets KEY_EXTENDED, and
            ' only 4D goes into scanCode.
            If ((scanCode And &HFF00) = &HE000) Then input(0).flags = input(0).flags Or KEY_EXTENDED
            If press Then
                input(0).scanCode = scanCode And &HFF
            Else
                ' A release sends the same scan code with KEY_UP added; for scan code &H1C the
                ' flags become &H8 Or &H2 = &HA.
                input(0).scanCode = scanCode And &HFF
                input(0).flags = input(0).flags Or KEY_UP
            End If

            Dim insertedKeys As UInt32 = SendInput(1, input, Marshal.SizeOf(input(0)))
            ' The message shows the code in decimal, so &HE04D appears as 57421.
            If insertedKeys <> 1 Then Throw New Exception("Could not send key: " + CStr(scanCode))
        End Sub

    End Class
End Namespace
