Imports LiveCricket
Imports Scorecard.Cricket
Imports Xunit

''' <summary>
''' Classes in the Site collection share one SiteServer fixture, which xUnit passes to their
''' constructors, and xUnit does not run them in parallel with each other.
''' </summary>
<Collection("Site")>
Public Class MatchesTests

    Private ReadOnly Site As SiteServer

    Public Sub New(ByVal site As SiteServer)
        Sandbox.Enter()
        Me.Site = site
    End Sub

    <Fact>
    Public Sub GetOnGoingMatches_GivesTheHeadersOfTheSitesPage()
        ' Online, Matches builds the page URL from the shared DBDec.site_URL, so it is pointed at
        ' the local server first; the value stays set after this test.
        DBDec.site_URL = Site.Url
        Dim found As List(Of DBDec.LiveMatchHeader) = Nothing
        Dim matches As New Matches
        ' GetOnGoingMatches raises its events on the calling thread before it returns, so found is
        ' filled by the time the asserts run.
        AddHandler matches.LiveMatchesUpdate, Sub(liveMatches) found = liveMatches
        ' Failures reach the caller through this event, not as an exception, so the handler turns
        ' any message into a failed test.
        AddHandler matches.LiveMatchesError, Sub(strError) Assert.Fail(strError)
        ' With offline False the URL is site_URL, then "/", then "matches.html".
        matches.GetOnGoingMatches(False, "matches.html")

        Assert.Equal(4, found.Count)
        Dim odi As DBDec.LiveMatchHeader = found(0)
        Assert.Equal("Sample Cup 2026", odi.seriesName)
        Assert.Equal("India", odi.team1)
        Assert.Equal("Pakistan", odi.team2)
        ' The date literal reads month/day/year, while the page's startdate is parsed as
        ' yyyy-MM-dd.
        Assert.Equal(#12/15/2026#, odi.startDate)
        ' A one-day match has the same start and end date.
        Assert.Equal(odi.startDate, odi.endDate)
        Assert.Equal(DBDec.enum_MatchType.OneDay, odi.matchType)
        ' Link resolves each link against the page URL, so every link comes back as a whole URL
        ' under the server's root.
        Assert.Equal(Site.Url & "/feeds/live_odi.xml", odi.scorecardUrl)
        Assert.Equal(Site.Url & "/commentary/live_odi.html", odi.commentaryUrl)
        Assert.Equal(Site.Url & "/squads/live_odi.html", odi.squadUrl)
        Assert.Equal(Site.Url & "/highlights/live_odi.html", odi.highlightsUrl)
        Assert.Equal(Site.Url & "/graphs/live_odi.html", odi.graphUrl)
        Assert.Equal(Site.Url & "/stats/sample_cup.html", odi.seriesStatsUrl)

        Assert.Equal(DBDec.enum_MatchType.Test, found(1).matchType)
        Assert.Equal(#12/17/2026#, found(1).endDate)
        ' Where the page has no graph link, Link gives an empty string rather than a URL resolved
        ' to the page itself.
        Assert.Equal("", found(1).graphUrl)
        ' Only part of this link is checked, with Contains rather than Equal.
        Assert.Contains("gen_prestart_dtscrd", found(3).commentaryUrl)
    End Sub

    <Fact>
    Public Sub GetOnGoingMatches_WhereNothingListens_RaisesLiveMatchesError()
        Dim failure As String = Nothing
        Dim matches As New Matches
        AddHandler matches.LiveMatchesUpdate, Sub(liveMatches) Assert.Fail("no matches were expected")
        AddHandler matches.LiveMatchesError, Sub(strError) failure = strError
        ' FreePort gives a port that nothing listens on, so the download fails; offline, the
        ' source is used as the whole URL.
        matches.GetOnGoingMatches(True, "http://127.0.0.1:" & SiteServer.FreePort() & "/matches.html")
        ' Only the arrival of some message is checked, not its wording.
        Assert.False(String.IsNullOrEmpty(failure))
    End Sub

End Class

''' <summary>
''' These tests share the same server and read the XML scorecard feeds it serves under /feeds/.
''' </summary>
<Collection("Site")>
Public Class LiveCommentaryTests

    Private ReadOnly Site As SiteServer

    Public Sub New(ByVal site As SiteServer)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Fetch needs FetchLiveCommentry to raise an event before it returns; if none is raised, it
    ''' returns Nothing and the asserts fail on it.
    ''' </summary>
    Private Function Fetch(ByVal feed As String) As LiveCommentary.MatchDetails
        Dim details As LiveCommentary.MatchDetails = Nothing
        Dim live As New LiveCommentary
        AddHandler live.LiveCommentaryUpdate, Sub(liveScorecard) details = liveScorecard
        ' The error event carries three values; message and log are joined so that a failure shows
        ' both.
        AddHandler live.LiveCommentaryError, Sub(submission, message, log) Assert.Fail(message & log)
        live.FetchLiveCommentry(Site.Url & "/feeds/" & feed)
        Return details
    End Function

    <Fact>
    Public Sub FetchLiveCommentry_FillsTheLiveMatch()
        Dim details As LiveCommentary.MatchDetails = Fetch("live_odi.xml")

        ' Scores come back as the feed's text rather than numbers, so runs, wickets and overs are
        ' compared as strings.
        Assert.Equal("live", details.Match.State)
        Assert.Equal("India", details.Match.Toss.winner)
        Assert.Equal("batting", details.Match.Toss.decision)
        Assert.Equal("B. Umpire", details.Match.Umpires.umpire2.name)
        With details.CurrentScores
            Assert.Equal("2", .curr_inningsno)
            Assert.Equal("Pakistan", .bat_teamname)
            Assert.Equal("67", .bat_teamruns)
            Assert.Equal("1", .bat_teamwkts)
            ' Overs stay as text such as "12.3" and are not converted to a number.
            Assert.Equal("12.3", .bat_teamovers)
            Assert.Equal("KHAN, Asad*", .bat_batsman1.name)
            Assert.Equal("38", .bat_batsman1.balls_faced)
            Assert.Equal("41", .bat_batsman2.runs)
            Assert.Equal("RAO, Vikram*", .bwl_bowler1.name)
            Assert.Equal("21", .bwl_bowler2.runs)
            Assert.Equal("5.36", .curr_runrate)
            Assert.Equal("31", .lastfiveovers.runs)
        End With

        Assert.Equal("India", details.Innings01.BattingTeamName)
        Assert.Equal(3, details.Innings01.BattingTeam.Count)
        Assert.Equal("caught", details.Innings01.BattingTeam(0).status)
        Assert.Equal("MALIK", details.Innings01.BattingTeam(0).fielder)
        Assert.Equal("61", details.Innings01.BowlingTeam(1).runsoff)
        Assert.Equal("14", details.Innings01.extras.total)
        ' FallOfWickets is zero-based, so index 1 holds the second wicket, whose nbr is "2".
        Dim wicket As DBDec.type_wickets = details.Innings01.FallOfWickets(1)
        Assert.Equal("2", wicket.nbr)
        Assert.Equal("201", wicket.runs)
        Assert.Equal("38.1", wicket.overs)
        Assert.Equal("SHARMA, Ravi", wicket.batsman)
        Assert.Equal("Pakistan", details.Innings02.BattingTeamName)
        ' An innings not yet played has Nothing as its team name but an empty batting list rather
        ' than Nothing.
        Assert.Null(details.Innings03.BattingTeamName)
        Assert.Empty(details.Innings03.BattingTeam)

        ' Commentary comes newest ball first: 12.3, then 12.2, then 12.1, each as a Single.
        Assert.Equal({12.3F, 12.2F, 12.1F}, details.Commentary.Select(Function(c) c.CurrentBall))
        Assert.Equal(LiveCommentary.Commentary.enum_Extras.wides, details.Commentary(1).Extras)
        Assert.Equal(4, details.Commentary(2).Runs)
        Assert.Equal("RAO to MALIK", details.Commentary(2).WhomToWho)
        Assert.Equal(LiveCommentary.Commentary.enum_Event._None, details.Commentary(2).Event)
        ' PreviousOvers3 is a single string of recent ball results, so only one run of them is
        ' checked.
        Assert.Contains("1 4 0 wd 1", details.PreviousOvers3)
    End Sub

    <Fact>
    Public Sub FetchLiveCommentry_ReadsATestInItsThirdInnings()
        Dim details As LiveCommentary.MatchDetails = Fetch("test_match.xml")
        ' Here the match type comes from the scorecard feed itself, not from the matches page
        ' header.
        Assert.Equal(DBDec.enum_MatchType.Test, details.Match.MatchType)
        Assert.Equal("3", details.CurrentScores.curr_inningsno)
        Assert.Equal("120", details.Innings03.totalruns)
        Assert.Equal("England", details.Innings03.BowlingTeamName)
        Assert.Equal("WHITE, Joe", details.Innings03.FallOfWickets(0).batsman)
        ' The fourth innings has not started, yet its wicket list still exists rather than being
        ' Nothing.
        Assert.NotNull(details.Innings04.FallOfWickets)
    End Sub

    <Fact>
    Public Sub FetchLiveCommentry_GivesTheResultOfACompletedMatch()
        Dim details As LiveCommentary.MatchDetails = Fetch("completed.xml")
        Assert.Equal("complete", details.Match.State)
        Assert.Equal("win", details.Match.Result.type)
        Assert.Equal("South Africa", details.Match.Result.winningteam)
        Assert.Equal("12", details.Match.Result.wonbyruns)
        Assert.Equal("NAIDOO, Sipho", details.Match.ManOfTheMatch)
        ' Once the match is over, the current-scores status carries the result line.
        Assert.Equal("South Africa won by 12 runs", details.CurrentScores.status)
        Assert.Equal(DBDec.enum_MatchType.T20, details.Match.MatchType)
    End Sub

    <Fact>
    Public Sub FetchLiveCommentry_BeforeTheStart_HasNoScores()
        Dim details As LiveCommentary.MatchDetails = Fetch("prestart.xml")
        Assert.Equal("preview", details.Match.State)
        ' Before play there are no current scores, so the batting team name is Nothing and the
        ' commentary list is empty.
        Assert.Null(details.CurrentScores.bat_teamname)
        Assert.Empty(details.Commentary)
    End Sub

    <Fact>
    Public Sub FetchLiveCommentry_ForAMissingFeed_Raises404()
        Dim raised As String = Nothing
        Dim live As New LiveCommentary
        AddHandler live.LiveCommentaryUpdate, Sub(liveScorecard) Assert.Fail("no feed was expected")
        AddHandler live.LiveCommentaryError, Sub(submission, message, log) raised = message
        live.FetchLiveCommentry(Site.Url & "/feeds/no_such_match.xml")
        ' The error message is the HTTP status code and its description, joined by a colon and a
        ' space.
        Assert.Equal("404: Not Found", raised)
    End Sub

End Class
