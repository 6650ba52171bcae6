Imports System.Runtime.InteropServices

Namespace Global.Zalsalor.Native

    Public Class NativeAPI
        Public Enum MOUSEEVENTF As Integer
            ''' <summary>
            ''' ClickMouse passes this value unchanged to mouse_event as its dwFlags.
            ''' </summary>
            LEFTUP = &H4
        End Enum

        <DllImport("user32.dll")>
        Friend Shared Sub mouse_event(ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal dwData As Integer, ByVal dwExtraInfo As IntPtr)
        End Sub
    End Class

    ''' <summary>
    ''' Input sent to Windows as if from the user's own mouse.
    ''' </summary>
    Public Class NativeUserInput
        Public Shared Sub ClickMouse(ByVal button As NativeAPI.MOUSEEVENTF)
            ' The position, wheel and extra-info arguments are all zero and only the given flags
            ' are sent, so the pointer does not move and the event goes to whatever window has the
            ' mouse at the time.
            NativeAPI.mouse_event(button, 0, 0, 0, IntPtr.Zero)
        End Sub
    End Class

End Namespace
