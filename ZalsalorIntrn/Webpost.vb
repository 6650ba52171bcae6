Imports System.ComponentModel
Imports System.Net
Imports System.Text

''' <summary>
''' Posts the contact dialog's messages (feedback, bug reports, tell a friend) to the maker's site
''' as a form, off the caller's thread, and answers on the caller's thread through
''' FeedbackCompleted.
''' </summary>
Public Class Webpost

    Public Enum Enum_FeedbackType
        Feedback
        Bug
        Link
    End Enum

    ''' <summary>
    ''' The setting that names the maker's feedback address; a run points it at another server.
    ''' </summary>
    Public Shared FeedbackURL As String = "http://www.scoreapp.example/feedback/post"

    ''' <summary>
    ''' success is True when the server answered 2xx.
    ''' </summary>
    Public Event FeedbackCompleted(ByVal success As Boolean, ByVal postType As Enum_FeedbackType)

    Public Sub PostFeedbackAsync(ByVal postType As Enum_FeedbackType, ByVal application As String, ByVal senderName As String, ByVal product As String, ByVal toAddress As String, ByVal name As String, ByVal email As String, ByVal body As String)
        Dim fields As New Dictionary(Of String, String) From {
            {"type", postType.ToString}, {"application", application}, {"sendername", senderName}, {"product", product},
            {"to", toAddress}, {"name", name}, {"email", email}, {"body", body}}
        Dim form As String = String.Join("&", fields.Select(Function(f) f.Key & "=" & InternGeneral.UrlEncode(f.Value)))

        ' The worker posts on a pool thread and reports back on the thread that started it.
        Dim worker As New BackgroundWorker
        AddHandler worker.DoWork, Sub(sender, e) e.Result = Post(form)
        AddHandler worker.RunWorkerCompleted, Sub(sender, e) RaiseEvent FeedbackCompleted(e.Error Is Nothing AndAlso CBool(e.Result), postType)
        worker.RunWorkerAsync()
    End Sub

    Private Shared Function Post(ByVal form As String) As Boolean
        Dim req As HttpWebRequest = CType(WebRequest.Create(FeedbackURL), HttpWebRequest)
        req.Method = "POST"
        req.UserAgent = Dec.commUserAgent
        req.KeepAlive = False
        req.ContentType = "application/x-www-form-urlencoded"
        Dim data As Byte() = Encoding.UTF8.GetBytes(form)
        req.ContentLength = data.Length
        Using stream As IO.Stream = req.GetRequestStream()
            stream.Write(data, 0, data.Length)
        End Using
        Using resp As HttpWebResponse = CType(req.GetResponse(), HttpWebResponse)
            Return CInt(resp.StatusCode) \ 100 = 2
        End Using
    End Function

End Class
