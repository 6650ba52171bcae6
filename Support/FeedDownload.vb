Imports System.Globalization
Imports System.Net
Imports System.Xml
Imports LiveCricket

''' <summary>
''' Loads the site's XML feeds and reads their elements for Matches and LiveCommentary.
''' </summary>
Friend Module FeedDownload

    ''' <summary>
    ''' A request that has not answered in this many milliseconds has timed out.
    ''' </summary>
    Friend Const RequestTimeout As Integer = 20000

    Friend Function LoadXml(ByVal url As String) As XmlDocument
        Dim req As WebRequest = WebRequest.Create(url)
        If TypeOf req Is HttpWebRequest Then
            CType(req, HttpWebRequest).UserAgent = Zalsalor.Dec.commUserAgent
            CType(req, HttpWebRequest).KeepAlive = False
        End If
        req.Timeout = RequestTimeout
        Using resp As WebResponse = req.GetResponse()
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            doc.Load(resp.GetResponseStream())
            Return doc
        End Using
    End Function

    ''' <summary>
    ''' The trimmed text of the child element name, or "" where there is none.
    ''' </summary>
    Friend Function ElementText(ByVal node As XmlNode, ByVal name As String) As String
        If node Is Nothing OrElse node(name) Is Nothing Then Return ""
        Return node(name).InnerText.Trim
    End Function

    Friend Function ParseMatchType(ByVal text As String) As DBDec.enum_MatchType
        Dim value As DBDec.enum_MatchType
        If [Enum].TryParse(text, True, value) AndAlso Not IsNumeric(text) Then Return value
        Return DBDec.enum_MatchType.Unknown
    End Function

    Friend Function ParseSingle(ByVal text As String) As Single
        If text = "" Then Return 0
        Return Single.Parse(text, CultureInfo.InvariantCulture)
    End Function

End Module
