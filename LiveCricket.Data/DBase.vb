Public Class DBase

    Private Shared dbConn As System.Data.SQLite.SQLiteConnection


    ''' <summary>
    ''' Opens the db connection to livecricket db.
    ''' From MSDN: "It is good programming practice to use the Open and Close methods as often as possible to acquire and release a shared connection as late as possible."
    ''' </summary>
    Private Shared Function OpenDBConnection() As Boolean
        Try

            ' Created once and reused by every call.
            If dbConn Is Nothing Then
                dbConn = New System.Data.SQLite.SQLiteConnection(DBDec.dbConnString)
            End If


            ' Open throws on a connection that is already open, so it is only called when needed.
            If dbConn.State <> ConnectionState.Open Then
                dbConn.Open()
            End If

        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Closes the DB connection to the livecricket db.
    ''' From MSDN: "It is good programming practice to use the Open and Close methods as often as possible to acquire and release a shared connection as late as possible."
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Function CloseDBConnection() As Boolean
        Try


            ' A busy connection is left open; a Nothing dbConn throws here and is ignored.
            Select Case dbConn.State
                Case ConnectionState.Connecting, ConnectionState.Executing, ConnectionState.Fetching
                Case Else
                    dbConn.Close()
            End Select
        Catch ex As Exception
        End Try

    End Function


    ''' <summary>
    ''' Returns Nothing for a blank or Nothing sql and for any failure, so callers must check before
    ''' reading Tables.
    ''' </summary>
    Public Shared Function DatasetFromDB(ByVal sql As String) As DataSet


        Try
            If sql.Trim() <> "" Then

                OpenDBConnection() 'opens the ddb
                Dim da As New System.Data.SQLite.SQLiteDataAdapter(sql, dbConn)
                Dim ds As New DataSet
                da.Fill(ds)
                Return ds

            Else
                Return Nothing
            End If


        Catch ex As Exception
            Return Nothing
        Finally
            ' Runs after Return ds. The DataSet holds its own rows, so closing the connection here
            ' does not empty it.
            CloseDBConnection()
        End Try
    End Function


    ''' <summary>
    ''' True only when at least one row changed; an UPDATE matching no rows returns False, the same
    ''' as a failure.
    ''' </summary>
    Public Shared Function ExecuteQuery(ByVal sql As String, ByVal ParamArray values() As Object) As Boolean
        Dim cmd As System.Data.SQLite.SQLiteCommand = Nothing

        Try
            If sql.Trim() <> "" Then

                OpenDBConnection()
                cmd = dbConn.CreateCommand()
                cmd.CommandText = sql
                ' The values fill the parameters @p0, @p1 … of the sql in turn.
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                Dim RecordsAffected As Integer = cmd.ExecuteNonQuery()

                If RecordsAffected > 0 Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If


        Catch ex As Exception
            Return False
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            CloseDBConnection()
        End Try


    End Function

    ''' <summary>
    ''' No rows gives Nothing, which CInt turns into 0. DBNull, non-numeric text or a value beyond
    ''' Int32 range throw and also return 0, so 0 does not prove an empty result.
    ''' </summary>
    Public Shared Function ExecuteScalerQuery(ByVal sql As String) As Integer
        Dim cmd As System.Data.SQLite.SQLiteCommand = Nothing
        Try

            If sql.Trim() <> "" Then

                OpenDBConnection()
                cmd = dbConn.CreateCommand()
                cmd.CommandText = sql

                Return CInt(cmd.ExecuteScalar())

            Else
                Return 0
            End If


        Catch ex As Exception
            Return 0
        Finally
            If cmd IsNot Nothing Then
                cmd.Dispose()
            End If
            CloseDBConnection()
        End Try


    End Function


    ''' <summary>
    ''' This function creates the initial DB 
    ''' </summary>
    ''' <param name="path">Physical path to the sqlite db file.</param>
    ''' <param name="password">Password for the db, required if you wish to have a encrypted db.</param>
    ''' <returns>True once the file and its tables are made; a failure throws.</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateDB(ByVal path As String, ByVal password As String) As Boolean
        Try

            ' A local connection, separate from the shared dbConn, which stays untouched.
            Dim dbConn As System.Data.SQLite.SQLiteConnection
            System.Data.SQLite.SQLiteConnection.CreateFile(path)

            dbConn = New System.Data.SQLite.SQLiteConnection("Data Source = " & path & ";")

            If password.Trim() <> "" Then
                ' The password is set before Open so the new file is encrypted from its first
                ' write; a blank password leaves it unencrypted.
                dbConn.SetPassword(password)
            End If


            dbConn.Open()
            Dim cmd As System.Data.SQLite.SQLiteCommand = dbConn.CreateCommand()

            Dim tableScript As String = ""


            '---------CONFIG---------
            tableScript = tableScript & "Create Table config(config_session1Restore,config_session2Restore,config_startMinimized,config_minimizeToTray,config_autoCreateDB,config_autoUpdate,config_enableTimer,config_timerDuration,config_timerDurationType);"


            '---------COLOR---------
            tableScript = tableScript & "create table color (color_backColor,color_foreColor, color_sessionNbr);"

            '---------FONT---------
            tableScript = tableScript & "create table font (font_font, font_sessionNbr);"

            '---------SESSIONINFO ---------
            tableScript = tableScript & "create table sessioninfo (site_url, session_team_bowling, session_team_batting, session_matchinformation, session_graphs, session_headlines, session_extras, session_projectedscores, session_lastbatsman, session_partenership, session_lastfiveovers, session_score, session_commentary, session_personalnotes, session_standings, session_todaysschedule, session_highlights, session_newsonbreak, session_teamsquad, session_scorecard, session_sessionNbr);"

            ' One command carries all four CREATE statements, which System.Data.SQLite runs in
            ' turn.
            cmd.CommandText = tableScript
            cmd.ExecuteNonQuery()
            dbConn.Close()
            Return True

        Catch ex As Exception
            ' Any failure, including a Nothing password, ends here with the original exception
            ' attached.
            Throw New Exception("Failed to create database. Error: " & ex.Message, ex)
        End Try

    End Function

End Class
