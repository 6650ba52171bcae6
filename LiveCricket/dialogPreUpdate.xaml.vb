' Shows an update prompt before an update goes ahead. The caller sets strChangeLog and
' strUpdatedVersion before showing the dialog, and the Loaded handler fills the version lines and
' message from them. Each button closes the dialog by setting DialogResult. Proceed first hides
' and disposes the application's tray icon, then returns True; Exit and the close button return
' False.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports LC.AppConfig

Public Class dialogPreUpdate

    Public strChangeLog As String = ""
    Public strUpdatedVersion As String = ""

#Region " Events "

    Private Sub dialogPreUpdate_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Me.tblCurrentVersion.Text = "Current Version : v" + My.Application.Info.Version.ToString

        ' A blank or whitespace-only version hides the updated-version line rather than showing an
        ' empty "v".
        If Me.strUpdatedVersion.Trim = "" Then
            Me.tblUpdatedVersion.Visibility = Windows.Visibility.Collapsed
        Else
            Me.tblUpdatedVersion.Text = "Updated Version : v" + Me.strUpdatedVersion
        End If

        ' Whitespace-only change logs are also replaced by the default message.
        If Me.strChangeLog.Trim = "" Then Me.strChangeLog = "Just a regular update with usual BUG Fixes and some Updates."

        Me.txtMessage.Text = Me.strChangeLog

    End Sub

    Private Sub btnProceed_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnProceed.Click

        If Not My.Application.notifyIconComponent Is Nothing Then
            My.Application.notifyIconComponent.SystemTrayIcon.Visible = False
            My.Application.notifyIconComponent.Dispose()
        End If

        Me.DialogResult = True
    End Sub

    Private Sub btnExit_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnExit.Click
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Moves the window only while the left button is held down.
    ''' </summary>
    Private Sub StartWindowDragByTitle(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If e.LeftButton = MouseButtonState.Pressed Then
            Me.DragMove()
        End If
    End Sub

    ''' <summary>
    ''' Only the close button sets a result; clicks from any other sender are ignored.
    ''' </summary>
    Private Sub ControlBox_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        If sender Is btnClose Then
            Me.DialogResult = False
        End If
    End Sub

#End Region

End Class
