Imports Xunit
Imports Zalsalor.Intrn

<Collection("Site")>
Public Class WebpostTests

    Private ReadOnly Site As SiteServer

    Public Sub New(ByVal site As SiteServer)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Posts and waits for FeedbackCompleted; gives its success.
    ''' </summary>
    Private Shared Function PostAndWait(ByVal url As String, ByVal body As String) As Boolean
        ' FeedbackURL is set through the type, not the instance, so each post sets it first.
        Webpost.FeedbackURL = url
        Dim done As New Threading.ManualResetEventSlim
        Dim success As Boolean
        Dim post As New Webpost
        ' The handler checks the post type and stores the result before signalling, so Wait
        ' returns only after success holds its final value.
        AddHandler post.FeedbackCompleted, Sub(ok, postType)
                                               Assert.Equal(Webpost.Enum_FeedbackType.Feedback, postType)
                                               success = ok
                                               done.Set()
                                           End Sub
        post.PostFeedbackAsync(Webpost.Enum_FeedbackType.Feedback, "LiveCricket", "Sender", "LiveCricket", "support@scoreapp.example", "Name", "me@mail.example.com", body)
        ' Allows 30 seconds for the event before failing.
        Assert.True(done.Wait(30000), "FeedbackCompleted was not raised")
        Return success
    End Function

    <Fact>
    Public Sub PostFeedbackAsync_DeliversTheFieldsAndSucceeds()
        ' The GUID makes the body unique, so its log line can be found. The &, =, é, CRLF and
        ' markup test the encoding of each special case.
        Dim body As String = "<pre>" & Guid.NewGuid.ToString & " runs & wickets = 5/2, café" & vbCrLf & "next line</pre>"
        Assert.True(PostAndWait(Site.Url & "/feedback/post", body))

        ' Each log line is the path, a space, then the form body. The last line holding the
        ' encoded body is the one from this post.
        Dim line As String = IO.File.ReadAllLines(IO.Path.Combine(SiteServer.Root, "stubs", "site", "posts.log")).Last(Function(l) l.Contains(InternGeneral.UrlEncode(body)))
        ' Splitting on & and = works only because encoded values contain no raw & or =. Each value
        ' is then unescaped back to text.
        Dim fields As Dictionary(Of String, String) = line.Split(" "c)(1).Split("&"c).Select(Function(f) f.Split("="c)).ToDictionary(Function(f) f(0), Function(f) Uri.UnescapeDataString(f(1)))
        Assert.StartsWith("/feedback/post ", line)
        Assert.Equal(body, fields("body"))
        Assert.Equal("Feedback", fields("type"))
        Assert.Equal("Sender", fields("sendername"))
        Assert.Equal("support@scoreapp.example", fields("to"))
        Assert.Equal("Name", fields("name"))
        Assert.Equal("me@mail.example.com", fields("email"))
    End Sub

    <Fact>
    Public Sub PostFeedbackAsync_WhereNothingListens_CompletesWithFalse()
        ' With nothing listening, the post must still raise FeedbackCompleted, and report false
        ' rather than throw.
        Assert.False(PostAndWait("http://127.0.0.1:" & SiteServer.FreePort() & "/feedback/post", "hello"))
    End Sub

End Class
