Imports System.Globalization
Imports System.Xml
Imports LiveCricket
Imports Support

Namespace Global.Scorecard.Cricket

    ''' <summary>
    ''' The live matches listed on the site's matches page (an XML document: see
    ''' stubs/site/FORMAT.md). Runs on the caller's thread and answers through its events.
    ''' </summary>
    Public Class Matches

        Public Event LiveMatchesUpdate(ByVal liveMatches As List(Of DBDec.LiveMatchHeader))
        Public Event LiveMatchesError(ByVal strError As String)

        ''' <summary>
        ''' Offline, source is the page's whole URL; online, it is a page of the site at
        ''' DBDec.site_URL. Links in the page may be relative to it.
        ''' </summary>
        Public Sub GetOnGoingMatches(ByVal offline As Boolean, ByVal source As String)
            Dim url As String = If(offline, source, DBDec.site_URL & "/" & source)
            Dim liveMatches As New List(Of DBDec.LiveMatchHeader)
            Try
                For Each node As XmlNode In FeedDownload.LoadXml(url).SelectNodes("/matches/match")
                    Dim header As DBDec.LiveMatchHeader
                    header.seriesName = ElementText(node, "series")
                    header.team1 = ElementText(node, "team1")
                    header.team2 = ElementText(node, "team2")
                    header.startDate = Date.ParseExact(ElementText(node, "startdate"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
                    header.endDate = Date.ParseExact(ElementText(node, "enddate"), "yyyy-MM-dd", CultureInfo.InvariantCulture)
                    header.matchType = ParseMatchType(ElementText(node, "matchtype"))
                    header.scorecardUrl = Link(url, node, "scorecardurl")
                    header.commentaryUrl = Link(url, node, "commentaryurl")
                    header.squadUrl = Link(url, node, "squadurl")
                    header.highlightsUrl = Link(url, node, "highlightsurl")
                    header.graphUrl = Link(url, node, "graphurl")
                    header.seriesStatsUrl = Link(url, node, "seriesstatsurl")
                    liveMatches.Add(header)
                Next
            Catch ex As Exception
                RaiseEvent LiveMatchesError(ex.Message)
                Return
            End Try
            RaiseEvent LiveMatchesUpdate(liveMatches)
        End Sub

        ''' <summary>
        ''' The link as a whole URL, resolved against the page's; "" where the page has none.
        ''' </summary>
        Private Shared Function Link(ByVal pageUrl As String, ByVal node As XmlNode, ByVal name As String) As String
            If ElementText(node, name) = "" Then Return ""
            Return New Uri(New Uri(pageUrl), ElementText(node, name)).ToString
        End Function

    End Class

End Namespace
