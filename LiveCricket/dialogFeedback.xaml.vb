' A contact dialog with three tabs: feedback, bug report and tell-a-friend. Each tab's submit
' handler checks its fields, builds a message, creates a new Webpost, starts PostFeedbackAsync,
' and disables the window with a "sending..." caption. The shared post field is declared
' WithEvents, so its FeedbackCompleted event runs post_Submitted. That handler branches on the
' post type: on success it closes the dialog, and on failure it re-enables the controls for that
' tab. Any exception thrown while a send is being started goes to post_Submitted with success
' False, so it ends the same way as a failed send.
Imports Zalsalor.Intrn
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


Partial Public Class dialogFeedback
    Inherits System.Windows.Window

    ''' <summary>
    ''' Set from outside before a bug report is sent. It is placed between the two dashed rules at
    ''' the end of the bug report body, so the empty default leaves only the rules.
    ''' </summary>
    Public strBugReport As String = ""

    Private objFeedbackType As FeedbackType

    ''' <summary>
    ''' WithEvents lets post_Submitted bind with Handles. Each submit assigns a new Webpost here,
    ''' and that assignment moves the handler from the old instance to the new one, so only the
    ''' latest send's completion reaches post_Submitted.
    ''' </summary>
    Private WithEvents post As Webpost

    ''' <summary>
    ''' A local enum, separate from Webpost.Enum_FeedbackType, which is the type post_Submitted
    ''' actually dispatches on.
    ''' </summary>
    Private Enum FeedbackType
        Feedback
        Bug
    End Enum

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Name gets focus only when the first tab is the one shown. The bug box starts with
    ''' placeholder text, which must match, character for character, the string that txtGotFocus,
    ''' txtLostFocus and btnReportBug_Click compare against.
    ''' </summary>
    Private Sub dialogFeedback_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        If CType(tabControlContact.Items(0), TabItem).IsSelected Then
            txtName.Focus()
        End If
        txtReportBug.Text = "Please write short description of the problem."
    End Sub

    Private Sub btnSubmit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btnSubmit.Click
        Try
            Dim bodytext As String = ""

            objFeedbackType = FeedbackType.Feedback

            ' A blank name is replaced in the box itself. The default therefore stays visible if
            ' the send fails and the user tries again.
            If txtName.Text.Trim() = "" Then
                txtName.Text = "Anonymous"
            End If

            ' A blank email is swapped for a fixed placeholder address. Only a non-blank entry is
            ' checked for format.
            If txtEmail.Text.Trim() = "" Then
                txtEmail.Text = "anonymous@noreply.com"
            ElseIf Not InternGeneral.ValidateEmail(txtEmail.Text.Trim) Then
                ' show invalid email message.
                guiMessage.guiMessageBox.Show(Me, "Invalid Email Id!", "You have entered an invalid email id, please enter correct email id to proceed.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
                txtEmail.SelectAll()
                txtEmail.Focus()
                Exit Sub
            End If

            If txtMessage.Text.Trim = "" Then
                guiMessage.guiMessageBox.Show(Me, "Empty Feedback!", "You not entered anything as a feedback, please enter the feedback and send again.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
                txtMessage.SelectAll()
                txtMessage.Focus()
                Exit Sub
            Else
                bodytext = "<pre>" & "[LiveCricket - " & My.Application.Info.Version.ToString & " ]" & vbCrLf
                bodytext = bodytext & (InternSystem.GetOSDetails) & vbCrLf & vbCrLf
                bodytext = bodytext & (txtMessage.Text) & "</pre>"
            End If

            ' The wait cursor stays until post_Submitted sets it back to Arrow.
            Cursor = Cursors.Wait

            post = New Zalsalor.Intrn.Webpost


            post.PostFeedbackAsync(Webpost.Enum_FeedbackType.Feedback, "LiveCricket", txtName.Text, "LiveCricket", DBDec.site_mainEmail, txtName.Text, txtEmail.Text, bodytext)

            ' The three boxes are disabled one by one as well as the whole window. On a feedback
            ' failure, post_Submitted re-enables the same three boxes and the window.
            txtName.IsEnabled = False
            txtEmail.IsEnabled = False
            txtMessage.IsEnabled = False
            IsEnabled = False

            btnSubmit.Content = "sending..."
            btnSubmit.IsEnabled = False


        Catch ex As Exception
            ' A synchronous failure, such as in validation helpers, Webpost creation or starting
            ' the call, reuses the normal failure path. It shows the error message and restores
            ' the feedback tab's controls.
            post_Submitted(False, Webpost.Enum_FeedbackType.Feedback)
        End Try
    End Sub

    Private Sub btnReportBug_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Try
            Dim bodytext As String = ""

            ' The placeholder counts as blank. Either case writes the fixed placeholder address
            ' into the box before sending.
            If txtReportEmail.Text.Trim = "" Or txtReportEmail.Text.Trim = "Please enter your email (optional)" Then
                ' if empty email
                txtReportEmail.Text = "anonymous@noreply.com"
            ElseIf Not InternGeneral.ValidateEmail(txtReportEmail.Text.Trim) Then
                ' show invalid email message.
                guiMessage.guiMessageBox.Show(Me, "Invalid Email Id!", "You have entered an invalid email id, please enter correct email id to proceed.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
                txtReportEmail.SelectAll()
                txtReportEmail.Focus()
                Exit Sub
            End If

            ' A description that is blank or still the placeholder blocks the send.
            If txtReportBug.Text.Trim = "" Or txtReportBug.Text.Trim = "Please write short description of the problem." Then
                guiMessage.guiMessageBox.Show(Me, "Invalid Bug Reporting!", "You have not entered the details of problem that you wish to report, please write the description of problem you are facing.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
                txtReportBug.SelectAll()
                txtReportBug.Focus()
                Exit Sub
            End If


            objFeedbackType = FeedbackType.Bug
            Dim bugReportBody As String = ""
            ' Body layout: version header, OS details, a blank line, .NET details, two line
            ' breaks, the trimmed description, then strBugReport framed by dashed rules.
            bugReportBody &= "[LiveCricket - " & My.Application.Info.Version.ToString & " ]" & vbCrLf
            bugReportBody &= InternSystem.GetOSDetails & vbCrLf
            bugReportBody &= vbCrLf
            bugReportBody &= InternSystem.DetectDotNetString()
            bugReportBody &= vbCrLf & vbCrLf
            bugReportBody &= txtReportBug.Text.Trim & vbCrLf & vbCrLf
            bugReportBody &= "--------------------------------------------------------------------------" & vbCrLf
            bugReportBody &= strBugReport & vbCrLf
            bugReportBody &= "--------------------------------------------------------------------------" & vbCrLf
            bodytext = "<pre>" & bugReportBody & "</pre>"

            Cursor = Cursors.Wait

            post = New Zalsalor.Intrn.Webpost

            ' Bug reports go to a fixed address under the sender name "Anonymous". Only the email
            ' box supplies user data besides the body.
            post.PostFeedbackAsync(Webpost.Enum_FeedbackType.Bug, "LiveCricket", "LiveCricket", "LiveCricket", "bugreport@mail.example", "Anonymous", txtReportEmail.Text, bodytext)


            ' Only the window is disabled here. On failure, post_Submitted re-enables the window
            ' and restores the "Submit this BUG!" caption.
            IsEnabled = False

            btnReportBug.Content = "sending..."
            btnReportBug.IsEnabled = False


        Catch ex As Exception
            post_Submitted(False, Webpost.Enum_FeedbackType.Feedback)
        End Try
    End Sub

    Private Sub StartWindowDragByTitle(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' DragMove runs only while the left button is down, since it throws otherwise.
        If e.LeftButton = MouseButtonState.Pressed Then DragMove()
    End Sub

    ''' <summary>
    ''' The handler may be shared by several title-bar buttons, but only btnClose does anything.
    ''' </summary>
    Private Sub ControlBox_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        'handles close button
        If sender Is btnClose Then
            Close()
        End If
    End Sub

    ''' <summary>
    ''' The window is re-enabled before any message box in every branch. A success closes the
    ''' dialog, and a failure resets only the controls of the tab whose type is passed in, so the
    ''' type given by a caller decides which tab's button is restored.
    ''' </summary>
    Private Sub post_Submitted(ByVal success As Boolean, ByVal postType As Webpost.Enum_FeedbackType) Handles post.FeedbackCompleted
        Cursor = Cursors.Arrow
        Select Case postType
            Case Webpost.Enum_FeedbackType.Feedback
                IsEnabled = True
                If success Then
                    guiMessage.guiMessageBox.Show(Me, "Feedback successfully submitted.", "Your message has been submitted and if required and given the correct email id we will get back to you very soon.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK)
                    IsEnabled = True
                    Close()
                Else
                    guiMessage.guiMessageBox.Show(Me, "Feedback not submitted!", "Sorry but we are unable to submit the message at this time, it may be your internet connection problem or our webserver may be unreachable." & vbCrLf & vbCrLf & "We appreciate your time so, please try again later.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)

                    ' These boxes were disabled one by one in btnSubmit_Click, so re-enabling the
                    ' window alone would leave them greyed.
                    txtName.IsEnabled = True
                    txtEmail.IsEnabled = True
                    txtMessage.IsEnabled = True
                    txtMessage.Focus()
                    btnSubmit.Content = "Submit"
                    btnSubmit.IsEnabled = True
                End If
            Case Webpost.Enum_FeedbackType.Bug
                IsEnabled = True
                If success Then
                    guiMessage.guiMessageBox.Show(Me, "Bug report successfully submitted.", "Your report has been successfully submitted and soon we will take appropriate action on the same.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK)
                    Close()
                Else
                    guiMessage.guiMessageBox.Show(Me, "Feedback not submitted!", "Sorry but we are unable to submit the message at this time, it may be your internet connection problem or our webserver may be unreachable." & vbCrLf & vbCrLf & "We appreciate your time so, please try again later.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)

                    btnReportBug.Content = "Submit this BUG!"
                    btnReportBug.IsEnabled = True
                End If
            ' Link is the tell-a-friend send started by btnTAF_submit_Click.
            Case Webpost.Enum_FeedbackType.Link
                IsEnabled = True
                If success Then
                    guiMessage.guiMessageBox.Show(Me, "Tell a Friend successfully sent.", "Thank you for telling your friend about LiveCricket.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.OK)
                    Close()
                Else
                    guiMessage.guiMessageBox.Show(Me, "Tell a Friend not sent!", "Sorry but we are unable to submit the message at this time, it may be your internet connection problem or our webserver may be unreachable." & vbCrLf & vbCrLf & "We appreciate your time so, please try again later.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)

                    btnTAF_submit.Content = "Submit"
                    btnTAF_submit.IsEnabled = True
                End If

        End Select


    End Sub

    Private Sub tabContact_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)
        ' The selected item is cast straight to TabItem, and each tab is recognised by its Name.
        Dim selected As TabItem = CType(CType(sender, TabControl).SelectedItem, TabItem)
        If selected.Name = "tabFeedback" Then
            txtName.SelectAll()
            txtName.Focus()
        ElseIf selected.Name = "tabReportBug" Then
            ' The bug tab focuses its button rather than the description box, so txtGotFocus does
            ' not clear the placeholder as soon as the tab opens.
            btnReportBug.Focus()
        ElseIf selected.Name = "tabTellaFriend" Then
            txtTAF_yourname.SelectAll()
            txtTAF_yourname.Focus()
        End If
    End Sub


    ''' <summary>
    ''' The placeholder is cleared only when the box still holds it exactly after trimming, so
    ''' anything the user typed is kept.
    ''' </summary>
    Private Sub txtGotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim thisTextBox As TextBox = CType(sender, TextBox)
        Select Case thisTextBox.Name
            Case "txtReportEmail"
                If thisTextBox.Text.Trim = "Please enter your email (optional)" Then thisTextBox.Text = ""
            Case "txtReportBug"
                If thisTextBox.Text.Trim = "Please write short description of the problem." Then thisTextBox.Text = ""
        End Select
    End Sub

    ''' <summary>
    ''' An emptied box gets its placeholder back. The submit check treats that placeholder as blank.
    ''' </summary>
    Private Sub txtLostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim thisTextBox As TextBox = CType(sender, TextBox)
        Select Case thisTextBox.Name
            Case "txtReportEmail"
                If thisTextBox.Text.Trim = "" Then thisTextBox.Text = "Please enter your email (optional)"
            Case "txtReportBug"
                If thisTextBox.Text.Trim = "" Then thisTextBox.Text = "Please write short description of the problem."
        End Select
    End Sub

    ''' <summary>
    ''' Fields are checked in this order: your name, your email (blank, then format), friend's name,
    ''' friend's email. The first failure shows a message, selects that field and stops.
    ''' </summary>
    Private Sub btnTAF_submit_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' first make sure that all fields are filled
        If txtTAF_yourname.Text.Trim = "" Then
            guiMessage.guiMessageBox.Show(Me, "Incomplete Details!", "Please enter your name so that your friend can recognize your name.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            txtTAF_yourname.SelectAll()
            txtTAF_yourname.Focus()
            Exit Sub
        End If
        If txtTAF_youremail.Text.Trim = "" Then
            guiMessage.guiMessageBox.Show(Me, "Incomplete Details!", "Please enter your email so that your friend can recognize your email id.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            txtTAF_youremail.SelectAll()
            txtTAF_youremail.Focus()
            Exit Sub
        Else
            If Not InternGeneral.ValidateEmail(txtTAF_youremail.Text.Trim) Then
                ' show invalid email message.
                guiMessage.guiMessageBox.Show(Me, "Invalid Email Id!", "You have entered an invalid email id, please enter correct email id to proceed.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
                txtTAF_youremail.SelectAll()
                txtTAF_youremail.Focus()
                Exit Sub
            End If
        End If
        If txtTAF_friendname.Text.Trim = "" Then
            guiMessage.guiMessageBox.Show(Me, "Incomplete Details!", "Please enter your friend's name so that we send a proper mail to your friend.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            txtTAF_friendname.SelectAll()
            txtTAF_friendname.Focus()
            Exit Sub
        End If
        If txtTAF_friendemail.Text.Trim = "" Then
            guiMessage.guiMessageBox.Show(Me, "Incomplete Details!", "Please enter your friend's email so that we can send a mail to your friend.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            txtTAF_friendemail.SelectAll()
            txtTAF_friendemail.Focus()
            Exit Sub
        Else
            If Not InternGeneral.ValidateEmail(txtTAF_friendemail.Text.Trim) Then
                ' show invalid email message.
                guiMessage.guiMessageBox.Show(Me, "Invalid Email Id!", "You have entered an invalid email id, please enter correct email id to proceed.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK)
                txtTAF_friendemail.SelectAll()
                txtTAF_friendemail.Focus()
                Exit Sub
            End If
        End If

        ' start sending email.
        Try
            Cursor = Cursors.Wait

            post = New Zalsalor.Intrn.Webpost

            ' The recipient is the friend's email. The message text joins the sender's trimmed
            ' name and email in parentheses before the fixed description of LiveCricket.
            post.PostFeedbackAsync(Webpost.Enum_FeedbackType.Link, "LiveCricket", txtTAF_yourname.Text.Trim, "LiveCricket", txtTAF_friendemail.Text.Trim, txtTAF_friendname.Text.Trim, txtTAF_youremail.Text.Trim, txtTAF_yourname.Text.Trim & " (" & txtTAF_youremail.Text.Trim & ") tells you about LiveCricket Ball-by-Ball Desktop Scorecard and ScoreTicker.")

            IsEnabled = False

            btnTAF_submit.Content = "sending..."
            btnTAF_submit.IsEnabled = False


        Catch ex As Exception
            ' A failure is reported as Link so that post_Submitted restores the tell-a-friend
            ' button.
            post_Submitted(False, Webpost.Enum_FeedbackType.Link)
        End Try

    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim thisTextbox As TextBox = CType(sender, TextBox)
        ' Selecting all on focus means typing replaces the existing text.
        thisTextbox.SelectAll()
    End Sub
End Class
