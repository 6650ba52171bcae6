' Loads XML documents from a local path or over HTTP, and classifies matches by keywords in their
' short names. LoadXmlChildNodes checks whether the path starts with a stored prefix. If it does,
' it gets headers through InternGeneral.GetHeader, takes a size from one header value and
' downloads the body into memory with _fetchFile before parsing. Other paths go straight to
' XmlDocument.Load. _fetchFile reads the response in 1000-byte chunks and keeps a DownloadProgress
' tally.
Imports System.IO
Imports Zalsalor.Intrn
Imports System.Net
Imports System.Xml
Imports LiveCricket.DBDec


Friend MustInherit Class FeedReader

#Region "Public XML Methods"
    ''' <summary>
    ''' Load XML into XmlNodeList
    ''' </summary>
    ''' <param name="i_FilePath"></param>
    ''' <returns>XmlNodeList</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function LoadXmlChildNodes(ByVal i_FilePath As String) As XmlNodeList

        Try

            Dim doc As New XmlDocument
            Dim Header As Net.WebHeaderCollection
            If i_FilePath.StartsWith(StringTable.GetString(1)) Then
                Dim xmlStream As New MemoryStream
                Header = InternGeneral.GetHeader(i_FilePath)
                ' An absent header yields Nothing, which CInt turns into 0, so _fetchFile falls
                ' back to the response's ContentLength.
                xmlStream = _fetchFile(i_FilePath, CInt(Header(StringTable.GetString(16))))
                xmlStream.Flush()
                ' After _fetchFile writes, the stream sits at its end, so it is rewound here;
                ' without this, Load would find no content.
                xmlStream.Seek(0, SeekOrigin.Begin)
                doc.Load(xmlStream)
                xmlStream.Close()
                xmlStream.Dispose()
                xmlStream = Nothing
            Else
                doc.Load(i_FilePath)
            End If

            ' This returns the document's top-level nodes, such as the declaration and the root
            ' element, not the root element's children.
            Return doc.ChildNodes

        Catch ex As Exception
            Throw ex
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the downloaded body in a MemoryStream left positioned at its end. fileSize of zero
    ''' or less means the size comes from ContentLength, or is marked unknown (-1) when that is not
    ''' positive either.
    ''' </summary>
    Private Shared Function _fetchFile(ByVal fileName As String, ByVal fileSize As Integer) As MemoryStream

        Dim retVal As New MemoryStream

        Dim req As HttpWebRequest = WebRequest.Create(fileName)
        req.UserAgent = Zalsalor.Dec.commUserAgent
        req.KeepAlive = False

        Using resp As HttpWebResponse = req.GetResponse


            Dim buffer(999) As Byte
            Dim actualBytes, totalBytes As Integer
            Dim progress As DownloadProgress
            Dim sizeUnknown As Boolean = False
            Dim stream As Stream

            Try
                stream = req.GetResponse.GetResponseStream
                If fileSize <= 0 Then
                    If resp.ContentLength <= 0 Then
                        sizeUnknown = True
                        fileSize = -1
                        progress.TotalBytes = fileSize
                    Else
                        fileSize = CInt(resp.ContentLength)
                        progress.TotalBytes = fileSize
                    End If


                Else
                    progress.TotalBytes = fileSize
                End If

                ' Read returns 0 only at end of stream, which ends the loop; the zero-length Write
                ' on that last pass adds nothing.
                Do
                    actualBytes = stream.Read(buffer, 0, 1000)
                    retVal.Write(buffer, 0, actualBytes)

                    If sizeUnknown Then

                        ' With an unknown size, totalBytes is only a counter stepping 0, 5, …, 100
                        ' and then wrapping to 0, while BytesReceived accumulates the real byte
                        ' count.
                        If totalBytes >= 100 Then
                            totalBytes = 0
                            progress.BytesReceived = progress.BytesReceived + actualBytes
                        Else
                            totalBytes = totalBytes + 5
                            progress.BytesReceived = progress.BytesReceived + actualBytes
                        End If

                    Else
                        ' With a known size, totalBytes grows only while it stays within fileSize.
                        ' For example, with fileSize 2500 and reads of 1000 three times, it goes
                        ' 1000, 2000 and then stays at 2000, though all 3000 bytes still reach
                        ' retVal.
                        If totalBytes + actualBytes <= fileSize Then
                            totalBytes = totalBytes + actualBytes
                        Else
                            fileSize = fileSize
                        End If

                        progress.BytesReceived = totalBytes
                    End If

                Loop While actualBytes <> 0
                stream.Close()
            Catch ex As Exception
                Throw ex
            Finally
                ' This runs whether reading succeeded or threw: the request is aborted and the
                ' references are dropped.
                stream = Nothing
                req.Abort()
                req = Nothing
            End Try
        End Using

        Return retVal

    End Function

    ''' <summary>
    ''' Determine the MatchType by looking for specific words
    ''' </summary>
    ''' <param name="i_MatchShortName"></param>
    ''' <returns>MatchType</returns>
    Private Shared Function _determineMatchType(ByVal i_MatchShortName As String) As enum_MatchType
        ' Or, unlike OrElse, evaluates every Contains call. A name containing none of the stored
        ' substrings, including an empty name, gives LimitedOvers, and a Nothing name throws at
        ' Trim.
        If i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(45)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(76)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(107)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(146)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(153)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(184)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(229)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(45)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(236)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(269)) Or _
            i_MatchShortName.Trim.ToLower.Contains(StringTable.GetString(298)) Then
            Return enum_MatchType.Test

        Else
            Return enum_MatchType.LimitedOvers

        End If
    End Function

#End Region

    ''' <summary>
    ''' Holds the tally kept by _fetchFile; TotalBytes is -1 when the size is unknown.
    ''' </summary>
    Private Structure DownloadProgress
        Public BytesReceived As Integer
        Public TotalBytes As Integer
    End Structure
End Class
