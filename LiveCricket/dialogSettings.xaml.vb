' A settings window that shows the values held in AppCFG and writes the user's changes back to it,
' saving through AppConfig.Save and raising Updated after each save. The Loaded handler copies the
' update frequency, the ticker flash options and the profile into the controls. Changes to the
' frequency combo box and the ticker flash radio buttons are saved at once. The Exit button saves
' the checkbox states and the profile, but only after the profile passes its checks. When
' emptyProfile is True at load time, the profile tab is opened first.
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Windows.Threading
Imports System

Imports LiveCricket.AppConfig
Imports LiveCricket.guiMessage

Partial Public Class dialogSettings
    Inherits System.Windows.Window

#Region " Events "

    ''' <summary>
    ''' Raised right after every AppConfig.Save in this window, so listeners can reread AppCFG.
    ''' </summary>
    Public Event Updated()

#End Region


#Region "Variables"

    ''' <summary>
    ''' When True at load time, the Loaded handler moves the user to the profile tab instead of
    ''' leaving focus on the frequency list.
    ''' </summary>
    Public emptyProfile As Boolean = False
#End Region


#Region "User Control Events"

    'Drag Move through TitleBar
    Private Sub StartWindowDragByTitle(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' DragMove is called only while the left button is down, because it cannot start a drag
        ' without a pressed left button.
        If e.LeftButton = MouseButtonState.Pressed Then DragMove()
    End Sub

    'Close Button on Title Bar
    Private Sub ControlBox_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        If sender Is btnClose Then
            Me.Close()
            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Combo index map used here and in the selection handler: 0 to 4 are 15, 20, 30, 60 and 300
    ''' seconds, 5 is Automatic and 6 is a custom number of seconds.
    ''' </summary>
    Private Sub dialogSettings_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles MyBase.Loaded

        'Duration Load
        Select Case AppCFG.UpdateFreqType
            Case DBDec.enumUpdateDurationType.Automatic
                cboUpdateFrequencyDuration.SelectedIndex = 5
            Case DBDec.enumUpdateDurationType.Custom
                Select Case AppCFG.UpdateFreqDuration
                    Case "15"
                        cboUpdateFrequencyDuration.SelectedIndex = 0
                    Case "20"
                        cboUpdateFrequencyDuration.SelectedIndex = 1
                    Case "30"
                        cboUpdateFrequencyDuration.SelectedIndex = 2
                    Case "60"
                        cboUpdateFrequencyDuration.SelectedIndex = 3
                    Case "300"
                        cboUpdateFrequencyDuration.SelectedIndex = 4
                    ' A custom duration that matches none of the preset values, such as "45", is
                    ' put in the text box, index 6 is selected and the custom panel is shown.
                    Case Else
                        txtUpdateFrequencySeconds.Text = AppCFG.UpdateFreqDuration
                        cboUpdateFrequencyDuration.SelectedIndex = 6
                        stkUpdateFrequencyCustom.Visibility = Windows.Visibility.Visible
                End Select
        End Select

        'TickerFlash Load
        If AppCFG.TickerFlashStatus = True Then
            ' A height of 105 shows the ticker flash detail options and a height of 0 hides them.
            radioButtonOn.IsChecked = True
            stkTickerFlashOptions.Height = 105
        Else
            radioButtonOff.IsChecked = True
            stkTickerFlashOptions.Height = 0
        End If
        TickerFlashCheckBox_Singles.IsChecked = AppCFG.TickerFlashSingles
        TickerFlashCheckBox_Four.IsChecked = AppCFG.TickerFlashFours
        TickerFlashCheckBox_Six.IsChecked = AppCFG.TickerFlashSixes
        TickerFlashCheckBox_Out.IsChecked = AppCFG.TickerFlashOUT
        TickerFlashCheckBox_NoBall.IsChecked = AppCFG.TickerFlashNoBall
        TickerFlashCheckBox_Wide.IsChecked = AppCFG.TickerFlashWide

        'UserProfile Load
        txtUserProfileName.Text = AppCFG.UserProfileName
        txtUserProfileEmail.Text = AppCFG.UserProfileEmail
        cboUpdateFrequencyDuration.Focus()
        ' This runs after focus has gone to the frequency list, so the profile tab and its name
        ' field end up with focus.
        If emptyProfile Then
            AskforProfile()
        End If
    End Sub

    'Exit Button
    Private Sub btnExit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnExit.Click

        'Check User Profile exists or not
        If txtUserProfileName.Text.Trim = "" Then
            ' Checks run in order: empty name, then empty email, then email format, and the first
            ' failure selects the offending field and leaves the window open.
            guiMessageBox.Show(Me, "Empty Profile!", "Please fill up your name and email id as your profile.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            tabProfile.IsSelected = True
            txtUserProfileName.SelectAll()
            txtUserProfileName.Focus()
            Exit Sub
        End If
        If txtUserProfileEmail.Text.Trim = "" Then
            guiMessageBox.Show(Me, "Empty Profile!", "Please fill up your name and email id as your profile.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            tabProfile.IsSelected = True
            txtUserProfileEmail.SelectAll()
            txtUserProfileEmail.Focus()
            Exit Sub
        End If

        'Check if valid email
        If Zalsalor.Intrn.InternGeneral.ValidateEmail(txtUserProfileEmail.Text.Trim) = False Then
            ' The format check only runs once both fields are non-empty, and it uses the trimmed
            ' text.
            guiMessageBox.Show(Me, "Invalid Email Id!", "You have entered an invalid email id, please enter correct email id to proceed.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
            txtUserProfileEmail.SelectAll()
            txtUserProfileEmail.Focus()
            Exit Sub
        End If

        'Update Config
        If cboUpdateFrequencyDuration.SelectedIndex = 6 Then
            ' For the custom index, a value below 15 is raised to 15 and an empty box also gives
            ' 15, so "10" saves 15 while "45" saves 45.
            If txtUpdateFrequencySeconds.Text.Trim <> "" Then
                If CType(txtUpdateFrequencySeconds.Text.Trim, Integer) < 15 Then
                    AppCFG.UpdateFreqDuration = 15
                Else
                    AppCFG.UpdateFreqDuration = CType(txtUpdateFrequencySeconds.Text.Trim, Integer)
                End If
            Else
                AppCFG.UpdateFreqDuration = 15
            End If
        End If

        ' Copies the radio state again, even though the radio handlers have already saved it.
        If radioButtonOn.IsChecked = True Then AppCFG.TickerFlashStatus = True Else AppCFG.TickerFlashStatus = False
        AppCFG.TickerFlashSingles = TickerFlashCheckBox_Singles.IsChecked
        AppCFG.TickerFlashFours = TickerFlashCheckBox_Four.IsChecked
        AppCFG.TickerFlashSixes = TickerFlashCheckBox_Six.IsChecked
        AppCFG.TickerFlashOUT = TickerFlashCheckBox_Out.IsChecked
        AppCFG.TickerFlashNoBall = TickerFlashCheckBox_NoBall.IsChecked
        AppCFG.TickerFlashWide = TickerFlashCheckBox_Wide.IsChecked

        ' The trimmed name and email that passed the checks are stored, so leading or trailing
        ' spaces never reach the config.
        AppCFG.UserProfileName = txtUserProfileName.Text.Trim
        AppCFG.UserProfileEmail = txtUserProfileEmail.Text.Trim

        'Save Config
        AppConfig.Save(AppCFG)

        ' Listeners are notified before the window closes.
        RaiseEvent Updated()

        Me.Close()
    End Sub

    'Update Frequency Duration
    Private Sub cboUpdateFrequencyDuration_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

        ' The custom panel is hidden first and only index 6 shows it again, so switching back to a
        ' preset hides the seconds box.
        stkUpdateFrequencyCustom.Visibility = Windows.Visibility.Collapsed

        Select Case cboUpdateFrequencyDuration.SelectedIndex
            Case 0
                AppCFG.UpdateFreqDuration = 15
                txtUpdateFrequencySeconds.Text = 15
                AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.Custom
            Case 1
                AppCFG.UpdateFreqDuration = 20
                txtUpdateFrequencySeconds.Text = 20
                AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.Custom
            Case 2
                AppCFG.UpdateFreqDuration = 30
                txtUpdateFrequencySeconds.Text = 30
                AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.Custom
            Case 3
                AppCFG.UpdateFreqDuration = 60
                txtUpdateFrequencySeconds.Text = 60
                AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.Custom
            Case 4
                AppCFG.UpdateFreqDuration = 300
                txtUpdateFrequencySeconds.Text = 300
                AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.Custom
            ' Automatic still stores 15 as the duration, alongside the Automatic type.
            Case 5
                AppCFG.UpdateFreqDuration = 15
                txtUpdateFrequencySeconds.Text = 15
                AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.Automatic
            Case 6
                stkUpdateFrequencyCustom.Visibility = Windows.Visibility.Visible
                txtUpdateFrequencySeconds.SelectAll()
                txtUpdateFrequencySeconds.Focus()
                ' The duration comes from whatever the seconds box already holds when the custom
                ' entry is picked.
                AppCFG.UpdateFreqDuration = CType(txtUpdateFrequencySeconds.Text.Trim, Integer)
                AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.Custom
        End Select
        ' Every change of selection is saved and announced at once, without waiting for the Exit
        ' button.
        AppConfig.Save(AppCFG)
        RaiseEvent Updated()
    End Sub

    'TickerFlash Radio Options
    Private Sub TickerFlashRadioOn_OnChecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Toggling ticker flash on or off is saved and announced immediately, unlike the
        ' individual checkboxes, which are saved only on Exit.
        AppCFG.TickerFlashStatus = True
        AppConfig.Save(AppCFG)
        RaiseEvent Updated()
    End Sub
    Private Sub TickerFlashRadioOn_OnUnchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        AppCFG.TickerFlashStatus = False
        AppConfig.Save(AppCFG)
        RaiseEvent Updated()
    End Sub

    ' TickerFlash Details
    Private Sub TickerFlashCheckBox_OnClick(ByVal sender As Object, ByVal e As RoutedEventArgs)
    End Sub

#Region "User Profile"

    'Show Help for various settings
    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' The button's Tag picks which help popup opens, and a Tag that matches none of the cases
        ' opens nothing.
        Dim btn As Button = sender
        Dim senderTag As String = btn.Tag.ToString
        Select Case senderTag
            Case "UpdateFrequencyHelp"
                popupUpdateFrequency.IsOpen = True
            Case "TickerFlashHelp"
                popupTickerFlash.IsOpen = True
            Case "UserProfileHelp"
                popupUserProfile.IsOpen = True
        End Select
    End Sub

    'User Profile Details
    Private Sub txtUserProfile_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)

    End Sub


    ''' <summary>
    ''' Opens the profile tab and puts the cursor in the name field so that a missing profile can be
    ''' filled in.
    ''' </summary>
    Private Sub AskforProfile()
        tabProfile.IsSelected = True
        txtUserProfileName.Focus()
    End Sub


#End Region


#End Region

#Region " Numeric Filter "

    Private Sub txtUpdateFrequencySeconds_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Only arrows, Delete, Enter, Backspace, Tab and the keypad digits get through. Every
        ' other key is marked handled, which blocks it from the seconds box.
        If e.Key = Key.Left Or e.Key = Key.Right Or e.Key = Key.Delete Or e.Key = Key.Enter Or e.Key = Key.Back Or e.Key = Key.Tab Or e.Key = Key.NumPad0 Or e.Key = Key.NumPad1 Or e.Key = Key.NumPad2 Or e.Key = Key.NumPad3 Or e.Key = Key.NumPad4 Or e.Key = Key.NumPad5 Or e.Key = Key.NumPad6 Or e.Key = Key.NumPad7 Or e.Key = Key.NumPad8 Or e.Key = Key.NumPad9 Then
            e.Handled = False
        Else
            e.Handled = True
        End If
        If e.Key = Key.D0 Or e.Key = Key.D1 Or e.Key = Key.D2 Or e.Key = Key.D3 Or e.Key = Key.D4 Or e.Key = Key.D5 Or e.Key = Key.D6 Or e.Key = Key.D7 Or e.Key = Key.D8 Or e.Key = Key.D9 Then
            ' With Shift held, a top-row digit key types a symbol instead of a digit, so the key
            ' is blocked. Without Shift it is allowed through.
            If My.Computer.Keyboard.ShiftKeyDown Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        End If

    End Sub

#End Region

    'Start to end with make profile selected
    Private Sub tabControlSettings_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Choosing the profile tab selects the name text and gives it focus, and the general tab
        ' needs no action.
        Dim tabSelected As TabItem = CType(sender, TabControl).SelectedItem
        Select Case tabSelected.Name
            Case "tabGeneral"
            Case "tabProfile"
                txtUserProfileName.SelectAll()
                txtUserProfileName.Focus()
        End Select

    End Sub
End Class
