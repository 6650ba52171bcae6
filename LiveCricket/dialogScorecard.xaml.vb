' Shows a live cricket scorecard in a WPF window: a score strip, an innings selector, and batting
' and bowling grids built in code from a MatchDetails feed. The owner assigns liveScorecardFeed
' before the window loads. Loaded picks the feed's current innings, then CallRefreshScorecard
' stores the feed and runs updateLiveScorecard on the window's dispatcher. updateLiveScorecard
' sets the selector labels and calls ProcessScorecard, which rebuilds everything for the innings
' held in inningsClicked. Clicking a selector label changes inningsClicked and rebuilds from the
' stored feed without new data.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Scorecard.Cricket.LiveCommentary

''' <summary>
''' Code-behind for the scorecard window. It holds one feed and one selected innings, and redraws
''' from those two whenever a feed is pushed in or a selector label is clicked.
''' </summary>
Class dialogScorecard

    ''' <summary>
    ''' Feed the window draws from. It must be set before the window loads, because Loaded reads its
    ''' CurrentScores at once. After that, CallRefreshScorecard replaces it and the selector clicks
    ''' reread it.
    ''' </summary>
    Public liveScorecardFeed As MatchDetails
    Private Innings01 As Boolean = False
    ''' <summary>
    ''' Innings whose score, batting and bowling are shown. Loaded sets it from the feed's current
    ''' innings number and the selector clicks change it. CallRefreshScorecard leaves it alone, so
    ''' an innings the user picked stays on screen across refreshes.
    ''' </summary>
    Private inningsClicked As DBDec.enumInningsType

    ''' <summary>
    ''' Starts the first draw. It hides the content behind the loading overlay, selects the live
    ''' innings, and hands the preset feed to the same refresh path that later updates use.
    ''' </summary>
    Private Sub dialogScorecard_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' The title bottom, contents and score strip stay collapsed until ProcessScorecard reaches
        ' its end, so on first load nothing but the overlay is shown until a full rebuild
        ' succeeds.
        grdTitleBottom.Visibility = Visibility.Collapsed

        grdContents.Visibility = Visibility.Collapsed
        bdrScoreStrip.Visibility = Visibility.Collapsed
        grdLoading.Visibility = Windows.Visibility.Visible

        ' curr_inningsno is text. Any value other than "1" to "4" matches no case, and
        ' inningsClicked keeps its default value.
        Select Case liveScorecardFeed.CurrentScores.curr_inningsno
            Case "1"
                inningsClicked = DBDec.enumInningsType.Innings01
            Case "2"
                inningsClicked = DBDec.enumInningsType.Innings02
            Case "3"
                inningsClicked = DBDec.enumInningsType.Innings03
            Case "4"
                inningsClicked = DBDec.enumInningsType.Innings04
        End Select

        ' Passes the feed the window already holds, so the first draw goes through exactly the
        ' code that outside refreshes use.
        Call CallRefreshScorecard(liveScorecardFeed)

        If common.AppCFG.UpdateFreqType <> DBDec.enumUpdateDurationType.manual Then
        End If

    End Sub

    Private Sub dialogScorecard_Closed(sender As Object, e As System.EventArgs) Handles MyBase.Closed

    End Sub

    ''' <summary>
    ''' Entry point for new data. Because the drawing is marshalled through the window's dispatcher,
    ''' the caller need not be on the UI thread. The field itself is written on the caller's thread
    ''' before the marshalled call.
    ''' </summary>
    Public Sub CallRefreshScorecard(ByVal feed As MatchDetails)
        liveScorecardFeed = feed
        ' Dispatcher.Invoke is synchronous: the caller waits until updateLiveScorecard and the
        ' whole rebuild have finished before this method returns.
        dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Forms.MethodInvoker(AddressOf updateLiveScorecard))
    End Sub

    ''' <summary>
    ''' Sets the parts that depend on configuration and match type, then rebuilds the body. Its Try
    ''' discards any error without a message, so a failure before ProcessScorecard runs leaves the
    ''' window as it was, including the loading overlay on first load.
    ''' </summary>
    Private Sub updateLiveScorecard()
        Try
            ' The refresh link appears only in manual update mode; with any other update type it
            ' is collapsed.
            If common.AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.manual Then
                tblRefresh.Visibility = Visibility.Visible
            Else
                tblRefresh.Visibility = Visibility.Collapsed
            End If

            ' A Test has four innings, and all four innings objects are read for their team names.
            ' In other matches only the first two labels are set, and labels 3 and 4 keep whatever
            ' text they had.
            If liveScorecardFeed.Match.MatchType = DBDec.enum_MatchType.Test Then
                ' Labels 1 and 2 end in "1st Inn." and labels 3 and 4 in "2nd Inn.". Each team
                ' name comes from that innings' BattingTeamName, so which side appears where
                ' follows the feed.
                tblInnings1.Text = liveScorecardFeed.Innings01.BattingTeamName & " 1st Inn."
                tblInnings2.Text = liveScorecardFeed.Innings02.BattingTeamName & " 1st Inn."
                tblInnings3.Text = liveScorecardFeed.Innings03.BattingTeamName & " 2nd Inn."
                tblInnings4.Text = liveScorecardFeed.Innings04.BattingTeamName & " 2nd Inn."
            Else
                ' Other match types use no innings number, so a label reads "<team> Inn.".
                tblInnings1.Text = liveScorecardFeed.Innings01.BattingTeamName & " Inn."
                tblInnings2.Text = liveScorecardFeed.Innings02.BattingTeamName & " Inn."
            End If

            ' ProcessScorecard has its own Try, so its errors go to the loading overlay rather
            ' than being discarded here.
            Call ProcessScorecard()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole display from liveScorecardFeed for the innings held in inningsClicked.
    ''' Every step runs inside one Try, so an exception stops the rebuild where it happened. The
    ''' loading overlay, only hidden at the very end, then shows the error in front of the card.
    ''' </summary>
    Private Sub ProcessScorecard()

        ' Fonts are fixed here and applied to each generated cell and strip text. Changing them
        ' changes every cell this method builds.
        Dim headerFontFamily As New FontFamily("Verdana")
        Dim headerFontSize As Double = 12
        Dim contentFontFamily As New FontFamily("Verdana")
        Dim contentFontSize As Double = 11

        Try
            '//==========================================================
            '// Part 01: Score Strip & Innings Selector
            '//==========================================================

            Select Case liveScorecardFeed.CurrentScores.curr_inningsno
                ' Selector labels up to the current innings are shown and later ones collapsed.
                ' With curr_inningsno "2", labels 1 and 2 show and 3 and 4 collapse. Any other
                ' value leaves their visibility as it was.
                Case "1"
                    tblInnings1.Visibility = Visibility.Visible
                    tblInnings2.Visibility = Visibility.Collapsed
                    tblInnings3.Visibility = Visibility.Collapsed
                    tblInnings4.Visibility = Visibility.Collapsed
                Case "2"
                    tblInnings1.Visibility = Visibility.Visible
                    tblInnings2.Visibility = Visibility.Visible
                    tblInnings3.Visibility = Visibility.Collapsed
                    tblInnings4.Visibility = Visibility.Collapsed
                Case "3"
                    tblInnings1.Visibility = Visibility.Visible
                    tblInnings2.Visibility = Visibility.Visible
                    tblInnings3.Visibility = Visibility.Visible
                    tblInnings4.Visibility = Visibility.Collapsed
                Case "4"
                    tblInnings1.Visibility = Visibility.Visible
                    tblInnings2.Visibility = Visibility.Visible
                    tblInnings3.Visibility = Visibility.Visible
                    tblInnings4.Visibility = Visibility.Visible
            End Select

            ' innNo ends up as the innings object for inningsClicked. Every later part (score,
            ' batting, extras, fall of wickets, bowling) reads from it, so all of them show the
            ' same innings.
            Dim innNo As DBDec.type_Innings = Nothing
            ' The clicked innings' label gets the selected brush and the other three the plain
            ' brush. FindResource throws when a key is missing, and that exception lands in the
            ' Catch below.
            Select Case inningsClicked
                Case DBDec.enumInningsType.Innings01
                    tblInnings1.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tblInnings2.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings3.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings4.Foreground = Me.FindResource("TextForegroundColor")
                    innNo = liveScorecardFeed.Innings01
                Case DBDec.enumInningsType.Innings02
                    tblInnings1.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings2.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tblInnings3.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings4.Foreground = Me.FindResource("TextForegroundColor")
                    innNo = liveScorecardFeed.Innings02
                Case DBDec.enumInningsType.Innings03
                    tblInnings1.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings2.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings3.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tblInnings4.Foreground = Me.FindResource("TextForegroundColor")
                    innNo = liveScorecardFeed.Innings03
                Case DBDec.enumInningsType.Innings04
                    tblInnings1.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings2.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings3.Foreground = Me.FindResource("TextForegroundColor")
                    tblInnings4.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    innNo = liveScorecardFeed.Innings04
            End Select

            ' Title reads "(Home v/s Away)" from the match's two team names.
            tblTitle02.Text = "(" & liveScorecardFeed.Match.TeamHome & " v/s " & liveScorecardFeed.Match.TeamAway & ")"
            ' The strip shows the selected innings, not necessarily the one in play: 245 runs for
            ' 6 wickets in 50 overs gives "245/6" and "50 Overs".
            tblScore.Text = innNo.totalruns & "/" & innNo.totalwickets
            tblOvers.Text = innNo.totalovers & " Overs"

            ' Built from the toss winner and decision as the feed gives them. A decision of "bat"
            ' reads "<winner> won the toss & bat first".
            tblScoreStripToss.Text = liveScorecardFeed.Match.Toss.winner & " won the toss & " & liveScorecardFeed.Match.Toss.decision & " first"
            tblScoreStripToss.FontFamily = headerFontFamily
            tblScoreStripToss.FontSize = headerFontSize

            ' Both umpires with their countries in brackets, then ": Ump". This is set on every
            ' rebuild, whatever the match state.
            tblScoreStripMatchStatusOrUmpires.Text = liveScorecardFeed.Match.Umpires.umpire1.name & "(" & liveScorecardFeed.Match.Umpires.umpire1.country & ") & " & liveScorecardFeed.Match.Umpires.umpire2.name & "(" & liveScorecardFeed.Match.Umpires.umpire2.country & "): Ump"
            tblScoreStripMatchStatusOrUmpires.FontFamily = headerFontFamily
            tblScoreStripMatchStatusOrUmpires.FontSize = headerFontSize

            ' The font is set even when the label stays hidden, so it is ready if a later rebuild
            ' shows it.
            tblScoreStripManoftheMatch.FontFamily = headerFontFamily
            tblScoreStripManoftheMatch.FontSize = headerFontSize

            ' Three outcomes are possible. A name gives "<name> (Man of the Match)". No name and
            ' state "abandon" shows the feed's status text instead. Otherwise the label's text and
            ' visibility stay as they were from the XAML or an earlier rebuild.
            If liveScorecardFeed.Match.ManOfTheMatch <> "" Then
                ' The trimmed name is written back into the shared feed, so later rebuilds and any
                ' other reader of this MatchDetails see the trimmed value.
                liveScorecardFeed.Match.ManOfTheMatch = liveScorecardFeed.Match.ManOfTheMatch.Trim
                tblScoreStripManoftheMatch.Visibility = Visibility.Visible
                tblScoreStripManoftheMatch.Text = liveScorecardFeed.Match.ManOfTheMatch & " (Man of the Match)"
            Else
                ' State is compared exactly against lowercase "abandon".
                If liveScorecardFeed.Match.State = "abandon" Then
                    tblScoreStripManoftheMatch.Text = liveScorecardFeed.CurrentScores.status
                    tblScoreStripManoftheMatch.Visibility = Visibility.Visible
                End If
            End If

            '//==========================================================
            '// Part 02: Update the Batting Grid
            '//==========================================================
            expBatting.Header = "Batting : " & innNo.BattingTeamName

            ' Clearing the children drops the previous refresh's cells, header included. That is
            ' why the header border and titles are recreated below every time. The rows added for
            ' the previous refresh's batsmen go too, leaving the header row of the XAML.
            grdBatting.Children.Clear()
            ' RemoveRange(1, Count - 1) keeps row 0 and drops every row after it. It needs the
            ' grid to declare at least that first row, since with none the count of -1 throws.
            grdBatting.RowDefinitions.RemoveRange(1, grdBatting.RowDefinitions.Count - 1)

            '//Add Background Grid
            Dim bdrHeading As New Border()
            ' Background band behind the header row, spanning the seven columns 0 to 6 that the
            ' batting cells use. It is added before the header texts, so it draws beneath them.
            bdrHeading.Background = Me.FindResource("GridTitleBackground")
            bdrHeading.VerticalAlignment = Windows.VerticalAlignment.Stretch
            bdrHeading.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
            Grid.SetColumn(bdrHeading, 0)
            Grid.SetRow(bdrHeading, 0)
            Grid.SetColumnSpan(bdrHeading, 7)
            grdBatting.Children.Add(bdrHeading)

            '//Add Batting Column Header : bat_batsman
            Dim tempTexBlkBatHead As New TextBlock
            tempTexBlkBatHead.Text = "Batsman"
            tempTexBlkBatHead.VerticalAlignment = VerticalAlignment.Center
            tempTexBlkBatHead.HorizontalAlignment = Windows.HorizontalAlignment.Left
            tempTexBlkBatHead.Margin = New Thickness(5, 0, 0, 0)
            tempTexBlkBatHead.FontFamily = headerFontFamily
            tempTexBlkBatHead.FontSize = headerFontSize
            Grid.SetColumn(tempTexBlkBatHead, 0)
            Grid.SetRow(tempTexBlkBatHead, 0)
            grdBatting.Children.Add(tempTexBlkBatHead)

            '//Add Batting Column Header : bat_runs
            Dim tempTexBlkBatHeadb As New TextBlock
            ' The score header spans columns 2 and 3, where each batsman row puts runs and
            ' bracketed balls side by side.
            tempTexBlkBatHeadb.Text = "Score"
            tempTexBlkBatHeadb.VerticalAlignment = VerticalAlignment.Center
            tempTexBlkBatHeadb.HorizontalAlignment = Windows.HorizontalAlignment.Center
            tempTexBlkBatHeadb.Margin = New Thickness(3, 0, 3, 0)
            tempTexBlkBatHeadb.FontFamily = headerFontFamily
            tempTexBlkBatHeadb.FontSize = headerFontSize
            Grid.SetColumn(tempTexBlkBatHeadb, 2)
            Grid.SetRow(tempTexBlkBatHeadb, 0)
            Grid.SetColumnSpan(tempTexBlkBatHeadb, 2)
            grdBatting.Children.Add(tempTexBlkBatHeadb)

            '//Add Batting Column Header : bat_fours
            Dim tempTexBlkBatHeadd As New TextBlock
            tempTexBlkBatHeadd.Text = "4s"
            tempTexBlkBatHeadd.VerticalAlignment = VerticalAlignment.Center
            tempTexBlkBatHeadd.HorizontalAlignment = Windows.HorizontalAlignment.Center
            tempTexBlkBatHeadd.Margin = New Thickness(7, 0, 5, 0)
            tempTexBlkBatHeadd.FontFamily = headerFontFamily
            tempTexBlkBatHeadd.FontSize = headerFontSize
            Grid.SetColumn(tempTexBlkBatHeadd, 4)
            Grid.SetRow(tempTexBlkBatHeadd, 0)
            grdBatting.Children.Add(tempTexBlkBatHeadd)

            '//Add Batting Column Header : bat_sixes
            Dim tempTexBlkBatHeade As New TextBlock
            tempTexBlkBatHeade.Text = "6s"
            tempTexBlkBatHeade.VerticalAlignment = VerticalAlignment.Center
            tempTexBlkBatHeade.HorizontalAlignment = Windows.HorizontalAlignment.Center
            tempTexBlkBatHeade.Margin = New Thickness(3, 0, 3, 0)
            tempTexBlkBatHeade.FontFamily = headerFontFamily
            tempTexBlkBatHeade.FontSize = headerFontSize
            Grid.SetColumn(tempTexBlkBatHeade, 5)
            Grid.SetRow(tempTexBlkBatHeade, 0)
            grdBatting.Children.Add(tempTexBlkBatHeade)

            '//Add Batting Column Header : strike rate
            Dim tempTexBlkBatHeadf As New TextBlock
            ' The strike-rate header sits right-aligned in column 6, the last batting column.
            tempTexBlkBatHeadf.Text = "S.Rate"
            tempTexBlkBatHeadf.VerticalAlignment = VerticalAlignment.Center
            tempTexBlkBatHeadf.HorizontalAlignment = Windows.HorizontalAlignment.Right
            tempTexBlkBatHeadf.Margin = New Thickness(3, 0, 5, 0)
            tempTexBlkBatHeadf.FontFamily = headerFontFamily
            tempTexBlkBatHeadf.FontSize = headerFontSize
            Grid.SetColumn(tempTexBlkBatHeadf, 6)
            Grid.SetRow(tempTexBlkBatHeadf, 0)
            grdBatting.Children.Add(tempTexBlkBatHeadf)

            '//Add Batsman Contents (Position, Name, Country, Balls, Runs, Fours, Six)
            Dim rowNo As Integer = 1
            ' One grid row per entry in BattingTeam, in feed order, starting at row 1 under the
            ' header. rowNo tracks the row so each cell of a batsman lands on the same row.
            For Each batsman As DBDec.type_BattingSide_player In innNo.BattingTeam
                ' The row definition is added before the cells, so Grid.SetRow(rowNo) points at a
                ' row that exists.
                grdBatting.RowDefinitions.Add(New RowDefinition)

                '//Add Batting Column Header : bat_batsman
                Dim tempTexBlkBatBatsman As New TextBlock
                tempTexBlkBatBatsman.Text = batsman.name
                ' The live batsmen in CurrentScores may carry a trailing "*". A batsman is matched
                ' by prefix, so name N with a current name of "N*" becomes "N*". bat_batsman1 is
                ' tried first; if it matches by prefix without a star, bat_batsman2 is not
                ' checked. An empty name matches any current name by prefix.
                If liveScorecardFeed.CurrentScores.bat_batsman1.name.StartsWith(tempTexBlkBatBatsman.Text) Then
                    If liveScorecardFeed.CurrentScores.bat_batsman1.name.EndsWith("*") Then
                        tempTexBlkBatBatsman.Text &= "*"
                    End If

                ElseIf liveScorecardFeed.CurrentScores.bat_batsman2.name.StartsWith(tempTexBlkBatBatsman.Text) Then
                    If liveScorecardFeed.CurrentScores.bat_batsman2.name.EndsWith("*") Then
                        tempTexBlkBatBatsman.Text &= "*"
                    End If
                End If

                tempTexBlkBatBatsman.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBatBatsman.Margin = New Thickness(5, 3, 0, 0)
                tempTexBlkBatBatsman.FontFamily = contentFontFamily
                tempTexBlkBatBatsman.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBatBatsman, 0)
                Grid.SetRow(tempTexBlkBatBatsman, rowNo)
                grdBatting.Children.Add(tempTexBlkBatBatsman)

                '//Add Batting Column Header : status
                Dim tempTexBlkBatStatus As New TextBlock
                ' Dismissal text uses scorecard short forms. Caught by F off B gives "c F b B",
                ' and a catch by the bowler himself gives "c & b B". A status outside these six
                ' strings, matched exactly and case-sensitively, leaves the cell empty.
                Select Case batsman.status
                    Case "bowled"
                        tempTexBlkBatStatus.Text = "b " & batsman.bowler

                    Case "caught"
                        If batsman.fielder = batsman.bowler Then
                            tempTexBlkBatStatus.Text = "c & b " & batsman.bowler
                        Else
                            tempTexBlkBatStatus.Text = "c " & batsman.fielder & " b " & batsman.bowler
                        End If

                    Case "lbw"
                        tempTexBlkBatStatus.Text = "lbw b " & batsman.bowler

                    Case "stumped"
                        tempTexBlkBatStatus.Text = "st " & batsman.fielder & " b " & batsman.bowler

                    ' A run out shows only the fielder, with no bowler.
                    Case "runout"
                        tempTexBlkBatStatus.Text = "runout " & batsman.fielder

                    Case "batting"
                        tempTexBlkBatStatus.Text = "not out"
                End Select
                tempTexBlkBatStatus.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBatStatus.Margin = New Thickness(10, 3, 10, 0)
                tempTexBlkBatStatus.FontFamily = contentFontFamily
                tempTexBlkBatStatus.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBatStatus, 1)
                Grid.SetRow(tempTexBlkBatStatus, rowNo)
                grdBatting.Children.Add(tempTexBlkBatStatus)

                '//Add Batting Column Header : bat_runs
                Dim tempTexBlkBatRuns As New TextBlock
                ' Runs and balls are separate cells in columns 2 and 3, runs right-aligned against
                ' balls left-aligned, so 45 off 30 reads "45 (30)". Empty balls stay empty rather
                ' than becoming "()".
                Dim tempTexBlkBatBalls As New TextBlock
                tempTexBlkBatRuns.Text = batsman.runs
                If batsman.balls <> "" Then
                    tempTexBlkBatBalls.Text = "(" & batsman.balls & ")"
                Else
                    tempTexBlkBatBalls.Text = batsman.balls
                End If
                tempTexBlkBatRuns.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBatRuns.HorizontalAlignment = HorizontalAlignment.Right
                tempTexBlkBatBalls.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBatBalls.HorizontalAlignment = HorizontalAlignment.Left
                tempTexBlkBatRuns.Margin = New Thickness(0, 3, 0, 0)
                tempTexBlkBatBalls.Margin = New Thickness(5, 3, 0, 0)
                tempTexBlkBatRuns.FontFamily = contentFontFamily
                tempTexBlkBatRuns.FontSize = contentFontSize
                tempTexBlkBatBalls.FontFamily = contentFontFamily
                tempTexBlkBatBalls.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBatRuns, 2)
                Grid.SetColumn(tempTexBlkBatBalls, 3)
                Grid.SetRow(tempTexBlkBatRuns, rowNo)
                Grid.SetRow(tempTexBlkBatBalls, rowNo)
                grdBatting.Children.Add(tempTexBlkBatRuns)
                grdBatting.Children.Add(tempTexBlkBatBalls)

                '//Add Batting Column Header : bat_fours
                Dim tempTexBlkBatFours As New TextBlock
                ' Fours and sixes are copied from the feed as they are, centred under their
                ' headers.
                tempTexBlkBatFours.Text = batsman.fours
                tempTexBlkBatFours.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBatFours.HorizontalAlignment = HorizontalAlignment.Center
                tempTexBlkBatFours.Margin = New Thickness(0, 3, 0, 0)
                tempTexBlkBatFours.FontFamily = contentFontFamily
                tempTexBlkBatFours.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBatFours, 4)
                Grid.SetRow(tempTexBlkBatFours, rowNo)
                grdBatting.Children.Add(tempTexBlkBatFours)

                '//Add Batting Column Header : bat_sixes
                Dim tempTexBlkBatSixes As New TextBlock
                tempTexBlkBatSixes.Text = batsman.sixes
                tempTexBlkBatSixes.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBatSixes.HorizontalAlignment = HorizontalAlignment.Center
                tempTexBlkBatSixes.Margin = New Thickness(0, 3, 0, 0)
                tempTexBlkBatSixes.FontFamily = contentFontFamily
                tempTexBlkBatSixes.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBatSixes, 5)
                Grid.SetRow(tempTexBlkBatSixes, rowNo)
                grdBatting.Children.Add(tempTexBlkBatSixes)

                '//Add Batting Column Header : strike rate
                Dim tempTexBlkBatSR As New TextBlock
                ' Strike rate is runs per 100 balls, rounded to two places: 45 runs off 30 balls
                ' gives 150, and 7 off 9 gives 77.78. With 0 runs off 0 balls, or empty values read
                ' as 0, the division yields NaN, which this shows as 0 instead.
                tempTexBlkBatSR.Text = IIf(Double.IsNaN(Math.Round((Val(batsman.runs) / Val(batsman.balls)) * 100, 2)), 0, Math.Round((Val(batsman.runs) / Val(batsman.balls)) * 100, 2))
                tempTexBlkBatSR.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBatSR.HorizontalAlignment = HorizontalAlignment.Right
                tempTexBlkBatSR.Margin = New Thickness(3, 3, 5, 0)
                tempTexBlkBatSR.FontFamily = contentFontFamily
                tempTexBlkBatSR.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBatSR, 6)
                Grid.SetRow(tempTexBlkBatSR, rowNo)
                grdBatting.Children.Add(tempTexBlkBatSR)

                ' Batsmen still in (status "not out" or "batting", compared trimmed and
                ' lower-cased) take the plain brush; out batsmen take the selected brush. This
                ' test is looser than the Select Case above, so "Batting" counts as still in here
                ' but gets no dismissal text there.
                If batsman.status.ToLower.Trim = "not out" Or batsman.status.ToLower.Trim = "batting" Then
                    tempTexBlkBatBatsman.Foreground = Me.FindResource("TextForegroundColor")
                    tempTexBlkBatStatus.Foreground = Me.FindResource("TextForegroundColor")
                    tempTexBlkBatRuns.Foreground = Me.FindResource("TextForegroundColor")
                    tempTexBlkBatBalls.Foreground = Me.FindResource("TextForegroundColor")
                    tempTexBlkBatFours.Foreground = Me.FindResource("TextForegroundColor")
                    tempTexBlkBatSixes.Foreground = Me.FindResource("TextForegroundColor")
                    tempTexBlkBatSR.Foreground = Me.FindResource("TextForegroundColor")
                Else
                    tempTexBlkBatBatsman.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tempTexBlkBatStatus.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tempTexBlkBatRuns.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tempTexBlkBatBalls.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tempTexBlkBatFours.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tempTexBlkBatSixes.Foreground = Me.FindResource("TextForegroundColor_Selected")
                    tempTexBlkBatSR.Foreground = Me.FindResource("TextForegroundColor_Selected")
                End If

                ' rowNo advances once per batsman and is reused later for the bowling grid.
                rowNo += 1
            Next

            ' One more row after the batsmen carries the totals, at index Count - 1. With 11
            ' batsmen, rows 1 to 11 hold them and row 12 holds extras, total and run rate.
            grdBatting.RowDefinitions.Add(New RowDefinition())

            ' The extras text spans columns 0 and 1, under the name and dismissal cells.
            Dim tempTexBlkBatExtras As New TextBlock
            tempTexBlkBatExtras.FontFamily = contentFontFamily
            tempTexBlkBatExtras.FontSize = contentFontSize
            tempTexBlkBatExtras.Text = "Extras : "
            ' For 12 extras made of 5 wides, 1 no-ball, 4 byes and 2 leg byes this reads "Extras :
            ' 12 (wd-5, nb-1, b-4, lb-2)".
            tempTexBlkBatExtras.Text &= innNo.extras.total & " "
            tempTexBlkBatExtras.Text &= "("
            tempTexBlkBatExtras.Text &= "wd-" & innNo.extras.wides & ", "
            tempTexBlkBatExtras.Text &= "nb-" & innNo.extras.noballs & ", "
            tempTexBlkBatExtras.Text &= "b-" & innNo.extras.byes & ", "
            tempTexBlkBatExtras.Text &= "lb-" & innNo.extras.legbyes
            tempTexBlkBatExtras.Text &= ")"
            tempTexBlkBatExtras.Margin = New Thickness(5, 10, 0, 5)
            Grid.SetColumn(tempTexBlkBatExtras, 0)
            Grid.SetRow(tempTexBlkBatExtras, grdBatting.RowDefinitions.Count - 1)
            Grid.SetColumnSpan(tempTexBlkBatExtras, 2)
            grdBatting.Children.Add(tempTexBlkBatExtras)

            ' The innings total sits across columns 2 and 3, under the runs and balls cells.
            Dim tempTexBlkBatTotal As New TextBlock
            tempTexBlkBatTotal.Text = innNo.totalruns
            tempTexBlkBatTotal.HorizontalAlignment = HorizontalAlignment.Center
            tempTexBlkBatTotal.Margin = New Thickness(5, 10, 5, 5)
            tempTexBlkBatTotal.FontFamily = contentFontFamily
            tempTexBlkBatTotal.FontSize = contentFontSize
            Grid.SetColumn(tempTexBlkBatTotal, 2)
            Grid.SetRow(tempTexBlkBatTotal, grdBatting.RowDefinitions.Count - 1)
            Grid.SetColumnSpan(tempTexBlkBatTotal, 2)
            grdBatting.Children.Add(tempTexBlkBatTotal)

            Dim tempTexBlkBatRR As New TextBlock
            ' Run rate is total runs divided by total overs, rounded to two places: 150 off 20
            ' overs gives 7.5, and 100 off 12.3 overs (12.5) gives 8.
            tempTexBlkBatRR.Text = "RR: " & Math.Round(innNo.totalruns / OversAsNumber(innNo.totalovers), 2)
            ' The run rate sits right-aligned from column 6, the strike-rate column.
            tempTexBlkBatRR.HorizontalAlignment = HorizontalAlignment.Right
            tempTexBlkBatRR.Margin = New Thickness(5, 10, 5, 5)
            tempTexBlkBatRR.FontFamily = contentFontFamily
            tempTexBlkBatRR.FontSize = contentFontSize
            Grid.SetColumn(tempTexBlkBatRR, 6)
            Grid.SetRow(tempTexBlkBatRR, grdBatting.RowDefinitions.Count - 1)
            Grid.SetColumnSpan(tempTexBlkBatRR, 3)
            grdBatting.Children.Add(tempTexBlkBatRR)

            '//==========================================================
            '// Part 03: Previous Overs and Fall of Wickets
            '//==========================================================
            tblPrevOvers.Text = "Previous Overs: " & liveScorecardFeed.PreviousOversAll
            ' The previous-overs text is taken from the feed as a whole, not from the selected
            ' innings.
            tblPrevOvers.FontFamily = contentFontFamily
            tblPrevOvers.FontSize = contentFontSize

            ' Cleared first so entries don't pile up across rebuilds.
            tblFallOfWickets.Text = ""
            For Each wicket As DBDec.type_wickets In innNo.FallOfWickets
                ' Each wicket appends "nbr/runs(batsman, overs), ". The first wicket, for batsman
                ' N at 23 runs in over 5.2, adds "1/23(N, 5.2), ", and the separator after the
                ' last entry stays in the text.
                tblFallOfWickets.Text = tblFallOfWickets.Text & wicket.nbr & "/" & wicket.runs & "(" & wicket.batsman & ", " & wicket.overs & "), "
            Next
            tblFallOfWickets.FontFamily = contentFontFamily
            tblFallOfWickets.FontSize = contentFontSize

            '//==========================================================
            '// Part 03: Update the Bowling Grid
            '//==========================================================
            expBowling.Header = "Bowling : " & innNo.BowlingTeamName
            ' Only the children are cleared here. The header band and titles are recreated below,
            ' as for the batting grid.
            grdBowling.Children.Clear()

            Dim padding01 As New Thickness(5, 0, 5, 0)

            '//Add Background Grid
            Dim bdrHeadingHome As New Border()
            ' The band spans eight columns, 0 to 7, covering the bowling cells up to the economy
            ' column.
            bdrHeadingHome.Background = Me.FindResource("GridTitleBackground")
            bdrHeadingHome.VerticalAlignment = Windows.VerticalAlignment.Stretch
            bdrHeadingHome.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
            Grid.SetColumn(bdrHeadingHome, 0)
            Grid.SetRow(bdrHeadingHome, 0)
            Grid.SetColumnSpan(bdrHeadingHome, 8)
            grdBowling.Children.Add(bdrHeadingHome)

            '//Add Column Header : Bowler
            Dim tempTBHeading01Bowler As New TextBlock
            tempTBHeading01Bowler.Text = "Bowler"
            tempTBHeading01Bowler.VerticalAlignment = VerticalAlignment.Center
            tempTBHeading01Bowler.HorizontalAlignment = HorizontalAlignment.Left
            tempTBHeading01Bowler.Margin = New Thickness(5, 0, 0, 0)
            tempTBHeading01Bowler.FontFamily = headerFontFamily
            tempTBHeading01Bowler.FontSize = headerFontSize
            Grid.SetColumn(tempTBHeading01Bowler, 0)
            Grid.SetRow(tempTBHeading01Bowler, 0)
            grdBowling.Children.Add(tempTBHeading01Bowler)

            '//Add Column Header : bow_overs 
            Dim tempTBHeading01Overs As New TextBlock
            ' Bowling columns run overs, maidens, runs, wickets, no-balls and wides in columns 1
            ' to 6, with economy in column 7.
            tempTBHeading01Overs.Text = "O"
            tempTBHeading01Overs.VerticalAlignment = VerticalAlignment.Center
            tempTBHeading01Overs.HorizontalAlignment = HorizontalAlignment.Center
            tempTBHeading01Overs.Margin = padding01
            tempTBHeading01Overs.FontFamily = headerFontFamily
            tempTBHeading01Overs.FontSize = headerFontSize
            Grid.SetColumn(tempTBHeading01Overs, 1)
            Grid.SetRow(tempTBHeading01Overs, 0)
            grdBowling.Children.Add(tempTBHeading01Overs)

            '//Add Column Header : bow_maidens 
            Dim tempTBHeading01Maidens As New TextBlock
            tempTBHeading01Maidens.Text = "M"
            tempTBHeading01Maidens.VerticalAlignment = VerticalAlignment.Center
            tempTBHeading01Maidens.HorizontalAlignment = HorizontalAlignment.Center
            tempTBHeading01Maidens.Margin = padding01
            tempTBHeading01Maidens.FontFamily = headerFontFamily
            tempTBHeading01Maidens.FontSize = headerFontSize
            Grid.SetColumn(tempTBHeading01Maidens, 2)
            Grid.SetRow(tempTBHeading01Maidens, 0)
            grdBowling.Children.Add(tempTBHeading01Maidens)

            '//Add Column Header : bow_runs
            Dim tempTBHeading01Runs As New TextBlock
            tempTBHeading01Runs.Text = "R"
            tempTBHeading01Runs.VerticalAlignment = VerticalAlignment.Center
            tempTBHeading01Runs.HorizontalAlignment = HorizontalAlignment.Center
            tempTBHeading01Runs.Margin = padding01
            tempTBHeading01Runs.FontFamily = headerFontFamily
            tempTBHeading01Runs.FontSize = headerFontSize
            Grid.SetColumn(tempTBHeading01Runs, 3)
            Grid.SetRow(tempTBHeading01Runs, 0)
            grdBowling.Children.Add(tempTBHeading01Runs)

            '//Add Column Header : bow_wickets
            Dim tempTBHeading01Wickets As New TextBlock
            tempTBHeading01Wickets.Text = "W"
            tempTBHeading01Wickets.VerticalAlignment = VerticalAlignment.Center
            tempTBHeading01Wickets.HorizontalAlignment = HorizontalAlignment.Center
            tempTBHeading01Wickets.Margin = padding01
            tempTBHeading01Wickets.FontFamily = headerFontFamily
            tempTBHeading01Wickets.FontSize = headerFontSize
            Grid.SetColumn(tempTBHeading01Wickets, 4)
            Grid.SetRow(tempTBHeading01Wickets, 0)
            grdBowling.Children.Add(tempTBHeading01Wickets)

            '//Add Column Header : bow_noballs
            Dim tempTBHeading01NoBalls As New TextBlock
            tempTBHeading01NoBalls.Text = "Nb"
            tempTBHeading01NoBalls.VerticalAlignment = VerticalAlignment.Center
            tempTBHeading01NoBalls.HorizontalAlignment = HorizontalAlignment.Center
            tempTBHeading01NoBalls.Margin = padding01
            tempTBHeading01NoBalls.FontFamily = headerFontFamily
            tempTBHeading01NoBalls.FontSize = headerFontSize
            Grid.SetColumn(tempTBHeading01NoBalls, 5)
            Grid.SetRow(tempTBHeading01NoBalls, 0)
            grdBowling.Children.Add(tempTBHeading01NoBalls)

            '//Add Column Header : bow_wides
            Dim tempTBHeading01Wides As New TextBlock
            tempTBHeading01Wides.Text = "Wd"
            tempTBHeading01Wides.VerticalAlignment = VerticalAlignment.Center
            tempTBHeading01Wides.HorizontalAlignment = HorizontalAlignment.Center
            tempTBHeading01Wides.Margin = padding01
            tempTBHeading01Wides.FontFamily = headerFontFamily
            tempTBHeading01Wides.FontSize = headerFontSize
            Grid.SetColumn(tempTBHeading01Wides, 6)
            Grid.SetRow(tempTBHeading01Wides, 0)
            grdBowling.Children.Add(tempTBHeading01Wides)

            '//Add Column Header : Economical Rate
            Dim tempTBHeading01ER As New TextBlock
            tempTBHeading01ER.Text = "ER"
            tempTBHeading01ER.VerticalAlignment = VerticalAlignment.Center
            tempTBHeading01ER.HorizontalAlignment = HorizontalAlignment.Right
            tempTBHeading01ER.Margin = New Thickness(3, 0, 5, 0)
            tempTBHeading01ER.FontFamily = headerFontFamily
            tempTBHeading01ER.FontSize = headerFontSize
            Grid.SetColumn(tempTBHeading01ER, 7)
            Grid.SetRow(tempTBHeading01ER, 0)
            grdBowling.Children.Add(tempTBHeading01ER)

            ' padding02 adds the same 3-unit top gap the batting cells use, so rows in both grids
            ' are spaced alike.
            Dim padding02 As New Thickness(5, 3, 5, 0)
            ' rowNo restarts at 1 for the bowling grid's first data row.
            rowNo = 1
            ' Bowlers with overs of 0 or less are skipped before any cell is made, and rowNo
            ' advances only for listed bowlers, so the shown rows have no gaps.
            For Each bowler As DBDec.type_BowlingSide_player In innNo.BowlingTeam
                '//If he is not bowling then skip including them in the output
                If bowler.overs <= 0 Then
                    Continue For
                End If

                '//Add Column Header : bow_player
                Dim tempTexBlkBowBowler As New TextBlock
                tempTexBlkBowBowler.Text = bowler.name
                ' Same starred-name rule as for batting, matched by prefix against bwl_bowler1 and
                ' then bwl_bowler2.
                If liveScorecardFeed.CurrentScores.bwl_bowler1.name.StartsWith(tempTexBlkBowBowler.Text) Then
                    If liveScorecardFeed.CurrentScores.bwl_bowler1.name.EndsWith("*") Then
                        tempTexBlkBowBowler.Text &= "*"
                    End If

                ElseIf liveScorecardFeed.CurrentScores.bwl_bowler2.name.StartsWith(tempTexBlkBowBowler.Text) Then
                    If liveScorecardFeed.CurrentScores.bwl_bowler2.name.EndsWith("*") Then
                        tempTexBlkBowBowler.Text &= "*"
                    End If
                End If
                tempTexBlkBowBowler.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBowBowler.Margin = New Thickness(5, 3, 0, 0)
                tempTexBlkBowBowler.FontFamily = contentFontFamily
                tempTexBlkBowBowler.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBowBowler, 0)
                Grid.SetRow(tempTexBlkBowBowler, rowNo)
                grdBowling.Children.Add(tempTexBlkBowBowler)

                Dim tempTexBlkBowOvers As New TextBlock
                ' Overs are shown as the feed writes them, such as "3.4"; only the economy below
                ' converts them to a number.
                tempTexBlkBowOvers.Text = bowler.overs
                tempTexBlkBowOvers.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBowOvers.HorizontalAlignment = HorizontalAlignment.Center
                tempTexBlkBowOvers.Margin = padding02
                tempTexBlkBowOvers.FontFamily = contentFontFamily
                tempTexBlkBowOvers.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBowOvers, 1)
                Grid.SetRow(tempTexBlkBowOvers, rowNo)
                grdBowling.Children.Add(tempTexBlkBowOvers)

                Dim tempTexBlkBowMaidens As New TextBlock
                tempTexBlkBowMaidens.Text = bowler.maidens
                tempTexBlkBowMaidens.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBowMaidens.HorizontalAlignment = HorizontalAlignment.Center
                tempTexBlkBowMaidens.Margin = padding02
                tempTexBlkBowMaidens.FontFamily = contentFontFamily
                tempTexBlkBowMaidens.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBowMaidens, 2)
                Grid.SetRow(tempTexBlkBowMaidens, rowNo)
                grdBowling.Children.Add(tempTexBlkBowMaidens)

                Dim tempTexBlkBowRuns As New TextBlock
                ' runsoff is the number the economy below divides by the converted overs.
                tempTexBlkBowRuns.Text = bowler.runsoff
                tempTexBlkBowRuns.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBowRuns.HorizontalAlignment = HorizontalAlignment.Center
                tempTexBlkBowRuns.Margin = padding02
                tempTexBlkBowRuns.FontFamily = contentFontFamily
                tempTexBlkBowRuns.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBowRuns, 3)
                Grid.SetRow(tempTexBlkBowRuns, rowNo)
                grdBowling.Children.Add(tempTexBlkBowRuns)

                Dim tempTexBlkBowWickets As New TextBlock
                tempTexBlkBowWickets.Text = bowler.wickets
                tempTexBlkBowWickets.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBowWickets.HorizontalAlignment = HorizontalAlignment.Center
                tempTexBlkBowWickets.Margin = padding02
                tempTexBlkBowWickets.FontFamily = contentFontFamily
                tempTexBlkBowWickets.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBowWickets, 4)
                Grid.SetRow(tempTexBlkBowWickets, rowNo)
                grdBowling.Children.Add(tempTexBlkBowWickets)

                Dim tempTexBlkBowNoBalls As New TextBlock
                tempTexBlkBowNoBalls.Text = bowler.noballs
                tempTexBlkBowNoBalls.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBowNoBalls.HorizontalAlignment = HorizontalAlignment.Center
                tempTexBlkBowNoBalls.Margin = padding02
                tempTexBlkBowNoBalls.FontFamily = contentFontFamily
                tempTexBlkBowNoBalls.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBowNoBalls, 5)
                Grid.SetRow(tempTexBlkBowNoBalls, rowNo)
                grdBowling.Children.Add(tempTexBlkBowNoBalls)

                Dim tempTexBlkBowWides As New TextBlock
                tempTexBlkBowWides.Text = bowler.wides
                tempTexBlkBowWides.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBowWides.HorizontalAlignment = HorizontalAlignment.Center
                tempTexBlkBowWides.Margin = padding02
                tempTexBlkBowWides.FontFamily = contentFontFamily
                tempTexBlkBowWides.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBowWides, 6)
                Grid.SetRow(tempTexBlkBowWides, rowNo)
                grdBowling.Children.Add(tempTexBlkBowWides)

                Dim tempTexBlkBowER As New TextBlock
                ' Economy is runs conceded divided by overs, rounded to one place: 30 runs off 4
                ' overs gives 7.5, and 22 off 3.4 overs (3 overs and 4 balls) gives 6.
                tempTexBlkBowER.Text = Math.Round(bowler.runsoff / OversAsNumber(bowler.overs), 1)
                tempTexBlkBowER.VerticalAlignment = VerticalAlignment.Center
                tempTexBlkBowER.HorizontalAlignment = HorizontalAlignment.Right
                tempTexBlkBowER.Margin = New Thickness(5, 3, 5, 0)
                tempTexBlkBowER.FontFamily = contentFontFamily
                tempTexBlkBowER.FontSize = contentFontSize
                Grid.SetColumn(tempTexBlkBowER, 7)
                Grid.SetRow(tempTexBlkBowER, rowNo)
                grdBowling.Children.Add(tempTexBlkBowER)

                ' Every listed bowler gets the selected brush; unlike the batting grid, no bowler
                ' row takes the plain brush.
                tempTexBlkBowBowler.Foreground = Me.FindResource("TextForegroundColor_Selected")
                tempTexBlkBowOvers.Foreground = Me.FindResource("TextForegroundColor_Selected")
                tempTexBlkBowMaidens.Foreground = Me.FindResource("TextForegroundColor_Selected")
                tempTexBlkBowRuns.Foreground = Me.FindResource("TextForegroundColor_Selected")
                tempTexBlkBowWickets.Foreground = Me.FindResource("TextForegroundColor_Selected")
                tempTexBlkBowNoBalls.Foreground = Me.FindResource("TextForegroundColor_Selected")
                tempTexBlkBowWides.Foreground = Me.FindResource("TextForegroundColor_Selected")
                tempTexBlkBowER.Foreground = Me.FindResource("TextForegroundColor_Selected")

                rowNo += 1
            Next

            '//==========================================================
            '// Set visibility after processing and bringing all data to display
            '//==========================================================
            grdTitleBottom.Visibility = Visibility.Visible

            ' Content appears and the overlay hides only when every part above has finished, since
            ' the Catch below never reaches these lines.
            grdContents.Visibility = Visibility.Visible
            bdrScoreStrip.Visibility = Visibility.Visible
            grdLoading.Visibility = Windows.Visibility.Collapsed

        Catch ex As Exception
            ' The overlay covers what was half built and tells why, until a later rebuild succeeds.
            tblLoading.Text = "Unable to show the scorecard." & vbCrLf & ex.Message
            grdLoading.Visibility = Windows.Visibility.Visible
        End Try
    End Sub

    ''' <summary>
    ''' Overs as the feed writes them, "3.4" being 3 overs and 4 balls, as a number of overs (3.67).
    ''' </summary>
    Private Function OversAsNumber(ByVal overs As String) As Double
        ' Fix takes the whole overs, and the decimal part counts balls out of six. "12.3" gives 12
        ' + 0.3 × 10 / 6 = 12.5, and "20" gives 20. Val reads the leading number of the text, so
        ' an empty string gives 0.
        Return Fix(Val(overs)) + (Val(overs) - Fix(Val(overs))) * 10 / 6
    End Function

    Private Sub tblExit_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' The exit label works as a link: a click closes the window, and hovering underlines it.
        Me.Close()
    End Sub

    Private Sub tblExit_MouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs)
        tblExit.TextDecorations = TextDecorations.Underline
    End Sub

    Private Sub tblExit_MouseLeave(sender As System.Object, e As System.Windows.Input.MouseEventArgs)
        ' Clearing the decoration restores the plain label when the pointer leaves.
        tblExit.TextDecorations = Nothing
    End Sub

    Private Sub StartWindowDragByTitle(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' DragMove throws unless the left button is down, so the check keeps presses of other
        ' buttons from reaching it.
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            Me.DragMove()
        End If
    End Sub

    Private Sub tblInnings1_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Each selector click sets the innings and rebuilds from the stored feed. No new data is
        ' fetched, and the label texts and refresh link are not recomputed, since
        ' updateLiveScorecard is bypassed.
        inningsClicked = DBDec.enumInningsType.Innings01
        dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Forms.MethodInvoker(AddressOf ProcessScorecard))
    End Sub

    Private Sub tblInnings2_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Same as the first selector, for the second innings.
        inningsClicked = DBDec.enumInningsType.Innings02
        dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Forms.MethodInvoker(AddressOf ProcessScorecard))
    End Sub

    Private Sub tblInnings3_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Same as the first selector, for the third innings.
        inningsClicked = DBDec.enumInningsType.Innings03
        dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Forms.MethodInvoker(AddressOf ProcessScorecard))
    End Sub

    Private Sub tblInnings4_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Same as the first selector, for the fourth innings.
        inningsClicked = DBDec.enumInningsType.Innings04
        dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New Forms.MethodInvoker(AddressOf ProcessScorecard))
    End Sub

    Private Sub tblCommentary_MouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
    End Sub

    Private Sub tblRefresh_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If common.AppCFG.UpdateFreqType = DBDec.enumUpdateDurationType.manual Then
        End If
    End Sub

    Private Sub tglOnTop_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Toggles Topmost, so the window stays above other windows until the toggle is clicked
        ' again.
        Me.Topmost = Not Me.Topmost
    End Sub

    Private Sub btnTweet_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Process.Start hands the address to the shell, which opens it in the default browser. The
        ' share text and link are fixed in the query string.
        Process.Start("http://twitter.com/intent/tweet?text=LiveCricket Ball-by-Ball Desktop Scorecard and ScoreTicker&url=http://scoreboard-app.example/")
    End Sub

    Private Sub btnFB_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' Same approach for the second share page, whose address carries only the link.
        Process.Start("http://www.facebook.com/sharer.php?u=http://scoreboard-app.example/")
    End Sub
End Class
