''' <summary>
''' The program's icon in the system tray.
''' </summary>
Public Class NotifyIconWrapper
    Implements IDisposable

    Public ReadOnly SystemTrayIcon As New System.Windows.Forms.NotifyIcon

    Public Sub New()
        SystemTrayIcon.Icon = System.Drawing.SystemIcons.Application
        SystemTrayIcon.Text = "LiveCricket"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SystemTrayIcon.Dispose()
    End Sub

End Class
