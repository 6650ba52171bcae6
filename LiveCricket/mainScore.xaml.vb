' Shows a live cricket score ticker as a WPF window that slides in from the right edge of the
' screen and can show either a full panel or a narrow half strip. When the window loads, it calls
' updateScoreTicker on the UI thread. That method builds a fresh LiveCommentary fetcher and wires
' up its update and error events. The update handler fills the score text blocks, chooses a splash
' message for the latest ball, and positions or animates the window. Moves between the hidden,
' full and half states (tracked in currDisplay) use Left-property animations; their Completed
' handlers set the final Left and clear scoreTickerInProgress, which the mouse and layout handlers
' check. A timer re-fetches at the configured interval, the vertical position is stored as a
' percentage of the working-area height, and FinalTask tears everything down and shows the main
' window again.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Windows.Media.Animation
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Threading
Imports System.Timers
Imports Zalsalor.Native
Imports System.Text.RegularExpressions

Imports common = LC.common
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

''' <summary>
''' Ticker window class. Nearly all shared state is kept in fields: currDisplay and view for layout,
''' scoreTickerInProgress for animations, the timers, and the latest match details.
''' </summary>
Public Class mainScore
    ''' <summary>
    ''' Feed address used in online mode. updateScoreTicker trims it, and a blank value means no
    ''' fetch is started.
    ''' </summary>
    Public scorecardURL As String = ""
    ''' <summary>
    ''' _strErrorLog starts as Nothing and takes the last non-empty error log from the error
    ''' handler, so the feedback dialogs can attach it. _strMatchStatus takes a copy of the third
    ''' right-hand line after each successful update.
    ''' </summary>
    Private _strErrorLog As String, _strMatchStatus As String = ""

    ''' <summary>
    ''' Starts as full, but Loaded sets it to hidden before the first fetch so that the first update
    ''' slides the ticker in.
    ''' </summary>
    Dim currDisplay As enum_currDisplayType = enum_currDisplayType.full
    ''' <summary>
    ''' The layout the user asked for. When it is half, each completed slide to full starts a
    ''' ten-second timer that collapses the ticker back to the half strip.
    ''' </summary>
    Dim view As enum_ViewType
#Region "Live Commentary Fetch"
    ''' <summary>
    ''' Ball number of the last splash shown. SplashScoreTicker exits when called again with the
    ''' same value, so repeated fetches of the same ball splash only once. Completed matches pass -1
    ''' instead of 0 so that they differ from this initial 0.
    ''' </summary>
    Dim lastSplashBall As Single = 0

    ''' <summary>
    ''' A System.Timers timer, so Elapsed fires on a thread-pool thread and its handler has to
    ''' marshal the work onto the dispatcher.
    ''' </summary>
    Private WithEvents trmLiveCommentary As Timers.Timer
    Private liveCommentary As Scorecard.Cricket.LiveCommentary
    ''' <summary>
    ''' True from Loaded until the first non-null update arrives. That update then hides the main
    ''' window and clears the flag.
    ''' </summary>
    Dim boolInitialLoading As Boolean = False
    ''' <summary>
    ''' Latest non-null match details. The scorecard menu reads them to decide whether a scorecard
    ''' can be opened and to seed the dialog.
    ''' </summary>
    Dim initialScorecardLoading As Scorecard.Cricket.LiveCommentary.MatchDetails
    ''' <summary>
    ''' Counts generic fetch errors, up to three. Every update event resets it, even one carrying no
    ''' data.
    ''' </summary>
    Dim noInternetCount As Byte = 0

    ''' <summary>
    ''' Places the window vertically before it is shown. The stored position is a percentage of the
    ''' working-area height, so it survives a change of resolution.
    ''' </summary>
    Private Sub mainScore_Initialized(sender As System.Object, e As System.EventArgs) Handles Me.Initialized
        'Set Window Position to Last Saved position
        If common.AppCFG.TickerTopPosition = 0 Then 'Set Configuration for First Use...
            ' First run, when the stored value is 0: the ticker sits at the bottom of the working
            ' area. For example, with a height of 1040 and a MinHeight of 100, 940 becomes 90.38
            ' percent, which converts back to a Top of 940.
            Dim perc As Single = ConvertScreenHeightValToPercent(My.Computer.Screen.WorkingArea.Height - Me.MinHeight)

            Me.Top = ConvertPercentToScreenHeightVal(perc)
            common.AppCFG.TickerTopPosition = perc
        Else
            ' A saved percentage is turned back into pixels, clamped between 20 and the
            ' working-area height minus the window height, and then stored again so that a bad
            ' value is repaired.
            Me.Top = ConvertPercentToScreenHeightVal(common.AppCFG.TickerTopPosition)

            'In case there is problem with stored last top position
            If Me.Top < 20 Then
                Me.Top = 20
            ElseIf Me.Top > ScreenRect.Height - Me.Height Then
                Me.Top = ScreenRect.Height - Me.Height
            End If

            common.AppCFG.TickerTopPosition = ConvertScreenHeightValToPercent(Me.Top)
        End If
        ' Saved once after either branch, so the first-run default or the repaired value is
        ' persisted immediately.
        AppConfig.Save(common.AppCFG)

        'Animation Settings Initialisations
        Me.Left = My.Computer.Screen.WorkingArea.Width
        ' Setting Left to the full working-area width puts the window just off the right edge. The
        ' splash border and both bottom grids start invisible or zero height, so later animations
        ' begin from a hidden state.
        bdrSplashBase.Opacity = 0
        grdBottomOptions.Height = 0
        grdBottomTitle.Height = 0

        'First time Source Initialisation to add WndProc()
        AddHandler SourceInitialized, AddressOf mainScore_SourceInitialized
    End Sub

    ''' <summary>
    ''' While the half strip is shown, each layout pass re-anchors Left so that only btnLeftBack
    ''' plus 20 pixels stay on screen. It skips this during a slide animation so it does not fight
    ''' the animated Left. The full branch does nothing.
    ''' </summary>
    Private Sub mainScore_LayoutUpdated(sender As Object, e As System.EventArgs) Handles Me.LayoutUpdated
        If currDisplay = enum_currDisplayType.full Then

        ElseIf currDisplay = enum_currDisplayType.half Then
            If scoreTickerInProgress = False Then
                Me.Left = My.Computer.Screen.WorkingArea.Width - (Me.btnLeftBack.ActualWidth + 20)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Marks the initial load, sets the hidden state and a half-view preference, and then fetches
    ''' at once. The first update will therefore slide the ticker in and, ten seconds later,
    ''' collapse it to the half strip.
    ''' </summary>
    Private Sub mainScore_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        boolInitialLoading = True

        currDisplay = enum_currDisplayType.hidden
        view = enum_ViewType.half
        CallRefreshTicker()

        ' Dispatcher.Invoke from the UI thread runs updateScoreTicker synchronously, and in
        ' automatic mode that call creates a one-shot timer. This line then replaces it with an
        ' auto-resetting timer. The interval is in seconds times 1000, so a setting of 30 gives
        ' 30000 ms.
        If common.AppCFG.UpdateFreqType <> DBDec.enumUpdateDurationType.manual Then
            trmLiveCommentary = New Timers.Timer
            trmLiveCommentary.AutoReset = True
            trmLiveCommentary.Interval = common.AppCFG.UpdateFreqDuration * 1000
            trmLiveCommentary.Start()
        End If
    End Sub

    Private Sub PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        If e.Mode = Microsoft.Win32.PowerModes.Suspend Then
            'Code to execute when Power is switched from Resume to other e.g. R => S, R = > Logoff
        End If
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            'Code to execute when Power is switched from other to Resume e.g. S => R, L => R
        End If
        If e.Mode = Microsoft.Win32.PowerModes.StatusChange Then
            'Cannot say anything about Power change!!!!! 
        End If
    End Sub

    ''' <summary>
    ''' Counts "Poor Internet Connection." and "404: Not Found" errors against a threshold that
    ''' grows each time a message is shown. With a threshold of 3, the fourth error shows the box,
    ''' the threshold becomes 7 and the count resets. The next box needs eight more errors and
    ''' raises the threshold to 15.
    ''' </summary>
    Private poorInternetCount As Byte = 0, poorInternetTarget As Byte = 3
    ''' <summary>
    ''' Runs when the fetcher raises LiveCommentaryUpdate. It resets the generic error count, keeps
    ''' the details for the scorecard menu, pushes them into an open scorecard dialog, and on the
    ''' first update hides the main window. It then rewrites every text block and may start a
    ''' splash.
    ''' </summary>
    Private Sub liveCommentary_LiveCommentaryUpdate(liveScorecard As Scorecard.Cricket.LiveCommentary.MatchDetails)
        noInternetCount = 0

        ' A null payload still counts as contact with the server, because the error counter was
        ' reset above; nothing on screen changes.
        If liveScorecard Is Nothing Then Exit Sub

        initialScorecardLoading = liveScorecard

        If dialogScorecard IsNot Nothing Then
            dialogScorecard.CallRefreshScorecard(liveScorecard)
        End If

        ' On the first successful load, the main window is returned to normal state,
        ' LoadingScore(False) is called, and the window is hidden so that only the ticker remains
        ' visible.
        If boolInitialLoading = True Then
            Dim win As Window = Application.Current.MainWindow
            win.WindowState = WindowState.Normal
            common.LoadingScore(False)
            win.Hide()
            boolInitialLoading = False
        Else
            boolInitialLoading = False
        End If


        ' All display work sits inside a Try with an empty Catch. A missing field or a failed
        ' split ends the update silently, leaving any text already assigned in this pass on
        ' screen.
        Try
            Dim currBallCommentry As Scorecard.Cricket.LiveCommentary.Commentary = Nothing
            ' Entry 0 is taken as the newest ball; with no commentary, currBallCommentry stays
            ' Nothing.
            If liveScorecard.Commentary.Count > 0 Then
                currBallCommentry = liveScorecard.Commentary(0)
                If currBallCommentry.Comments.Contains(",") Then
                    ' When the text after the first comma of the latest entry starts with "out",
                    ' the previous entry, where there is one, is used instead.
                    If liveScorecard.Commentary.Count > 1 AndAlso currBallCommentry.Comments.Split(",")(1).Trim.StartsWith("out") Then
                        currBallCommentry = liveScorecard.Commentary(1)
                    End If
                End If
            End If

            ' Left panel shows the batting side's runs and wickets, for example "145/3", and its
            ' overs, for example "18.2 Ovrs".
            tblLeft_Score.Text = liveScorecard.CurrentScores.bat_teamruns & "/" & liveScorecard.CurrentScores.bat_teamwkts
            tblLeft_Overs.Text = liveScorecard.CurrentScores.bat_teamovers & " Ovrs"

            ' A batting team name means play has begun. Without one, the else branch shows the
            ' home and away team names and the series instead.
            If liveScorecard.CurrentScores.bat_teamname IsNot Nothing Then
                imgTeam1.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("images\bat_icon.png", UriKind.RelativeOrAbsolute))
                imgTeam2.Source = New System.Windows.Media.Imaging.BitmapImage(New Uri("images\ball.ico", UriKind.RelativeOrAbsolute))

                ' With no second-innings batting team, this is the first innings, so only team 1
                ' is filled and the team 2 fields are blanked.
                If liveScorecard.Innings02.BattingTeamName Is Nothing Then
                    tblTeam1.Text = liveScorecard.CurrentScores.bat_teamname
                    tblTeam1_Score.Text = liveScorecard.CurrentScores.bat_teamruns & "/" & liveScorecard.CurrentScores.bat_teamwkts
                    tblTeam2.Text = ""
                    tblTeam2_Score.Text = ""
                Else
                    ' Team 1 is always the side batting now. Team 2 shows the totals of the other
                    ' innings: innings 1 when the current side is the innings-2 batting team,
                    ' otherwise innings 2.
                    If (liveScorecard.CurrentScores.bat_teamname = liveScorecard.Innings02.BattingTeamName) Then
                        tblTeam1.Text = liveScorecard.CurrentScores.bat_teamname
                        tblTeam1_Score.Text = liveScorecard.CurrentScores.bat_teamruns & "/" & liveScorecard.CurrentScores.bat_teamwkts
                        tblTeam2.Text = liveScorecard.Innings01.BattingTeamName
                        tblTeam2_Score.Text = liveScorecard.Innings01.totalruns & "/" & liveScorecard.Innings01.totalwickets
                    Else
                        tblTeam1.Text = liveScorecard.CurrentScores.bat_teamname
                        tblTeam1_Score.Text = liveScorecard.CurrentScores.bat_teamruns & "/" & liveScorecard.CurrentScores.bat_teamwkts
                        tblTeam2.Text = liveScorecard.Innings02.BattingTeamName
                        tblTeam2_Score.Text = liveScorecard.Innings02.totalruns & "/" & liveScorecard.Innings02.totalwickets
                    End If
                End If
                ' Before the match starts, a known toss winner gives a two-line toss summary. The
                ' decision text "batting" (any case) becomes "Bat", and any other value becomes
                ' "Bowl".
                If liveScorecard.Match.State = "preview" Then
                    If liveScorecard.Match.Toss.winner <> Nothing AndAlso liveScorecard.Match.Toss.winner <> "" Then
                        tblRight_Line01.Text = liveScorecard.Match.Toss.winner & " won the toss and "
                        tblRight_Line02a.Text = "elected to " & IIf(liveScorecard.Match.Toss.decision.ToLower = "batting", "Bat", "Bowl") & " first"
                        tblRight_Line02b.Text = ""
                        tblRight_Line03.Text = ""
                    Else
                        tblRight_Line01.Text = "Match yet to Start"
                        tblRight_Line02a.Text = "C.RR: 0.00"
                        tblRight_Line02b.Text = "( Last 5 Ovrs: 0/0 )"
                        tblRight_Line03.Text = ""
                    End If
                Else
                    ' During play, the right panel shows the batting side, the current run rate,
                    ' runs and wickets from the last five overs, and the PreviousOvers3 text.
                    tblRight_Line01.Text = "Batting Side: " & liveScorecard.CurrentScores.bat_teamname
                    tblRight_Line02a.Text = "C.RR: " & liveScorecard.CurrentScores.curr_runrate
                    tblRight_Line02b.Text = "( Last 5 Ovrs: " & liveScorecard.CurrentScores.lastfiveovers.runs & "/" _
                                            & liveScorecard.CurrentScores.lastfiveovers.wickets & " )"
                    tblRight_Line03.Text = liveScorecard.PreviousOvers3
                End If
                ' A finished match that ended in a win replaces the first right-hand line with the
                ' status text. The splash then shows the series and status with normal colours and
                ' no blinking, because line01a is empty.
                If liveScorecard.Match.State = "complete" Then
                    If liveScorecard.Match.Result.type = "win" Then
                        tblRight_Line01.Text = liveScorecard.CurrentScores.status
                    End If

                    If liveScorecard.Commentary.Count > 0 Then
                        ' A CurrentBall of 0 is sent as -1 so that the value differs from the
                        ' initial lastSplashBall of 0 and the result splash appears once.
                        SplashScoreTicker(IIf(currBallCommentry.CurrentBall = 0, -1, currBallCommentry.CurrentBall), 0, False, "", liveScorecard.Match.Series, liveScorecard.CurrentScores.status)
                    End If
                ElseIf liveScorecard.Match.State = "abandon" Then
                    ' Abandoned matches get the same result splash, keyed the same way on the
                    ' latest ball.
                    SplashScoreTicker(IIf(currBallCommentry.CurrentBall = 0, -1, currBallCommentry.CurrentBall), 0, False, "", liveScorecard.Match.Series, liveScorecard.CurrentScores.status)
                Else
                    ' In a live or preview match, a zero run total is shown as "-/-" rather than
                    ' "0/0" on the left.
                    If liveScorecard.CurrentScores.bat_teamruns = 0 Then
                        tblLeft_Score.Text = "-/-"
                    End If
                End If
            Else
                ' No batting side yet, so only the two team names and the series are shown, with
                ' an explicit not-started line.
                tblTeam1.Text = liveScorecard.Match.TeamHome
                tblTeam2.Text = liveScorecard.Match.TeamAway
                tblTeam1_Score.Text = ""
                tblTeam2_Score.Text = ""

                tblRight_Line01.Text = liveScorecard.Match.Series
                tblRight_Line02a.Text = ""
                tblRight_Line02b.Text = ""
                tblRight_Line03.Text = "Match not started yet."
            End If
            'Batting View Change
            tblBatsman1.Text = liveScorecard.CurrentScores.bat_batsman1.name
            ' Batsman score as runs with balls faced in brackets, for example "54 (37)".
            tblBatsman1_Score.Text = liveScorecard.CurrentScores.bat_batsman1.runs & _
                " (" & liveScorecard.CurrentScores.bat_batsman1.balls_faced & ")"
            tblBatsman2.Text = liveScorecard.CurrentScores.bat_batsman2.name
            tblBatsman2_Score.Text = liveScorecard.CurrentScores.bat_batsman2.runs & _
                " (" & liveScorecard.CurrentScores.bat_batsman2.balls_faced & ")"

            'Bowling View Change
            tblBowler1.Text = liveScorecard.CurrentScores.bwl_bowler1.name
            ' Bowler figures as overs-maidens-runs-wickets, for example "3.2-0-21-1".
            tblBowler1_Figures.Text = liveScorecard.CurrentScores.bwl_bowler1.overs & "-" & liveScorecard.CurrentScores.bwl_bowler1.maidens & "-" & _
                liveScorecard.CurrentScores.bwl_bowler1.runs & "-" & liveScorecard.CurrentScores.bwl_bowler1.wickets

            tblBowler2.Text = liveScorecard.CurrentScores.bwl_bowler2.name
            tblBowler2_Figures.Text = liveScorecard.CurrentScores.bwl_bowler2.overs & "-" & liveScorecard.CurrentScores.bwl_bowler2.maidens & "-" & _
                liveScorecard.CurrentScores.bwl_bowler2.runs & "-" & liveScorecard.CurrentScores.bwl_bowler2.wickets

            'Change View
            If currDisplay = enum_currDisplayType.hidden Then
                ' First display after loading: the window is placed off the right edge and slid
                ' in, unless a slide is already running.
                Me.Left = My.Computer.Screen.WorkingArea.Width
                If scoreTickerInProgress = False Then
                    ShowScoreTicker()
                End If
            ElseIf currDisplay = enum_currDisplayType.full Then
                If scoreTickerInProgress = False Then
                    ' Full ticker: pins the window's right edge to the screen's right edge,
                    ' because the window width may change with the new text.
                    Me.Left = My.Computer.Screen.WorkingArea.Width - Me.ActualWidth
                End If
            ElseIf currDisplay = enum_currDisplayType.half Then
                If scoreTickerInProgress = False Then
                    ' Half strip: only btnLeftBack plus a 20-pixel margin stays visible. For
                    ' example, on a 1920-wide screen with a 30-pixel button, Left is 1870.
                    Me.Left = My.Computer.Screen.WorkingArea.Width - (Me.btnLeftBack.ActualWidth + 20)
                End If
            End If

            'Splash Ticker
            If common.AppCFG.TickerFlashStatus = True Then
                ' Splash selection needs commentary and a nonzero ball number. Scoring balls
                ' without a dismissal branch on runs and extras. Zero-run balls are checked for an
                ' out event, then a fifty or hundred, then a zero-run wide or no-ball.
                If liveScorecard.Commentary.Count > 0 Then
                    If currBallCommentry.CurrentBall <> 0 Then
                        If currBallCommentry.Runs <> 0 Then
                            ' An empty OutType means the scoring ball was not a dismissal;
                            ' otherwise the out branch below is used.
                            If currBallCommentry.OutType = "" Then
                                Select Case currBallCommentry.Runs
                                    Case 4
                                        If common.AppCFG.TickerFlashFours = True Then
                                            ' The batsman's name is the text after the first " to
                                            ' " in WhomToWho, so "Bowler to Batsman" yields
                                            ' "Batsman". If " to " is missing, index 1 throws and
                                            ' the outer Catch ends the update.
                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, Split(currBallCommentry.WhomToWho, " to ")(1) & " hits a FOUR!!", currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "It's a FOUR!!")
                                        End If
                                    Case 6
                                        If common.AppCFG.TickerFlashSixes = True Then
                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, Split(currBallCommentry.WhomToWho, " to ")(1) & " hits a SIX!!", currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "It's a Super SIXER!!")
                                        End If
                                    Case Else
                                        ' Any other run count (1, 2, 3, 5 and so on) without
                                        ' extras is gated by the singles setting. Wides and
                                        ' no-balls each have their own setting.
                                        If currBallCommentry.Extras = Scorecard.Cricket.LiveCommentary.Commentary.enum_Extras._None Then
                                            If common.AppCFG.TickerFlashSingles = True Then
                                                SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, "", currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.Runs & " run(s) taken")
                                            End If
                                        Else
                                            Select Case currBallCommentry.Extras
                                                Case Scorecard.Cricket.LiveCommentary.Commentary.enum_Extras.wides
                                                    If common.AppCFG.TickerFlashWide = True Then
                                                        If currBallCommentry.Runs <> 0 Then
                                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "(" & currBallCommentry.Runs & " run) and It's a WIDE!!")
                                                        Else
                                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "It's a WIDE!!")
                                                        End If
                                                    End If
                                                Case Scorecard.Cricket.LiveCommentary.Commentary.enum_Extras.noballs
                                                    If common.AppCFG.TickerFlashNoBall = True Then
                                                        If currBallCommentry.Runs <> 0 Then
                                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "(" & currBallCommentry.Runs & " runs) NO BALL!!")
                                                        Else
                                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "NO BALL!!")
                                                        End If
                                                    End If
                                            End Select
                                        End If
                                End Select
                            Else
                                ' A dismissal on a scoring ball uses the out colour scheme. The
                                ' batsman named in the second line is taken from WhomToWho as
                                ' above.
                                If common.AppCFG.TickerFlashOUT = True Then
                                    If currBallCommentry.Runs <> 0 Then
                                        SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, True, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, Split(currBallCommentry.WhomToWho, " to ")(1) & " is OUT!!", "(" & currBallCommentry.Runs & "runs) + THATS OUT!! " & currBallCommentry.OutType & "!!")
                                    Else
                                        SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, True, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, Split(currBallCommentry.WhomToWho, " to ")(1) & " is OUT!!", "THATS OUT!! " & currBallCommentry.OutType & "!!")
                                    End If
                                End If
                            End If
                        ElseIf currBallCommentry.Event = Scorecard.Cricket.LiveCommentary.Commentary.enum_Event._Out Then
                            ' A zero-run ball whose event is an out still splashes as a dismissal
                            ' when that setting is on.
                            If common.AppCFG.TickerFlashOUT = True Then
                                SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, True, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, Split(currBallCommentry.WhomToWho, " to ")(1) & " is OUT!!", "THATS OUT!! " & currBallCommentry.OutType & "!!")
                            End If
                        ElseIf currBallCommentry.Event = Scorecard.Cricket.LiveCommentary.Commentary.enum_Event._50_runs Then
                            ' The batsman whose name ends in "*" has that last character removed,
                            ' so "Name*" becomes "Name". Otherwise batsman 2's name loses its last
                            ' character. Milestone splashes are gated only by the global flash
                            ' setting.
                            Dim batsmanName As String = ""
                            If liveScorecard.CurrentScores.bat_batsman1.name.EndsWith("*") Then
                                batsmanName = liveScorecard.CurrentScores.bat_batsman1.name.Substring(0, liveScorecard.CurrentScores.bat_batsman1.name.Length - 1)
                            Else
                                batsmanName = liveScorecard.CurrentScores.bat_batsman2.name.Substring(0, liveScorecard.CurrentScores.bat_batsman2.name.Length - 1)
                            End If

                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, batsmanName & " - FIFTY!!!")
                        ElseIf currBallCommentry.Event = Scorecard.Cricket.LiveCommentary.Commentary.enum_Event._100_runs Then
                            ' Same name handling as the fifty case, for a hundred.
                            Dim batsmanName As String = ""
                            If liveScorecard.CurrentScores.bat_batsman1.name.EndsWith("*") Then
                                batsmanName = liveScorecard.CurrentScores.bat_batsman1.name.Substring(0, liveScorecard.CurrentScores.bat_batsman1.name.Length - 1)
                            Else
                                batsmanName = liveScorecard.CurrentScores.bat_batsman2.name.Substring(0, liveScorecard.CurrentScores.bat_batsman2.name.Length - 1)
                            End If

                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, batsmanName & " - HUNDERED!!!")
                        Else
                            'Wide Ball
                            Select Case currBallCommentry.Extras
                                ' Reached only for zero-run balls with no out or milestone event,
                                ' so wides and no-balls here carry no runs.
                                Case Scorecard.Cricket.LiveCommentary.Commentary.enum_Extras.wides
                                    If common.AppCFG.TickerFlashWide = True Then
                                        If currBallCommentry.Runs <> 0 Then
                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "(" & currBallCommentry.Runs & " run) and It's a WIDE!!")
                                        Else
                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "It's a WIDE!!")
                                        End If
                                    End If
                                Case Scorecard.Cricket.LiveCommentary.Commentary.enum_Extras.noballs
                                    If common.AppCFG.TickerFlashNoBall = True Then
                                        If currBallCommentry.Runs <> 0 Then
                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "(" & currBallCommentry.Runs & " runs) NO BALL!!")
                                        Else
                                            SplashScoreTicker(currBallCommentry.CurrentBall, currBallCommentry.Runs, False, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, currBallCommentry.CurrentBall & " - " & currBallCommentry.WhomToWho, "NO BALL!!")
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                End If
            End If

            ' Stores the third right-hand line as the match status after a pass with no exception.
            _strMatchStatus = tblRight_Line03.Text
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs when the fetcher raises LiveCommentaryError, and dispatches on the exact message text.
    ''' Slow connections and 404s share a growing threshold, and a 404 run that reaches it closes
    ''' the ticker. Other errors close it after three failures, and a non-empty error log slows
    ''' polling to five minutes.
    ''' </summary>
    Private Sub liveCommentary_LiveCommentaryError(errorSubmission As Boolean, message As String, errorLog As String)
        ' Slow connection: warns when the threshold is passed but keeps the ticker running.
        If message = "Poor Internet Connection." Then
            poorInternetCount += 1
            If poorInternetCount > poorInternetTarget Then
                poorInternetTarget += poorInternetCount
                poorInternetCount = 0
                guiMessage.guiMessageBox.Show("Slow or No Internet Connection", "Either you have slow internet connection or no connectivity. Please check your internet connection or you may not be properly updated." & vbNewLine & vbNewLine & _
                                              "Please wait while I try to re-connect the server again. If you continuously see this message again and again then please change the Update Frequency setting to some higher value(higher than 15-20 sec) and also close Live Cricket and check your internet connection. ", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End If
        ElseIf message = "404: Not Found" Then
            ' Each 404 updates the shared loading text with the attempt count. Passing the
            ' threshold shows a message, closes this window and runs FinalTask.
            poorInternetCount += 1
            common.pubMain_tlbLoading.Text = "Please wait while loading..." & vbNewLine & "Unable to connect server....reconnecting..." & vbNewLine & "Reconnecting Attempt : " & poorInternetCount
            If poorInternetCount > poorInternetTarget Then
                poorInternetTarget += poorInternetCount
                poorInternetCount = 0
                guiMessage.guiMessageBox.Show("Unable to connect Feed Server!", "Either you have no connectivity or the feed server is unreachable/under heavy load (which is very very rare). Please check your internet connection or you may not be properly updated." & vbNewLine & vbNewLine, "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Close()
                FinalTask()
            End If
        Else
            ' Other errors are counted only for intervals under 300 seconds and while a timer
            ' exists. An interval of 300000 ms means the unknown-error back-off below is active,
            ' so counting stops. The third counted error shows a message and runs FinalTask. The
            ' guard keeps the counter from moving past 3.
            If common.AppCFG.UpdateFreqDuration < 300 Then
                If trmLiveCommentary IsNot Nothing Then
                    If trmLiveCommentary.Interval = 300000 Then Exit Sub
                    If noInternetCount < 3 Then
                        noInternetCount += 1
                        If noInternetCount = 3 Then
                            guiMessage.guiMessageBox.Show("Connection Error!", "Either you have no connectivity or the server is unreachable/under heavy load (which is very very rare). Please check your internet connection or you may not be properly updated." & vbNewLine & vbNewLine, "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            FinalTask()
                        End If
                    End If
                End If
            End If
            ' A non-empty log is kept for the feedback dialogs, and the next automatic update is
            ' pushed out to 300000 ms, which is five minutes. trmLiveCommentary_Elapsed restores
            ' the configured interval after that tick.
            If errorLog <> "" Then
                _strErrorLog = errorLog
                If trmLiveCommentary IsNot Nothing Then trmLiveCommentary.Interval = 300000
                guiMessage.guiMessageBox.Show("Unknown Error", "There is an unknown error while updating Score Ticker." & vbNewLine & vbNewLine & "Please report this error to the author's website." & vbNewLine & vbNewLine & "PS: Next automatic Score Ticker update will be after 5 mins, so please be patient.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs updateScoreTicker on the UI thread and waits for it. It is used on load, on clicks in
    ''' manual mode, and after the settings dialog reports a change.
    ''' </summary>
    Sub CallRefreshTicker()
        Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New System.Windows.Forms.MethodInvoker(AddressOf updateScoreTicker))
    End Sub

    ''' <summary>
    ''' Fires on a thread-pool thread and blocks there until the fetch has been started on the UI
    ''' thread. Resetting the interval afterwards picks up a new setting and also ends the
    ''' five-minute error back-off.
    ''' </summary>
    Private Sub trmLiveCommentary_Elapsed(sender As Object, e As ElapsedEventArgs) Handles trmLiveCommentary.Elapsed
        Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New System.Windows.Forms.MethodInvoker(AddressOf updateScoreTicker))
        trmLiveCommentary.Interval = common.AppCFG.UpdateFreqDuration * 1000
    End Sub
    ''' <summary>
    ''' Brings the timer in line with the update mode and then starts one fetch. Manual mode shows
    ''' the refresh menu and tooltip and disposes the timer. Automatic mode hides them and creates a
    ''' timer only when none exists.
    ''' </summary>
    Private Sub updateScoreTicker()
        If common.AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.manual Then
            mnuRefreshTicker.Visibility = Windows.Visibility.Visible
            Me.ToolTip = "Click to Refresh"
            If trmLiveCommentary IsNot Nothing Then
                trmLiveCommentary.Stop()
                trmLiveCommentary.Close()
            End If
            trmLiveCommentary = Nothing
        Else
            mnuRefreshTicker.Visibility = Windows.Visibility.Collapsed
            Me.ToolTip = Nothing

            If trmLiveCommentary Is Nothing Then
                trmLiveCommentary = New Timers.Timer
                ' Timers created here are one-shot, unlike the auto-resetting one that Loaded
                ' creates. This path is reached when no timer exists, for example after switching
                ' from manual mode in settings.
                trmLiveCommentary.AutoReset = False
                trmLiveCommentary.Interval = common.AppCFG.UpdateFreqDuration * 1000
                trmLiveCommentary.Start()
            End If
        End If
        ' A new fetcher is built on every refresh, and both handlers and the application version
        ' are set before the fetch starts, so its events reach this window.
        liveCommentary = New Scorecard.Cricket.LiveCommentary
        AddHandler liveCommentary.LiveCommentaryUpdate, AddressOf liveCommentary_LiveCommentaryUpdate
        AddHandler liveCommentary.LiveCommentaryError, AddressOf liveCommentary_LiveCommentaryError
        liveCommentary.AppVersion = My.Application.Info.Version.ToString

        ' Offline mode reads from the stored offline URL. Online, an empty scorecardURL means no
        ' fetch and therefore neither an update nor an error event.
        If DBDec.pubMain_Mode = DBDec.SoftwareMode.OFFLINE Then
            liveCommentary.FetchLiveCommentry(DBDec.pubMain_OfflineCommURL, True)
        ElseIf scorecardURL.Trim <> "" Then
            liveCommentary.FetchLiveCommentry(scorecardURL.Trim)
        End If

    End Sub
#End Region

#Region "Splash Score Ticker"
    ''' <summary>
    ''' One keyframe animation is shared by all splashes and drives the splash border's opacity. Its
    ''' Completed event is handled by aniSplash_Completed.
    ''' </summary>
    Dim WithEvents aniSplash As DoubleAnimationUsingKeyFrames = New DoubleAnimationUsingKeyFrames
    ''' <summary>
    ''' Shows a nine-second splash over the ticker. currBall is the de-duplication key, runs and out
    ''' choose the colour resources, line01a and line01b alternate when both are non-empty, and
    ''' line02 stays steady.
    ''' </summary>
    Private Sub SplashScoreTicker(ByVal currBall As Single, ByVal runs As Byte, ByVal out As Boolean, ByVal line01a As String, ByVal line01b As String, ByVal line02 As String)
        'Same ball already in progress
        If lastSplashBall = currBall Then Exit Sub

        ' The ball is recorded before any drawing, so a second update for the same ball during the
        ' animation is ignored. A half strip is then widened to full so that the splash can be
        ' seen.
        lastSplashBall = currBall

        'Switch to Full Ticker
        If currDisplay = enum_currDisplayType.half Then ShowScoreTicker()

        'Normal Splash
        If out = False Then
            'Select Splash Type
            Select Case runs
                ' Every run value currently selects the same background and foreground resources;
                ' only the out branch uses different ones.
                Case 4
                    bdrSplashBase.Background = FindResource("gradSplashFour")
                Case 5
                    bdrSplashBase.Background = FindResource("gradSplashFour")
                Case 6
                    bdrSplashBase.Background = FindResource("gradSplashFour")
                Case Else
                    bdrSplashBase.Background = FindResource("gradSplashFour")
            End Select
            tblSplashLine1a.Foreground = FindResource("solidSplashFour_Foreground")
            tblSplashLine1b.Foreground = FindResource("solidSplashFour_Foreground")
            tblSplashLine2.Foreground = FindResource("solidSplashFour_Foreground")
            'Is Out Splash
        ElseIf out = True Then
            ' Dismissals use their own background and text brushes.
            bdrSplashBase.Background = FindResource("gradSplashOut")
            tblSplashLine1a.Foreground = FindResource("solidSplashOut_Foreground")
            tblSplashLine1b.Foreground = FindResource("solidSplashOut_Foreground")
            tblSplashLine2.Foreground = FindResource("solidSplashOut_Foreground")
        End If

        tblSplashLine1a.Text = line01a
        tblSplashLine1b.Text = line01b
        tblSplashLine2.Text = line02

        ' Border opacity rises from 0 to 1 in the first half second, holds until 8.5 seconds, and
        ' fades out by 9 seconds.
        aniSplash.BeginTime = TimeSpan.FromSeconds(0)
        aniSplash.Duration = TimeSpan.FromSeconds(9)

        aniSplash.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(0)))
        aniSplash.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(0.5)))
        aniSplash.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(8.5)))
        aniSplash.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(9)))

        Dim aniSplashLine01 As New DoubleAnimationUsingKeyFrames
        Dim aniSplashLine02 As New DoubleAnimationUsingKeyFrames
        'If line 01 & 02 both exists then they both will either blink or visible

        If line01a.Trim <> "" And line01b <> "" Then
            aniSplashLine01.BeginTime = TimeSpan.FromSeconds(0)
            aniSplashLine01.Duration = TimeSpan.FromSeconds(9)

            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(0)))
            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(0.5)))
            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(3)))
            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(3.5)))
            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(5)))
            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(5.5)))
            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(7)))
            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(7.5)))
            aniSplashLine01.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(9)))

            aniSplashLine02.BeginTime = TimeSpan.FromSeconds(0)
            aniSplashLine02.Duration = TimeSpan.FromSeconds(8)

            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(0)))
            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(0.5)))
            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(3)))
            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(3.5)))
            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(5)))
            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(5.5)))
            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(7)))
            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(7.5)))
            aniSplashLine02.KeyFrames.Add(New SplineDoubleKeyFrame(1, TimeSpan.FromSeconds(9)))

            tblSplashLine1a.BeginAnimation(TextBlock.OpacityProperty, aniSplashLine01)
            tblSplashLine1b.BeginAnimation(TextBlock.OpacityProperty, aniSplashLine02)
        Else
            ' Otherwise both text blocks are fully opaque. An empty line01a simply shows nothing,
            ' leaving line01b steady.
            tblSplashLine1a.Opacity = 1
            tblSplashLine1b.Opacity = 1
        End If
        ' The border fade starts last. When it ends, aniSplash_Completed may collapse the ticker.
        bdrSplashBase.BeginAnimation(Grid.OpacityProperty, aniSplash)
    End Sub
    ''' <summary>
    ''' After a splash finishes, the ticker collapses again only if the display is the half strip at
    ''' that moment.
    ''' </summary>
    Private Sub aniSplash_Completed(sender As Object, e As EventArgs) Handles aniSplash.Completed
        'If Half Score Ticker then expand it once after splash animation is complete
        If currDisplay = enum_currDisplayType.half Then AutoHalfScoreTicker()
    End Sub

#End Region

#Region "Score Ticker Resize Animation"
    Dim boolPreviousHalfTicker As Boolean = False
    ''' <summary>
    ''' True while a horizontal slide is animating Left. It keeps the layout, update, drag and
    ''' mouse-leave handlers from changing position or size mid-slide, and it is cleared by the
    ''' slide's Completed handler.
    ''' </summary>
    Dim scoreTickerInProgress As Boolean = False
    Dim WithEvents aniShowScoreTicker As New DoubleAnimation
    ''' <summary>
    ''' Reveals the right-hand text lines and slides the window from its current Left until its
    ''' right edge meets the screen edge, taking half a second and accelerating throughout.
    ''' currDisplay becomes full at once, before the slide finishes.
    ''' </summary>
    Private Sub ShowScoreTicker()
        tblRight_Line01.Visibility = Windows.Visibility.Visible
        tblRight_Line02a.Visibility = Windows.Visibility.Visible
        tblRight_Line02b.Visibility = Windows.Visibility.Visible
        tblRight_Line03.Visibility = Windows.Visibility.Visible

        scoreTickerInProgress = True
        aniShowScoreTicker.From = Me.Left
        aniShowScoreTicker.To = My.Computer.Screen.WorkingArea.Width - Me.ActualWidth
        ' FillBehavior.Stop drops the animated value when the slide ends, which is why the
        ' Completed handler assigns Left explicitly.
        aniShowScoreTicker.FillBehavior = FillBehavior.Stop
        aniShowScoreTicker.Duration = TimeSpan.FromSeconds(0.5)
        aniShowScoreTicker.AccelerationRatio = 1
        Me.BeginAnimation(Window.LeftProperty, aniShowScoreTicker)
        currDisplay = enum_currDisplayType.full
    End Sub
    ''' <summary>
    ''' Finishes a slide. In the full state it pins Left, arms the auto-collapse timer when the
    ''' preferred view is half, opens the bottom bar, and sets the menu header that other handlers
    ''' read to tell the two states apart.
    ''' </summary>
    Private Sub aniShowScoreTicker_Completed(sender As Object, e As EventArgs) Handles aniShowScoreTicker.Completed
        If currDisplay = enum_currDisplayType.full Then
            Me.Left = My.Computer.Screen.WorkingArea.Width - Me.ActualWidth
            If view = enum_ViewType.half Then
                tmrAutoHalfTicker = New Timers.Timer
                tmrAutoHalfTicker.AutoReset = False
                ' 10000 ms, so a full ticker in half-view preference collapses ten seconds after
                ' it finishes sliding in.
                tmrAutoHalfTicker.Interval = 10000
                tmrAutoHalfTicker.Start()
            End If
            ShowHideBottomBar(True)
            mnuSummaryDetail.Header = "Summary"
        ElseIf currDisplay = enum_currDisplayType.half Then
            ' Used when a half collapse began while this slide was still running; the header then
            ' offers the detailed view.
            Me.Left = My.Computer.Screen.WorkingArea.Width - (Me.btnLeftBack.ActualWidth + 20)
            mnuSummaryDetail.Header = "Detailed View"
        End If
        scoreTickerInProgress = False
    End Sub

    ''' <summary>
    ''' One-shot collapse timer, created on each completed full slide and stopped and dropped by
    ''' AutoHalfScoreTicker.
    ''' </summary>
    Dim WithEvents tmrAutoHalfTicker As Timers.Timer
    ''' <summary>
    ''' Elapsed fires on a thread-pool thread, so the collapse is run on the UI thread.
    ''' </summary>
    Private Sub tmrAutoHalfTicker_Elapsed(sender As Object, e As ElapsedEventArgs) Handles tmrAutoHalfTicker.Elapsed
        Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, New System.Windows.Forms.MethodInvoker(AddressOf AutoHalfScoreTicker))
    End Sub

    Dim WithEvents aniHideTicker As New DoubleAnimation
    ''' <summary>
    ''' Collapses the ticker to the half strip. It discards the pending timer, ends any drag, closes
    ''' the bottom bar, and slides Left to working-area width minus (btnLeftBack width + 20) over
    ''' half a second.
    ''' </summary>
    Private Sub AutoHalfScoreTicker()
        If tmrAutoHalfTicker IsNot Nothing Then
            tmrAutoHalfTicker.Stop()
            tmrAutoHalfTicker = Nothing
        End If

        ' A header already reading "detailed view" means the ticker is already the half strip, so
        ' nothing is done.
        If mnuSummaryDetail.Header.ToString.ToLower = "detailed view" Then 'Dont Auto Hide Ticker if the settings it's for Full Ticker
            Exit Sub
        End If

        ' Ends a drag in progress first, so the window snaps back to its pre-drag Left before the
        ' slide starts from it.
        DragFinalize()
        ShowHideBottomBar(False)

        scoreTickerInProgress = True
        aniHideTicker.From = Me.Left
        aniHideTicker.To = My.Computer.Screen.WorkingArea.Width - (Me.btnLeftBack.ActualWidth + 20)
        aniHideTicker.FillBehavior = FillBehavior.Stop
        aniHideTicker.Duration = TimeSpan.FromSeconds(0.5)
        aniHideTicker.AccelerationRatio = 1
        Me.BeginAnimation(Window.LeftProperty, aniHideTicker)

        currDisplay = enum_currDisplayType.half
    End Sub
    ''' <summary>
    ''' Pins the strip position and records it as dragStartLeft, so later drags snap back here
    ''' horizontally. It then collapses the right-hand lines and sets the header that offers the
    ''' detailed view.
    ''' </summary>
    Private Sub aniHideTicker_Completed(sender As Object, e As EventArgs) Handles aniHideTicker.Completed
        Me.Left = My.Computer.Screen.WorkingArea.Width - (Me.btnLeftBack.ActualWidth + 20)

        dragStartLeft = Left
        tblRight_Line01.Visibility = Windows.Visibility.Collapsed
        tblRight_Line02a.Visibility = Windows.Visibility.Collapsed
        tblRight_Line02b.Visibility = Windows.Visibility.Collapsed
        tblRight_Line03.Visibility = Windows.Visibility.Collapsed
        mnuSummaryDetail.Header = "Detailed View"
        scoreTickerInProgress = False
    End Sub

    ''' <summary>
    ''' One animation is shared by the show and hide paths of the bottom bar; its Completed handler
    ''' sets the final heights.
    ''' </summary>
    Dim WithEvents aniShowBottomGrid As New DoubleAnimation
    ''' <summary>
    ''' Opens or closes the bottom title grid over half a second. The target height is 74 while the
    ''' mouse is over the window (title plus the 21-pixel options row) and 53 otherwise. Opening is
    ''' skipped when the full ticker already shows either height, and closing is skipped when the
    ''' half strip already shows 0.
    ''' </summary>
    Private Sub ShowHideBottomBar(ByVal show As Boolean)
        If show = True Then
            If currDisplay = enum_currDisplayType.full And (grdBottomTitle.Height = 74 Or grdBottomTitle.Height = 53) Then
                Exit Sub
            End If
            grdBottomTitle.Height = 0
            aniShowBottomGrid.From = 0
            If Me.IsMouseOver = True Then
                aniShowBottomGrid.To = 74
            Else
                aniShowBottomGrid.To = 53
            End If
            aniShowBottomGrid.Duration = TimeSpan.FromSeconds(0.5)
            aniShowBottomGrid.FillBehavior = FillBehavior.Stop
            aniShowBottomGrid.AccelerationRatio = 1
            grdBottomTitle.BeginAnimation(FrameworkElement.HeightProperty, aniShowBottomGrid)
        Else
            If currDisplay = enum_currDisplayType.half And grdBottomTitle.Height = 0 Then
                Exit Sub
            End If
            If Me.IsMouseOver = True Then
                grdBottomTitle.Height = 74
                aniShowBottomGrid.From = 74
            Else
                grdBottomTitle.Height = 53
                aniShowBottomGrid.From = 53
            End If
            aniShowBottomGrid.To = 0
            aniShowBottomGrid.Duration = TimeSpan.FromSeconds(0.5)
            aniShowBottomGrid.FillBehavior = FillBehavior.Stop
            aniShowBottomGrid.AccelerationRatio = 1
            grdBottomTitle.BeginAnimation(FrameworkElement.HeightProperty, aniShowBottomGrid)
        End If
    End Sub
    ''' <summary>
    ''' Because of FillBehavior.Stop, the real heights are set here. For the full ticker they depend
    ''' on the mouse: 74 and 21 when it is over the window, 53 and 0 when it is not. The half strip
    ''' gets 0.
    ''' </summary>
    Private Sub aniShowBottomGrid_Completed(sender As Object, e As EventArgs) Handles aniShowBottomGrid.Completed
        If currDisplay = enum_currDisplayType.full Then
            If Me.IsMouseOver = True Then
                grdBottomTitle.Height = 74
                grdBottomOptions.Height = 21
            Else
                grdBottomTitle.Height = 53
                grdBottomOptions.Height = 0
            End If
        ElseIf currDisplay = enum_currDisplayType.half Then
            grdBottomTitle.Height = 0
        End If
    End Sub
#End Region

#Region "Score Ticker Change View"
    ''' <summary>
    ''' The layout the user prefers; see the view field.
    ''' </summary>
    Private Enum enum_ViewType
        half
        full
    End Enum
    ''' <summary>
    ''' The layout currently on screen. Hidden is used only until the first slide-in after load.
    ''' </summary>
    Private Enum enum_currDisplayType
        half
        full
        hidden
    End Enum

    ''' <summary>
    ''' Double-click switches between full and half and records the choice as the preferred view.
    ''' The hidden state ignores it.
    ''' </summary>
    Private Sub mainScore_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDoubleClick
        If currDisplay = enum_currDisplayType.full Then
            view = enum_ViewType.half
            currDisplay = enum_currDisplayType.half
            AutoHalfScoreTicker()
        ElseIf currDisplay = enum_currDisplayType.half Then
            view = enum_ViewType.full
            currDisplay = enum_currDisplayType.full
            ShowScoreTicker()
        End If
    End Sub

    ''' <summary>
    ''' A left click brings an open scorecard dialog to the front. In manual update mode it also
    ''' fetches fresh scores.
    ''' </summary>
    Private Sub mainScore_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        If dialogScorecard IsNot Nothing Then
            dialogScorecard.Activate()
        End If
        If common.AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.manual Then
            CallRefreshTicker()
        End If
    End Sub

    ''' <summary>
    ''' The action is chosen by the header text, compared in lower case. Completion handlers set it
    ''' to "Summary" when full and "Detailed View" when half, so the item always offers the other
    ''' layout.
    ''' </summary>
    Private Sub mnuSummaryDetail_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim item As System.Windows.Controls.MenuItem = CType(sender, MenuItem) 'Convert it to a MenuItem to access the Header label.
        If item.Header.ToString.ToLower = "summary" Then
            view = enum_ViewType.half
            currDisplay = enum_currDisplayType.half
            AutoHalfScoreTicker()
        ElseIf item.Header.ToString.ToLower = "detailed view" Then
            view = enum_ViewType.full
            currDisplay = enum_currDisplayType.full
            ShowScoreTicker()
        End If
    End Sub

    ''' <summary>
    ''' Hover animations for the full ticker's options row and title grid.
    ''' </summary>
    Private WithEvents aniShowBottomOptions As DoubleAnimationUsingKeyFrames = New DoubleAnimationUsingKeyFrames
    Private WithEvents aniIncreaseBottomHeight As DoubleAnimationUsingKeyFrames = New DoubleAnimationUsingKeyFrames
    ''' <summary>
    ''' On entry in the full state, the options row grows from 0 to 21 and the title grid grows to
    ''' 74 over half a second. The title animation has only an end frame, so it starts from the
    ''' current height. Completed handlers then set the final values.
    ''' </summary>
    Private Sub mainScore_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        If currDisplay = enum_currDisplayType.full Then
            'Slow to Accelerate
            aniShowBottomOptions.BeginTime = TimeSpan.FromSeconds(0)
            aniShowBottomOptions.Duration = TimeSpan.FromSeconds(0.5)
            aniShowBottomOptions.AccelerationRatio = 1
            aniShowBottomOptions.FillBehavior = FillBehavior.Stop
            aniShowBottomOptions.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(0)))
            aniShowBottomOptions.KeyFrames.Add(New SplineDoubleKeyFrame(21, TimeSpan.FromSeconds(0.5), New KeySpline(0, 0, 0, 1)))

            'Accelerate to Slow
            aniIncreaseBottomHeight.BeginTime = TimeSpan.FromSeconds(0)
            aniIncreaseBottomHeight.Duration = TimeSpan.FromSeconds(0.5)
            aniIncreaseBottomHeight.FillBehavior = FillBehavior.Stop
            aniIncreaseBottomHeight.AccelerationRatio = 1
            aniIncreaseBottomHeight.KeyFrames.Add(New SplineDoubleKeyFrame(74, TimeSpan.FromSeconds(0.5), New KeySpline(0, 0, 0, 1)))

            grdBottomOptions.BeginAnimation(FrameworkElement.HeightProperty, aniShowBottomOptions)
            grdBottomTitle.BeginAnimation(FrameworkElement.HeightProperty, aniIncreaseBottomHeight)
        ElseIf currDisplay = enum_currDisplayType.half Then

        End If
    End Sub
    ''' <summary>
    ''' Sets the real options-row height after the hover animation, but only if the ticker is still
    ''' full.
    ''' </summary>
    Private Sub aniShowBottomOptions_Completed(sender As Object, e As EventArgs) Handles aniShowBottomOptions.Completed
        If currDisplay = enum_currDisplayType.full Then
            grdBottomOptions.Height = 21
        End If
    End Sub
    ''' <summary>
    ''' Sets the final title height after the hover animation, again only while full.
    ''' </summary>
    Private Sub aniIncreaseBottomHeight_Completed(sender As Object, e As EventArgs) Handles aniIncreaseBottomHeight.Completed
        If currDisplay = enum_currDisplayType.full Then
            grdBottomTitle.Height = 74
        End If
    End Sub

    Private WithEvents aniHideBottomOptions As DoubleAnimationUsingKeyFrames = New DoubleAnimationUsingKeyFrames
    Private WithEvents aniDecreaseBottomHeight As DoubleAnimationUsingKeyFrames = New DoubleAnimationUsingKeyFrames
    ''' <summary>
    ''' On exit, when full and not sliding, the options row shrinks from 21 to 0 and the title grid
    ''' shrinks to 53.
    ''' </summary>
    Private Sub mainScore_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If currDisplay = enum_currDisplayType.full And scoreTickerInProgress = False Then
            'Accelerate to Fast
            aniHideBottomOptions.BeginTime = TimeSpan.FromSeconds(0)
            aniHideBottomOptions.Duration = TimeSpan.FromSeconds(0.5)
            aniHideBottomOptions.FillBehavior = FillBehavior.Stop
            aniHideBottomOptions.AccelerationRatio = 1
            aniHideBottomOptions.KeyFrames.Add(New SplineDoubleKeyFrame(21, TimeSpan.FromSeconds(0)))
            aniHideBottomOptions.KeyFrames.Add(New SplineDoubleKeyFrame(0, TimeSpan.FromSeconds(0.5), New KeySpline(0, 0, 0, 1)))

            'Slow to Accelerate
            aniDecreaseBottomHeight.BeginTime = TimeSpan.FromSeconds(0)
            aniDecreaseBottomHeight.Duration = TimeSpan.FromSeconds(0.5)
            aniDecreaseBottomHeight.FillBehavior = FillBehavior.Stop
            aniDecreaseBottomHeight.AccelerationRatio = 1
            aniDecreaseBottomHeight.KeyFrames.Add(New SplineDoubleKeyFrame(53, TimeSpan.FromSeconds(0.5), New KeySpline(0, 0, 0, 1)))

            grdBottomOptions.BeginAnimation(FrameworkElement.HeightProperty, aniHideBottomOptions)
            grdBottomTitle.BeginAnimation(FrameworkElement.HeightProperty, aniDecreaseBottomHeight)
        ElseIf currDisplay = enum_currDisplayType.half Then

        End If
    End Sub
    ''' <summary>
    ''' Sets the collapsed options-row height while still full.
    ''' </summary>
    Private Sub aniHideBottomOptions_Completed(sender As Object, e As EventArgs) Handles aniHideBottomOptions.Completed
        If currDisplay = enum_currDisplayType.full Then
            grdBottomOptions.Height = 0
        End If
    End Sub
    ''' <summary>
    ''' Sets the resting title height while still full.
    ''' </summary>
    Private Sub aniDecreaseBottomHeight_Completed(sender As Object, e As EventArgs) Handles aniDecreaseBottomHeight.Completed
        If currDisplay = enum_currDisplayType.full Then
            grdBottomTitle.Height = 53
        End If
    End Sub

    ''' <summary>
    ''' The clicked button's name selects the panel to fade in. Each of the other two panels is
    ''' faded out only when its opacity is above 0, so a hidden panel does not flash to full opacity
    ''' before fading.
    ''' </summary>
    Private Sub btnChangeView_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Dim btn As Button = CType(sender, Button)
        Select Case btn.Name
            Case "btnGeneralSide"
                ShowView(grdGeneralView)
                If grdBattingView.Opacity > 0 Then
                    HideView(grdBattingView)
                End If
                If grdBowlingView.Opacity > 0 Then
                    HideView(grdBowlingView)
                End If
            Case "btnBattingSide"
                ShowView(grdBattingView)
                If grdGeneralView.Opacity > 0 Then
                    HideView(grdGeneralView)
                End If
                If grdBowlingView.Opacity > 0 Then
                    HideView(grdBowlingView)
                End If
            Case "btnBowlingSide"
                ShowView(grdBowlingView)
                If grdGeneralView.Opacity > 0 Then
                    HideView(grdGeneralView)
                End If
                If grdBattingView.Opacity > 0 Then
                    HideView(grdBattingView)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Fades a panel from fully opaque to transparent over 0.7 seconds. The fixed From value means
    ''' the fade always starts at 1.
    ''' </summary>
    Private Sub HideView(grdName As Grid)
        Dim aniHideView As New DoubleAnimation
        aniHideView.From = 1.0
        aniHideView.To = 0
        aniHideView.Duration = TimeSpan.FromSeconds(0.7)
        grdName.BeginAnimation(Grid.OpacityProperty, aniHideView)
    End Sub
    ''' <summary>
    ''' Fades a panel in from transparent over 0.7 seconds.
    ''' </summary>
    Private Sub ShowView(grdName As Grid)
        Dim aniShowView As New DoubleAnimation
        aniShowView.From = 0
        aniShowView.To = 1.0
        aniShowView.Duration = TimeSpan.FromSeconds(0.7)
        grdName.BeginAnimation(Grid.OpacityProperty, aniShowView)
    End Sub
#End Region

#Region "Donate, Settings and Contact"
    ''' <summary>
    ''' Opens the donation page in the default browser through the shell.
    ''' </summary>
    Private Sub mnuDonate_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Process.Start("https://www.paypal.com/cgi-bin/webscr?cmd=_s-xclick&hosted_button_id=YOUR_BUTTON_ID")
    End Sub

    ''' <summary>
    ''' Declared WithEvents so that the dialog's Updated event triggers a refresh.
    ''' </summary>
    Private WithEvents dialogSettings As dialogSettings
    Private Sub mnuSettings_Click(sender As Object, e As RoutedEventArgs)
        dialogSettings = New dialogSettings()
        dialogSettings.Owner = Me
        ' Shown modally, owned by the ticker.
        dialogSettings.ShowDialog()
    End Sub
    ''' <summary>
    ''' Re-running the refresh applies a change between manual and automatic mode at once. An
    ''' existing timer takes a new interval when its Elapsed handler next runs.
    ''' </summary>
    Private Sub dialogSettings_Updated() Handles dialogSettings.Updated
        CallRefreshTicker()
    End Sub


    Dim dialogFeedback As dialogFeedback
    ''' <summary>
    ''' Opens the feedback dialog modally, prefilled with the last error log (Nothing if no log has
    ''' been stored).
    ''' </summary>
    Private Sub mnuContact_Click(sender As Object, e As RoutedEventArgs)
        dialogFeedback = New dialogFeedback
        dialogFeedback.strBugReport = _strErrorLog
        dialogFeedback.Owner = Me
        dialogFeedback.ShowDialog()
    End Sub
    ''' <summary>
    ''' Same as the contact item, but opens on the bug-report tab.
    ''' </summary>
    Private Sub mnuReportProblem_Click(sender As Object, e As RoutedEventArgs)
        dialogFeedback = New dialogFeedback
        dialogFeedback.strBugReport = _strErrorLog
        dialogFeedback.tabReportBug.IsSelected = True
        dialogFeedback.Owner = Me
        dialogFeedback.ShowDialog()
    End Sub

#End Region

#Region "Score Card"
    ''' <summary>
    ''' At most one scorecard dialog at a time; a non-null field means one is open, and Unloaded
    ''' clears it.
    ''' </summary>
    Dim WithEvents dialogScorecard As dialogScorecard
    Private Sub mnuScorecard_Click(sender As Object, e As RoutedEventArgs)
        ' Refuses to open during the preview state. Otherwise it creates the dialog once, seeded
        ' with the latest details, or brings the existing one forward; later updates reach it
        ' through CallRefreshScorecard.
        If initialScorecardLoading.Match.State = "preview" Then
            guiMessage.guiMessageBox.Show("Match not started yet!", "Match has not been started yet, please wait for match to be started to see the scorecard.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Exclamation)
            Exit Sub
        End If
        If dialogScorecard Is Nothing Then
            dialogScorecard = New dialogScorecard
            dialogScorecard.liveScorecardFeed = initialScorecardLoading
            dialogScorecard.Show()
        Else
            dialogScorecard.Activate()
        End If
    End Sub
    ''' <summary>
    ''' When the dialog unloads, it is closed and the field cleared, so the next menu click builds a
    ''' new one.
    ''' </summary>
    Private Sub dialogScorecard_Unloaded(sender As Object, e As RoutedEventArgs) Handles dialogScorecard.Unloaded
        If dialogScorecard IsNot Nothing Then
            dialogScorecard.Close()
            dialogScorecard = Nothing
        End If
    End Sub
#End Region

#Region "Close Application & Final Task"
    ''' <summary>
    ''' Closes any scorecard dialog, closes the ticker, and then runs the shared teardown.
    ''' </summary>
    Private Sub btnClose_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If dialogScorecard IsNot Nothing Then
            dialogScorecard.Close()
            dialogScorecard = Nothing
        End If
        Me.Close()
        FinalTask()
    End Sub
    ''' <summary>
    ''' Unloaded also runs the teardown, so FinalTask can run more than once. Its null checks skip
    ''' parts that are already cleared.
    ''' </summary>
    Private Sub mainScore_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        FinalTask()
    End Sub
    ''' <summary>
    ''' Closes the scorecard dialog, stops and drops the update timer, releases the fetcher, and
    ''' returns the main window to normal and visible before closing this window.
    ''' </summary>
    Private Sub FinalTask()
        If dialogScorecard IsNot Nothing Then
            dialogScorecard.Close()
            dialogScorecard = Nothing
        End If

        If trmLiveCommentary IsNot Nothing Then
            trmLiveCommentary.Stop()
            trmLiveCommentary.Close()
            trmLiveCommentary = Nothing
        End If

        If liveCommentary IsNot Nothing Then
            liveCommentary = Nothing
        End If

        ' The main window hidden on first load is restored to normal and shown again, with
        ' LoadingScore(False) called around it.
        Dim win As Window = Application.Current.MainWindow
        win.WindowState = WindowState.Normal
        common.LoadingScore(False)
        win.Show()

        common.LoadingScore(False)

        ' Closing comes last, after the main window is visible again.
        Me.Close()
    End Sub
#End Region

#Region "GUI Changes"
    ''' <summary>
    ''' The working area is captured once when the window is constructed, so later clamps and
    ''' conversions use that size even if the screen changes.
    ''' </summary>
    Private ReadOnly ScreenRect As System.Drawing.Rectangle = My.Computer.Screen.WorkingArea
    ''' <summary>
    ''' Pixel height to percentage, rounded to two decimals by FormatNumber and converted back to
    ''' Single. For example, 940 on a 1040-pixel area gives 90.38.
    ''' </summary>
    Private Function ConvertScreenHeightValToPercent(value As Int16) As Single
        Dim perc As Single = (value / ScreenRect.Height * 100)
        Return FormatNumber(perc, 2)
    End Function
    ''' <summary>
    ''' Percentage to pixels, rounded to a whole number. For example, 90.38 percent of 1040 is
    ''' 939.95, which converts to 940.
    ''' </summary>
    Private Function ConvertPercentToScreenHeightVal(percentage As Single) As Int16
        Dim scrVal As Int16 = (ScreenRect.Height * percentage / 100)
        Return FormatNumber(scrVal, 0)
    End Function

    ''' <summary>
    ''' boolDragStarted is true from the first pressed move until DragFinalize. dragStartLeft is the
    ''' Left restored afterwards, so drags change only the vertical position.
    ''' </summary>
    Dim boolDragStarted As Boolean = False
    Dim dragStartLeft As Double
    ''' <summary>
    ''' Starts one drag when the left button is held during a move, and never during a slide. The
    ''' view-specific opacity mask gives feedback while the window is dragged, and DragMove does not
    ''' return until the button is released.
    ''' </summary>
    Private Sub mainScore_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseMove
        If boolDragStarted = True Or scoreTickerInProgress = True Then
            Exit Sub
        End If

        If e.LeftButton = Input.MouseButtonState.Pressed Then
            boolDragStarted = True
            dragStartLeft = Me.Left

            If currDisplay = enum_currDisplayType.full Then
                Me.OpacityMask = FindResource("winDragOpacity_FullView")
            Else
                Me.OpacityMask = FindResource("winDragOpacity_HalfView")
            End If
            DragMove()
        End If
    End Sub
    ''' <summary>
    ''' A button release after a drag has started completes it. Releases without a drag are ignored
    ''' here.
    ''' </summary>
    Private Sub mainScore_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        If boolDragStarted = True Then 'if mouse leftbuttonup and dragstarted then only execute

            DragFinalize()
        End If
    End Sub

    ''' <summary>
    ''' Ends a drag. It sends a left-button-up through NativeUserInput, restores opacity, snaps Left
    ''' back to dragStartLeft, clamps Top between 20 and working-area height minus window height,
    ''' and saves Top as a percentage. The opacity mask is removed last.
    ''' </summary>
    Private Sub DragFinalize()
        If boolDragStarted = True Then
            NativeUserInput.ClickMouse(NativeAPI.MOUSEEVENTF.LEFTUP)
            boolDragStarted = False

            Me.Opacity = 1

            Me.Left = dragStartLeft

            If Me.Top < 20 Then
                Me.Top = 20
            ElseIf Me.Top > ScreenRect.Height - Me.Height Then
                Me.Top = ScreenRect.Height - Me.Height
            End If

            common.AppCFG.TickerTopPosition = ConvertScreenHeightValToPercent(Me.Top)
            AppConfig.Save(common.AppCFG)

            Me.OpacityMask = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Copies a screen rectangle into a 32-bit ARGB bitmap with GDI+, then wraps its HBITMAP as a
    ''' WPF BitmapSource.
    ''' </summary>
    Private Shared Function CopyFullScreen(x As Double, y As Double, width As Double, height As Double) As BitmapSource
        Dim bitmap As New System.Drawing.Bitmap(Fix(width), Fix(height), System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim g = System.Drawing.Graphics.FromImage(bitmap)
        g.CopyFromScreen(x, y, 0, 0, bitmap.Size)

        Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(bitmap.GetHbitmap(), IntPtr.Zero, Int32Rect.Empty, System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())
    End Function

    ''' <summary>
    ''' Adds WndProc to the window's message hook once the native handle exists. That is why
    ''' Initialized registers this handler for SourceInitialized rather than hooking earlier.
    ''' </summary>
    Private Sub mainScore_SourceInitialized(sender As Object, e As EventArgs)
        Dim windowSrc As System.Windows.Interop.HwndSource = TryCast(PresentationSource.FromVisual(Me), System.Windows.Interop.HwndSource)
        windowSrc.AddHook(AddressOf WndProc)
    End Sub
    ''' <summary>
    ''' Win32 message sent for a vertical mouse-wheel turn.
    ''' </summary>
    Const WM_MOUSEWHEEL As Integer = &H20A  '522
    Const WM_NCLBUTTONUP As Integer = &HA2  '162
    ''' <summary>
    ''' Moves the ticker vertically with the mouse wheel. The message is not marked handled, and
    ''' zero is returned, so WPF still processes it normally.
    ''' </summary>
    Private Function WndProc(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef handled As Boolean) As IntPtr
        Select Case msg
            Case WM_MOUSEWHEEL
                ' The high word of wParam's low 32 bits is the signed wheel delta, one notch being
                ' 120; a 64-bit wParam may hold more than an Int32. The arithmetic shift keeps the
                ' sign, so a wheel turned away from the user is positive and moves the window up.
                Dim HIWORD As Int16 = Fix(wParam.ToInt64 << 32 >> 48)
                ' The allowed range for Top is from 20 down to the working-area height minus the
                ' window height, the same bounds used when dragging.
                Dim topTarget, bottomTarget As Double
                topTarget = 20
                bottomTarget = My.Computer.Screen.WorkingArea.Height - Me.Height
                ' The bounds test uses a tenth of the delta but the move uses a sixth. For a delta
                ' of 120, Top must stay in range after moving up 12, and the window then moves up
                ' 20; a delta of -120 moves it down 20.
                If Me.Top - Fix(HIWORD / 10) > topTarget And Me.Top - Fix(HIWORD / 10) < bottomTarget Then
                    Me.Top = Me.Top - Fix(HIWORD / 6)
                End If
        End Select
        Return New IntPtr(0)
    End Function
#End Region


End Class
