' Static helpers for validating email and URL text with regular expressions, reading a URL's
' response headers through an HTTP HEAD request, title-casing space-separated words, hashing a
' string with MD5 and percent-encoding text for URLs. Each method stands alone: none shares state
' or needs another to be called first. The validators return False for text that does not match
' instead of throwing. GetHeader turns name-resolution and connection failures into WebExceptions
' with messages meant for the user.
Imports System.Net
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Public Class InternGeneral
    Public Shared Function ValidateEmail(ByVal strEmail As String) As Boolean
        Dim strPattern As String = "^[a-z][a-z|0-9|]*([_][a-z|0-9]+)*([.][a-z|0-9]+([_][a-z|0-9]+)*)?@[a-z][a-z|0-9|]*\.([a-z][a-z|0-9]*(\.[a-z][a-z|0-9]*)?)$"
        Dim mc As Match = Regex.Match(strEmail, strPattern, RegexOptions.IgnoreCase)
        If (Not mc.Success) Then
            Return False
        End If
        Return True
    End Function

    Public Shared Function ValidateURL(ByVal url As String) As Boolean
        Dim strPattern As String = "^(?:(?:ht|f)tp(?:s?)\:\/\/|~/|/)?(?:\w+:\w+@)?((?:(?:[-\w\d{1-3}]+\.)+(?:com|org|net|gov|mil|biz|info|mobi|name|aero|jobs|museum|travel|edu|ac|im|[a-z]{2,3}))|(?:(?:25[0-5]|2[0-4]\d|[01]\d\d|\d?\d)(?:\.(?:25[0-5]|2[0-4]\d|[01]\d\d|\d?\d)){3}))(?::[\d]{1,5})?(?:(?:(?:/(?:[-\w~!$+|.,=]|%[a-f\d]{2})+)+|/)+|\?|#)?(?:(?:\?(?:[-\w~!$+|.,*:]|%[a-f\d{2}])+=?(?:[-\w~!$+|.,*:=]|%[a-f\d]{2})*)(?:&(?:[-\w~!$+|.,*:]|%[a-f\d{2}])+=?(?:[-\w~!$+|.,*:=]|%[a-f\d]{2})*)*)*(?:#(?:[-\w~!$+|.,*:=]|%[a-f\d]{2})*)?$"
        Dim mc As Match = Regex.Match(url, strPattern, RegexOptions.IgnoreCase)
        If (Not mc.Success) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sends a HEAD request so that only headers come back, and returns the response's header
    ''' collection. KeepAlive is off, so the connection is not held for reuse.
    ''' </summary>
    Public Shared Function GetHeader(ByVal url As String) As WebHeaderCollection
        Dim WebRequestObject As HttpWebRequest = Nothing
        Try
            WebRequestObject = TryCast(System.Net.WebRequest.Create(url), HttpWebRequest)
            WebRequestObject.UserAgent = Dec.commUserAgent
            WebRequestObject.KeepAlive = False
            WebRequestObject.Method = "HEAD"

            Using WebResponse As HttpWebResponse = CType(WebRequestObject.GetResponse(), HttpWebResponse)
                Dim sr As New StreamReader(WebResponse.GetResponseStream())
                Using sr
                End Using
                ' The header collection is returned while the response is still open. The Finally
                ' block then aborts the request, and it runs on success as well as on failure.
                Return WebResponse.Headers
            End Using
        Catch ex As WebException

            ' Only these two statuses get explanatory Italian messages. Any other WebException is
            ' replaced by a bare one, so its original status and details do not reach the caller.
            ' Exceptions of other types pass through unchanged.
            If ex.Status = WebExceptionStatus.NameResolutionFailure Then
                Throw New WebException("URL '" & url & "' inserita non risulta un indirizzo valido oppure potrebbero esserci problemi di rete. Assicurarsi di aver inserito un indirizzo corretto e controllare la propria connessione di rete.")
            ElseIf ex.Status = WebExceptionStatus.ConnectFailure Then
                Throw New WebException("Impossibile raggiungere il server per verificare le nuove versioni disponibili." & Environment.NewLine & "Aggiornare la lista dei server autorizzati (menu 'Strumenti'), controllare la propria connessione di rete o contattare l'amministratore del sistema.")
            Else
                Throw New WebException()
            End If
        Finally
            If Not (WebRequestObject Is Nothing) Then
                WebRequestObject.Abort()
            End If
            WebRequestObject = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits on single spaces, upper-cases the first character of each word and lower-cases the
    ''' rest. A space is added only after the last character of a word that is not the final one, so
    ''' empty words from repeated spaces add nothing: "hELLO  wORLD" gives "Hello World".
    ''' </summary>
    Public Shared Function ToProperCase(ByVal Str As String) As String
        Dim StrRet As String = String.Empty
        Dim words As String() = Split(Str, " ")
        For w As Integer = 0 To words.GetUpperBound(0)
            Dim s As String = words(w)
            For i As Integer = 0 To s.Length - 1
                If i = 0 Then
                    StrRet = StrRet & Char.ToUpper(s(i))
                Else
                    StrRet = StrRet & Char.ToLower(s(i))
                End If
                If Not (w = words.GetUpperBound(0)) And i = s.Length - 1 Then
                    StrRet = StrRet & " "
                End If
            Next i
        Next w
        Return StrRet
    End Function

    ''' <summary>
    ''' Hashes the UTF-16 little-endian bytes of the string, so the result will not match an MD5
    ''' taken over the UTF-8 bytes of the same text. The 16-byte digest is returned as 24 Base64
    ''' characters ending in "==", not as hex.
    ''' </summary>
    Public Shared Function GenerateMD5(ByVal str As String) As String
        Dim bytSource As Byte() = Encoding.Unicode.GetBytes(str)
        Dim Md5 As New MD5CryptoServiceProvider()
        Dim bytHash As Byte() = Md5.ComputeHash(bytSource)
        Return Convert.ToBase64String(bytHash)
    End Function

    ''' <summary>
    ''' Letters, digits and ~-_.!*'() are copied unchanged. Every other character becomes its UTF-8
    ''' bytes as uppercase %XX, so a space gives %20 and "é" gives %C3%A9. A character beyond the
    ''' basic plane is encoded from both halves of its surrogate pair, as its four bytes.
    ''' </summary>
    Public Shared Function UrlEncode(ByVal value As String) As String
        Dim builder As StringBuilder = New StringBuilder()
        Dim str As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz0123456789~-_.!*'()"
        Dim c As Char
        ' Holds a pending high surrogate until the next character arrives. For ordinary characters
        ' it is empty, so high & c is just c.
        Dim high As String = ""

        For Each c In value
            ' A surrogate half is never in the allowed set, so both halves of a pair always reach
            ' the branches below.
            If str.IndexOf(c) <> -1 Then
                builder.Append(c)
            ElseIf Char.IsHighSurrogate(c) Then
                high = c
            Else
                Dim bytes As Byte() = Encoding.UTF8.GetBytes(high & c)
                ' Clearing the pending surrogate here means it is combined with exactly one
                ' following character.
                high = ""
                For Each var As Byte In bytes
                    builder.AppendFormat("%{0:X2}", var)
                Next
            End If
        Next

        Return builder.ToString

    End Function

End Class
