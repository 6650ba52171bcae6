Imports System.Net
Imports System.Xml
Imports LiveCricket
Imports Support

Namespace Global.Scorecard.Cricket

    ''' <summary>
    ''' Reads one match's live feed (an XML document: see stubs/site/FORMAT.md) into MatchDetails.
    ''' Runs on the caller's thread and answers through its events.
    ''' </summary>
    Public Class LiveCommentary

        ''' <summary>
        ''' The program's version, written into the log of an unknown error.
        ''' </summary>
        Public AppVersion As String = ""

        ''' <summary>
        ''' Raised at most once per FetchLiveCommentry call, and only after the whole feed has
        ''' parsed. A call raises either this event or LiveCommentaryError, never both, and handlers
        ''' run on the thread that called FetchLiveCommentry.
        ''' </summary>
        Public Event LiveCommentaryUpdate(ByVal liveScorecard As MatchDetails)
        ''' <summary>
        ''' message is "Poor Internet Connection." when the request timed out and "404: Not Found"
        ''' when the feed is missing; any other failure carries its details in errorLog and asks for
        ''' submission.
        ''' </summary>
        Public Event LiveCommentaryError(ByVal errorSubmission As Boolean, ByVal message As String, ByVal errorLog As String)

        ''' <summary>
        ''' A class, so handlers get a reference to the one object Parse filled. After Parse, all
        ''' four innings have their three collections created, even when the feed lacks that
        ''' innings.
        ''' </summary>
        Public Class MatchDetails
            ''' <summary>
            ''' Newest ball first.
            ''' </summary>
            Public Commentary As New List(Of LiveCommentary.Commentary)
            ''' <summary>
            ''' Keeps its default, with every string Nothing, when the feed has no scorecard
            ''' element, so check a field such as bat_teamname for Nothing before using it.
            ''' </summary>
            Public CurrentScores As DBDec.type_currentscores
            Public Innings01, Innings02, Innings03, Innings04 As DBDec.type_Innings
            ''' <summary>
            ''' A field rather than a property, so Parse can assign details.Match.State and the rest
            ''' in place. As a property, each such assignment would target a copy of the structure
            ''' and would not compile.
            ''' </summary>
            Public Match As MatchInfo
            ''' <summary>
            ''' Parse overwrites both with ElementText results, so after a fetch they hold "" rather
            ''' than Nothing when the feed lacks them.
            ''' </summary>
            Public PreviousOvers3 As String = ""
            Public PreviousOversAll As String = ""
        End Class

        Public Structure MatchInfo
            ''' <summary>
            ''' "preview", "complete", "abandon", or "live".
            ''' </summary>
            Public State As String
            Public Series As String
            Public TeamHome As String
            Public TeamAway As String
            ''' <summary>
            ''' Set by ParseMatchType. A case-insensitive name such as "t20" gives T20, while a
            ''' blank, numeric or unknown text gives Unknown.
            ''' </summary>
            Public MatchType As DBDec.enum_MatchType
            Public Toss As DBDec.type_Toss
            Public Result As DBDec.type_Result
            Public Umpires As DBDec.type_Umpires
            Public ManOfTheMatch As String
        End Structure

        Public Class Commentary
            ''' <summary>
            ''' _None is 0. A new Commentary has this value, and ParseEnum returns it for blank or
            ''' unknown text.
            ''' </summary>
            Public Enum enum_Extras
                _None
                wides
                noballs
            End Enum
            ''' <summary>
            ''' The underscores let names begin with digits, as in _50_runs. ParseEnum adds the
            ''' underscore itself, so feed text "50_runs" or "out" still matches.
            ''' </summary>
            Public Enum enum_Event
                _None
                _Out
                _50_runs
                _100_runs
            End Enum

            Public Comments As String
            ''' <summary>
            ''' Overs and balls, such as 45.2.
            ''' </summary>
            Public CurrentBall As Single
            ''' <summary>
            ''' Filled through Val, which reads a leading number: "4" gives 4, while "" or text
            ''' without a leading digit gives 0.
            ''' </summary>
            Public Runs As Integer
            ''' <summary>
            ''' "" when the batsman is not out.
            ''' </summary>
            Public OutType As String
            Public Extras As enum_Extras
            Public [Event] As enum_Event
            ''' <summary>
            ''' "Bowler to Batsman".
            ''' </summary>
            Public WhomToWho As String
        End Class

        ''' <summary>
        ''' url is the feed's whole address, offline as online.
        ''' </summary>
        Public Sub FetchLiveCommentry(ByVal url As String, Optional ByVal offline As Boolean = False)
            Dim details As MatchDetails
            ' The download and Parse both sit inside the Try, so a malformed value also ends as
            ' LiveCommentaryError. The Catch clauses are tried in order, so the general one must
            ' stay last or it would take timeouts and 404s as well.
            Try
                details = Parse(FeedDownload.LoadXml(url).DocumentElement)
            Catch ex As WebException When ex.Status = WebExceptionStatus.Timeout
                RaiseEvent LiveCommentaryError(False, "Poor Internet Connection.", "")
                Return
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.NotFound
                ' Only a 404 answer is singled out. Other HTTP status codes, such as 500, fall
                ' through to the general handler and ask for submission.
                RaiseEvent LiveCommentaryError(False, "404: Not Found", "")
                Return
            Catch ex As Exception
                ' With the default empty AppVersion the log begins "LiveCricket  - " and then the
                ' url. A line break and ex.ToString follow, and ex.ToString includes the stack
                ' trace.
                RaiseEvent LiveCommentaryError(True, ex.Message, "LiveCricket " & AppVersion & " - " & url & Environment.NewLine & ex.ToString)
                Return
            End Try
            ' This sits outside the Try, so an exception thrown by an update handler reaches the
            ' caller instead of being reported through LiveCommentaryError.
            RaiseEvent LiveCommentaryUpdate(details)
        End Sub

        ''' <summary>
        ''' feed is the document element. Leaf texts come from ElementText, so a missing leaf gives
        ''' "". A currentball that is not a number makes ParseSingle throw FormatException.
        ''' </summary>
        Private Shared Function Parse(ByVal feed As XmlNode) As MatchDetails
            Dim details As New MatchDetails

            Dim match As XmlNode = feed("match")
            details.Match.State = ElementText(match, "state")
            details.Match.Series = ElementText(match, "series")
            details.Match.TeamHome = ElementText(match, "teamhome")
            details.Match.TeamAway = ElementText(match, "teamaway")
            details.Match.MatchType = ParseMatchType(ElementText(match, "matchtype"))
            ' match("toss") is Nothing when the feed has no toss element, and ElementText turns
            ' that into "" for both fields. The result element works the same way.
            details.Match.Toss.winner = ElementText(match("toss"), "winner")
            details.Match.Toss.decision = ElementText(match("toss"), "decision")
            details.Match.Result.type = ElementText(match("result"), "type")
            details.Match.Result.winningteam = ElementText(match("result"), "winningteam")
            details.Match.Result.wonbyruns = ElementText(match("result"), "wonbyruns")
            details.Match.Result.wonbywickets = ElementText(match("result"), "wonbywickets")
            ' Umpire indexes this with ?., so a feed without umpires leaves every umpire's name
            ' and country as "".
            Dim umpires As XmlNode = match("umpires")
            details.Match.Umpires.umpire1 = Umpire(umpires, "umpire1")
            details.Match.Umpires.umpire2 = Umpire(umpires, "umpire2")
            details.Match.Umpires.third_umpire = Umpire(umpires, "third_umpire")
            details.Match.Umpires.match_referee = Umpire(umpires, "match_referee")
            details.Match.ManOfTheMatch = ElementText(match, "manofthematch")

            ' A match not yet started has no scorecard: its fields stay Nothing.
            Dim score As XmlNode = feed("scorecard")
            If score IsNot Nothing Then
                ' With on a field of a class instance writes straight into details.CurrentScores.
                ' The nested lastwicket and lastfiveovers members are set one by one in the same
                ' way.
                With details.CurrentScores
                    .curr_inningsno = ElementText(score, "currentinnings")
                    .bat_teamname = ElementText(score, "currentteam")
                    .bwl_teamname = ElementText(score, "bowlingteam")
                    .bat_teamruns = ElementText(score, "currentteamruns")
                    .bat_teamwkts = ElementText(score, "currentteamwickets")
                    .bat_teamovers = ElementText(score, "currentteamovers")
                    ' A missing batsman or bowler element passes Nothing, and the helper then
                    ' returns a structure whose fields are all "".
                    .bat_batsman1 = Batsman(score("batsman1"))
                    .bat_batsman2 = Batsman(score("batsman2"))
                    .bwl_bowler1 = Bowler(score("bowler1"))
                    .bwl_bowler2 = Bowler(score("bowler2"))
                    .maxovers = ElementText(score, "maxovers")
                    .target = ElementText(score, "target")
                    .status = ElementText(score, "status")
                    .curr_runrate = ElementText(score, "runrate")
                    .lastwicket.playerid = ElementText(score("lastwicket"), "playerid")
                    .lastwicket.name = ElementText(score("lastwicket"), "name")
                    .lastwicket.runs = ElementText(score("lastwicket"), "runs")
                    .lastwicket.wicket_nbr = ElementText(score("lastwicket"), "wicket_nbr")
                    .extras = Extras(score("extras"))
                    .lastfiveovers.runs = ElementText(score("lastfiveovers"), "runs")
                    .lastfiveovers.wickets = ElementText(score("lastfiveovers"), "wickets")
                    .lastfiveovers.fours = ElementText(score("lastfiveovers"), "fours")
                    .lastfiveovers.sixes = ElementText(score("lastfiveovers"), "sixes")
                End With
            End If

            ' The XPath picks the first innings child whose number attribute is that digit. An
            ' innings not yet played gives Nothing, which Innings turns into empty collections.
            details.Innings01 = Innings(feed.SelectSingleNode("innings[@number='1']"))
            details.Innings02 = Innings(feed.SelectSingleNode("innings[@number='2']"))
            details.Innings03 = Innings(feed.SelectSingleNode("innings[@number='3']"))
            details.Innings04 = Innings(feed.SelectSingleNode("innings[@number='4']"))
            details.PreviousOvers3 = ElementText(feed, "previousovers3")
            details.PreviousOversAll = ElementText(feed, "previousoversall")

            ' The feed lists the balls in the order they were bowled.
            For Each ball As XmlNode In feed.SelectNodes("commentary/ball")
                Dim item As New Commentary
                ' ParseSingle uses the invariant culture, so "45.2" reads as 45.2 even on a
                ' machine whose decimal separator is a comma. A blank gives 0.
                item.CurrentBall = ParseSingle(ElementText(ball, "currentball"))
                item.WhomToWho = ElementText(ball, "whomtowho")
                item.Runs = Val(ElementText(ball, "runs"))
                item.OutType = ElementText(ball, "outtype")
                ' Feed text "wides" matches directly, while "none" matches only as "_none".
                ' Anything else, including numbers, gives _None.
                item.Extras = ParseEnum(Of Commentary.enum_Extras)(ElementText(ball, "extras"))
                item.Event = ParseEnum(Of Commentary.enum_Event)(ElementText(ball, "event"))
                item.Comments = ElementText(ball, "comments")
                ' Inserting each ball at the front reverses document order. Balls 45.1, 45.2 and
                ' 45.3 end up as 45.3, 45.2, 45.1, newest first as Commentary promises.
                details.Commentary.Insert(0, item)
            Next
            Return details
        End Function

        ''' <summary>
        ''' An innings with its collections made; one the feed does not hold yet has only those.
        ''' </summary>
        Private Shared Function Innings(ByVal node As XmlNode) As DBDec.type_Innings
            ' Declared without New, the structure starts with every string Nothing. The
            ' collections must therefore be created here, before any Add.
            Dim inn As DBDec.type_Innings
            inn.BattingTeam = New ObjectModel.Collection(Of DBDec.type_BattingSide_player)
            inn.BowlingTeam = New ObjectModel.Collection(Of DBDec.type_BowlingSide_player)
            inn.FallOfWickets = New ObjectModel.Collection(Of DBDec.type_wickets)
            ' An absent innings returns with empty collections and its strings still Nothing, not
            ' "".
            If node Is Nothing Then Return inn

            inn.BattingTeamName = ElementText(node, "battingteam")
            inn.BowlingTeamName = ElementText(node, "bowlingteam")
            inn.totalruns = ElementText(node, "totalruns")
            inn.totalwickets = ElementText(node, "totalwickets")
            inn.totalovers = ElementText(node, "totalovers")
            inn.declared = ElementText(node, "declared")
            inn.followon = ElementText(node, "followon")
            inn.extras = Extras(node("extras"))
            For Each p As XmlNode In node.SelectNodes("batting/player")
                Dim player As DBDec.type_BattingSide_player
                player.playerid = ElementText(p, "playerid")
                player.name = ElementText(p, "name")
                player.captain = ElementText(p, "captain")
                player.keeper = ElementText(p, "keeper")
                player.runs = ElementText(p, "runs")
                player.balls = ElementText(p, "balls")
                player.fours = ElementText(p, "fours")
                player.sixes = ElementText(p, "sixes")
                player.status = ElementText(p, "status")
                player.bowler = ElementText(p, "bowler")
                player.fielder = ElementText(p, "fielder")
                inn.BattingTeam.Add(player)
            Next
            ' This loop must run after the batting loop, since each wicket looks up its batsman's
            ' name in BattingTeam.
            For Each w As XmlNode In node.SelectNodes("fallofwickets/wickets")
                Dim wicket As DBDec.type_wickets
                wicket.playerid = ElementText(w, "fowplayerid")
                wicket.nbr = ElementText(w, "fowwicket")
                wicket.runs = ElementText(w, "fowruns")
                wicket.overs = ElementText(w, "fowovers")
                ' FirstOrDefault over structures returns a default player when no playerid
                ' matches, so batsman becomes Nothing instead of throwing. A fowplayerid of 34
                ' takes the name of the batting player whose playerid is 34.
                wicket.batsman = inn.BattingTeam.FirstOrDefault(Function(b) b.playerid = wicket.playerid).name
                inn.FallOfWickets.Add(wicket)
            Next
            For Each p As XmlNode In node.SelectNodes("bowling/player")
                Dim player As DBDec.type_BowlingSide_player
                player.playerid = ElementText(p, "playerid")
                player.name = ElementText(p, "name")
                player.captain = ElementText(p, "captain")
                player.keeper = ElementText(p, "keeper")
                player.overs = ElementText(p, "overs")
                player.maidens = ElementText(p, "maidens")
                player.runsoff = ElementText(p, "runsoff")
                player.wickets = ElementText(p, "wickets")
                player.wides = ElementText(p, "wides")
                player.noballs = ElementText(p, "noballs")
                inn.BowlingTeam.Add(player)
            Next
            Return inn
        End Function

        Private Shared Function Batsman(ByVal node As XmlNode) As DBDec.type_batsman
            Dim b As DBDec.type_batsman
            b.playerid = ElementText(node, "playerid")
            b.name = ElementText(node, "name")
            b.runs = ElementText(node, "runs")
            b.balls_faced = ElementText(node, "balls")
            b.fours = ElementText(node, "fours")
            b.sixes = ElementText(node, "sixes")
            Return b
        End Function

        Private Shared Function Bowler(ByVal node As XmlNode) As DBDec.type_bowler
            Dim b As DBDec.type_bowler
            b.playerid = ElementText(node, "playerid")
            b.name = ElementText(node, "name")
            b.overs = ElementText(node, "overs")
            b.maidens = ElementText(node, "maidens")
            b.runs = ElementText(node, "runs")
            b.wickets = ElementText(node, "wickets")
            Return b
        End Function

        ''' <summary>
        ''' Used both for the scorecard and for each innings. A missing extras element gives six ""
        ''' values.
        ''' </summary>
        Private Shared Function Extras(ByVal node As XmlNode) As DBDec.type_extras
            Dim e As DBDec.type_extras
            e.byes = ElementText(node, "byes")
            e.wides = ElementText(node, "wides")
            e.noballs = ElementText(node, "noballs")
            e.legbyes = ElementText(node, "legbyes")
            e.penalty = ElementText(node, "penalty")
            e.total = ElementText(node, "total")
            Return e
        End Function

        Private Shared Function Umpire(ByVal umpires As XmlNode, ByVal name As String) As DBDec.type_Umpire
            Dim u As DBDec.type_Umpire
            ' umpires?(name) yields Nothing when umpires is Nothing. ElementText then receives
            ' Nothing and returns "", so no NullReferenceException is thrown.
            u.name = ElementText(umpires?(name), "name")
            u.country = ElementText(umpires?(name), "country")
            Return u
        End Function

        ''' <summary>
        ''' The member named by text, with or without its leading underscore ("out" is _Out);
        ''' the first member (_None) for a blank or unknown text.
        ''' </summary>
        Private Shared Function ParseEnum(Of T As Structure)(ByVal text As String) As T
            Dim value As T
            ' Enum.TryParse would accept "1" or even "7" as a number, giving a member by value or
            ' a value outside the enum, so IsNumeric rejects such text first. "out" fails the
            ' plain parse, then matches as "_out".
            If Not IsNumeric(text) AndAlso ([Enum].TryParse(text, True, value) OrElse [Enum].TryParse("_" & text, True, value)) Then Return value
            ' Nothing here is the zero value of T, which is _None in both enums this is used with.
            Return Nothing
        End Function

    End Class

End Namespace
