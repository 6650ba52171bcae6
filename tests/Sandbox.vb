Imports LiveCricket

''' <summary>
''' Keeps what the tests write out of the user's own folders: the user's application data and the
''' livecricket database both point into a temp folder for this test run. Test classes that touch
''' them call Enter first.
''' </summary>
Friend Module Sandbox

    Friend ReadOnly AppData As String = IO.Path.Combine(IO.Path.GetTempPath(), "livecricket-tests-" & Guid.NewGuid.ToString("N"))
    Friend ReadOnly DBFile As String = IO.Path.Combine(AppData, "bolt", "livecricket.db")

    Friend Sub Enter()
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(DBFile))
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", AppData)
        PointDatabase()
    End Sub

    ''' <summary>
    ''' Kept apart from Enter, so that DBDec is first touched after the environment is set.
    ''' </summary>
    Private Sub PointDatabase()
        DBDec.dbConnString = "Data Source = " & DBFile & ";Version=3;Password=" & DBDec.dbPassword & ";"
    End Sub

End Module
