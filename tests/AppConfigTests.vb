Imports LiveCricket
Imports Xunit

''' <summary>
''' xUnit builds a new instance for each test, so the constructor calls Sandbox.Enter before every
''' test; the tests then create, read and delete Sandbox.DBFile.
''' </summary>
Public Class AppConfigTests

    Public Sub New()
        Sandbox.Enter()
    End Sub

    <Fact>
    Public Sub CreateSettings_ThenLoad_GivesTheDefaults()
        ' CreateSettings writes the database file itself, so the next check fails if it only
        ' builds the defaults in memory.
        Dim created As AppConfig.Config = AppConfig.CreateSettings()
        Assert.True(IO.File.Exists(Sandbox.DBFile))

        Dim loaded As AppConfig.Config = AppConfig.Load()
        ' Checking both the returned object and a fresh Load shows that the defaults in memory and
        ' on disk agree.
        For Each cfg As AppConfig.Config In {created, loaded}
            Assert.Equal(DBDec.enumUpdateDurationType.Automatic, cfg.UpdateFreqType)
            Assert.Equal(15, cfg.UpdateFreqDuration)
            Assert.True(cfg.TickerFlashStatus AndAlso cfg.TickerFlashSingles AndAlso cfg.TickerFlashFours AndAlso cfg.TickerFlashSixes AndAlso cfg.TickerFlashOUT AndAlso cfg.TickerFlashNoBall AndAlso cfg.TickerFlashWide)
            Assert.Equal(0.0F, cfg.TickerTopPosition)
            Assert.Equal("", cfg.UserProfileName)
            Assert.Equal("", cfg.UserProfileEmail)
        Next
    End Sub

    <Fact>
    Public Sub Save_ThenLoad_GivesTheChangesBack()
        Dim cfg As AppConfig.Config = AppConfig.CreateSettings()
        ' Equal on a Single is exact, so 48.08 must come back from storage as the very same float.
        cfg.TickerTopPosition = 48.08F
        cfg.UpdateFreqType = DBDec.enumUpdateDurationType.Custom
        cfg.UpdateFreqDuration = 300
        cfg.TickerFlashSixes = False
        cfg.TickerFlashWide = False
        ' The apostrophe checks that a quote inside a value survives Save and Load unchanged.
        cfg.UserProfileName = "O'Brien"
        cfg.UserProfileEmail = "kevin@mail.example.com"
        AppConfig.Save(cfg)

        Dim loaded As AppConfig.Config = AppConfig.Load()
        Assert.Equal(48.08F, loaded.TickerTopPosition)
        Assert.Equal(DBDec.enumUpdateDurationType.Custom, loaded.UpdateFreqType)
        Assert.Equal(300, loaded.UpdateFreqDuration)
        Assert.False(loaded.TickerFlashSixes)
        Assert.False(loaded.TickerFlashWide)
        ' Fours was left at its default True, so this shows that Save keeps the fields that were
        ' not changed.
        Assert.True(loaded.TickerFlashFours)
        Assert.Equal("O'Brien", loaded.UserProfileName)
        Assert.Equal("kevin@mail.example.com", loaded.UserProfileEmail)
    End Sub

    <Fact>
    Public Sub Load_WithNoDatabase_GivesNothing()
        ' With the file gone, Load must return Nothing: throwing or rebuilding the defaults would
        ' fail this test.
        IO.File.Delete(Sandbox.DBFile)
        Assert.Null(AppConfig.Load())
    End Sub

    <Fact>
    Public Sub DBase_Rules()
        Assert.True(DBase.CreateDB(Sandbox.DBFile, DBDec.dbPassword))
        AppConfig.CreateSettings()
        ' The one stored row has the default empty email, so the WHERE matches no row, and
        ' ExecuteQuery gives False when nothing changes.
        Assert.False(DBase.ExecuteQuery("UPDATE appconfig SET UserProfileName = @p0 WHERE UserProfileEmail = @p1", "x", "nobody"))
        ' A blank query gives Nothing rather than an empty DataSet.
        Assert.Null(DBase.DatasetFromDB("  "))
        ' CreateSettings leaves exactly one row in appconfig.
        Assert.Equal(1, DBase.ExecuteScalerQuery("SELECT COUNT(*) FROM appconfig"))
    End Sub

End Class
