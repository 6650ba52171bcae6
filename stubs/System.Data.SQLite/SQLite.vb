' STAND-IN for the System.Data.SQLite package, built where its native library has no codec
' (Linux) or does not exist (Arm). It holds only the members that DBase calls and hands every
' call on to Mono's own Mono.Data.Sqlite (Native below: VB names ignore case) over the system's
' libsqlite3. A password is taken and, with no codec to be had, not applied: the database file
' is not encrypted.
Imports Native = Mono.Data.Sqlite

Public Class SQLiteConnection
    Implements IDisposable

    Friend ReadOnly Inner As Native.SqliteConnection

    Public Sub New(ByVal connectionString As String)
        Dim builder As New Common.DbConnectionStringBuilder()
        builder.ConnectionString = connectionString
        builder.Remove("Password")
        If builder.ContainsKey("Data Source") Then builder("Data Source") = LocalPath(builder("Data Source").ToString)
        Inner = New Native.SqliteConnection(builder.ConnectionString)
    End Sub

    Public ReadOnly Property State As ConnectionState
        Get
            Return Inner.State
        End Get
    End Property

    Public Sub Open()
        Inner.Open()
    End Sub

    Public Sub Close()
        Inner.Close()
    End Sub

    Public Function CreateCommand() As SQLiteCommand
        Return New SQLiteCommand(Inner.CreateCommand())
    End Function

    ''' <summary>
    ''' Taken and not applied: there is no codec to encrypt with.
    ''' </summary>
    Public Sub SetPassword(ByVal password As String)
    End Sub

    ''' <summary>
    ''' Creates an empty database file, replacing any file at that path.
    ''' </summary>
    Public Shared Sub CreateFile(ByVal path As String)
        IO.File.Create(LocalPath(path)).Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Inner.Dispose()
    End Sub

    ''' <summary>
    ''' The callers build Windows paths; the native library needs this system's separator.
    ''' </summary>
    Private Shared Function LocalPath(ByVal path As String) As String
        Return path.Trim.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function
End Class

Public Class SQLiteCommand
    Implements IDisposable

    Private ReadOnly Inner As Native.SqliteCommand

    Friend Sub New(ByVal command As Native.SqliteCommand)
        Inner = command
        Parameters = New SQLiteParameterCollection(command)
    End Sub

    Public ReadOnly Property Parameters As SQLiteParameterCollection

    Public Property CommandText As String
        Get
            Return Inner.CommandText
        End Get
        Set(ByVal value As String)
            Inner.CommandText = value
        End Set
    End Property

    Public Function ExecuteNonQuery() As Integer
        Return Inner.ExecuteNonQuery()
    End Function

    Public Function ExecuteScalar() As Object
        Return Inner.ExecuteScalar()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Inner.Dispose()
    End Sub
End Class

Public Class SQLiteParameterCollection
    Private ReadOnly Command As Native.SqliteCommand

    Friend Sub New(ByVal command As Native.SqliteCommand)
        Me.Command = command
    End Sub

    Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
        Command.Parameters.AddWithValue(parameterName, value)
    End Sub
End Class

Public Class SQLiteDataAdapter
    Private ReadOnly Inner As Native.SqliteDataAdapter

    Public Sub New(ByVal commandText As String, ByVal connection As SQLiteConnection)
        Inner = New Native.SqliteDataAdapter(commandText, connection.Inner)
    End Sub

    Public Function Fill(ByVal dataSet As DataSet) As Integer
        Return Inner.Fill(dataSet)
    End Function
End Class
