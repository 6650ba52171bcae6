Imports System.Net
Imports System.Net.Sockets
Imports Xunit

''' <summary>
''' Runs the stand-in site server of stubs/site on a free port of this machine, serving its sample
''' files or a folder of the test's.
''' </summary>
Public Class SiteServer
    Implements IDisposable

    ''' <summary>
    ''' Walks up from the test binaries to the folder holding LiveCricket.sln. Every stubs path in
    ''' the tests is built from it.
    ''' </summary>
    Public Shared ReadOnly Root As String = FindRoot(AppDomain.CurrentDomain.BaseDirectory)
    Public ReadOnly Url As String
    Private ReadOnly Server As Process

    Public Sub New()
        Me.New("")
    End Sub

    ''' <summary>
    ''' The folder is passed quoted, after the port, as the script's second argument. The
    ''' parameterless constructor passes "".
    ''' </summary>
    Friend Sub New(ByVal folder As String)
        Dim port As Integer = FreePort()
        Url = "http://127.0.0.1:" & port
        Server = Process.Start(New ProcessStartInfo("python3", """" & IO.Path.Combine(Root, "stubs", "site", "server.py") & """ " & port & " """ & folder & """") With {.UseShellExecute = False})
        ' Tries to connect up to 100 times, 100 ms apart, so startup may take about ten seconds
        ' before the timeout is thrown.
        For tries As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Return
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("The site server did not start.")
    End Sub

    ''' <summary>
    ''' A port where nothing listens.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        ' Port 0 lets the system pick an unused port. The listener is stopped so the server can
        ' bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    Private Shared Function FindRoot(ByVal folder As String) As String
        ' If no ancestor holds the solution file, GetDirectoryName eventually gives Nothing and
        ' Path.Combine throws.
        Do Until IO.File.Exists(IO.Path.Combine(folder, "LiveCricket.sln"))
            folder = IO.Path.GetDirectoryName(folder.TrimEnd(IO.Path.DirectorySeparatorChar))
        Loop
        Return folder
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waiting after Kill means the process and its port are gone before Dispose returns.
        Server.Kill()
        Server.WaitForExit()
    End Sub

End Class

''' <summary>
''' xUnit builds one SiteServer for every class in the "Site" collection and disposes it after the
''' last of them.
''' </summary>
<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteServer)
End Class
