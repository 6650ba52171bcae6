' Keeps one running copy of the app and manages its tray icon: startup counts processes named
' livecricket and either shuts down or creates the NotifyIconWrapper, which exit then hides and
' disposes.
Imports System
Imports System.Windows

Partial Public Class Application
    Inherits System.Windows.Application
    Public notifyIconComponent As NotifyIconWrapper

    Private Sub Application_Startup(ByVal sender As Object, ByVal e As System.Windows.StartupEventArgs) Handles Me.Startup
        Dim iCnt As Byte
        Dim p As Process
        Dim pList() As Process = Process.GetProcesses()

        iCnt = 0
        For Each p In pList
            If p.ProcessName.Trim.ToLower = "livecricket" Then iCnt += 1
        Next

        ' The current process is in the count too, so a count of 2 or more means another copy is
        ' already running.
        If iCnt > 1 Then
            Application.Current.Shutdown()
        Else
            notifyIconComponent = New NotifyIconWrapper()
        End If
    End Sub

    Private Sub Application_Exit(ByVal sender As Object, ByVal e As System.Windows.ExitEventArgs) Handles Me.Exit
        ' Stays Nothing when startup shut down a duplicate copy, so there is nothing to hide or
        ' dispose.
        If notifyIconComponent IsNot Nothing Then
            'avoid stuck items in the tray that would disappear on mouse rollover
            notifyIconComponent.SystemTrayIcon.Visible = False
            notifyIconComponent.Dispose()
        End If
    End Sub

    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs)
        MessageBox.Show("Application ERROR - " & vbNewLine & e.Exception.Message)
    End Sub
End Class
