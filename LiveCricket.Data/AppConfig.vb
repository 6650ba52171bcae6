Imports System.Reflection

''' <summary>
''' The program's settings, kept as the one row of the appconfig table in the livecricket
''' database. Its columns carry the names of Config's fields.
''' </summary>
Public Class AppConfig

    Public Class Config
        ''' <summary>
        ''' A percentage of the screen height; 0 means not set yet.
        ''' </summary>
        Public TickerTopPosition As Single
        Public UpdateFreqType As DBDec.enumUpdateDurationType
        ''' <summary>
        ''' Seconds.
        ''' </summary>
        Public UpdateFreqDuration As Integer
        Public TickerFlashStatus As Boolean
        Public TickerFlashSingles As Boolean
        Public TickerFlashFours As Boolean
        Public TickerFlashSixes As Boolean
        Public TickerFlashOUT As Boolean
        Public TickerFlashNoBall As Boolean
        Public TickerFlashWide As Boolean
        Public UserProfileName As String
        Public UserProfileEmail As String
    End Class

    Public Shared AppStartupTime As Date

    ''' <summary>
    ''' The LiveCricket folder under the user's application data, with its trailing separator.
    ''' </summary>
    Public Shared Function GetCachePath() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\LiveCricket\"
    End Function

    ''' <summary>
    ''' The stored settings, or Nothing where there is no database or no settings row.
    ''' </summary>
    Public Shared Function Load() As Config
        If Not IO.File.Exists(DBPath()) Then Return Nothing
        Dim ds As DataSet = DBase.DatasetFromDB("SELECT * FROM appconfig")
        If ds Is Nothing OrElse ds.Tables(0).Rows.Count = 0 Then Return Nothing

        Dim row As DataRow = ds.Tables(0).Rows(0)
        Dim cfg As New Config
        For Each field As FieldInfo In Fields()
            If field.FieldType.IsEnum Then
                field.SetValue(cfg, [Enum].ToObject(field.FieldType, row(field.Name)))
            Else
                field.SetValue(cfg, Convert.ChangeType(row(field.Name), field.FieldType))
            End If
        Next
        Return cfg
    End Function

    ''' <summary>
    ''' Creates the database with its table of settings holding one row of defaults, and returns
    ''' those defaults. Throws when either fails.
    ''' </summary>
    Public Shared Function CreateSettings() As Config
        DBase.CreateDB(DBPath(), DBDec.dbPassword)

        Dim cfg As New Config
        cfg.UpdateFreqType = DBDec.enumUpdateDurationType.Automatic
        cfg.UpdateFreqDuration = 15
        cfg.TickerFlashStatus = True
        cfg.TickerFlashSingles = True
        cfg.TickerFlashFours = True
        cfg.TickerFlashSixes = True
        cfg.TickerFlashOUT = True
        cfg.TickerFlashNoBall = True
        cfg.TickerFlashWide = True
        cfg.UserProfileName = ""
        cfg.UserProfileEmail = ""

        Dim names As String() = Fields.Select(Function(f) f.Name).ToArray
        DBase.ExecuteQuery("CREATE TABLE appconfig (" & String.Join(", ", names) & ")")
        Dim sql As String = "INSERT INTO appconfig (" & String.Join(", ", names) & ") VALUES (" & String.Join(", ", names.Select(Function(n, i) "@p" & i)) & ")"
        If Not DBase.ExecuteQuery(sql, Values(cfg)) Then
            Throw New Exception("Failed to create settings.")
        End If
        Return cfg
    End Function

    ''' <summary>
    ''' Stores every field of cfg in the settings row.
    ''' </summary>
    Public Shared Sub Save(ByVal cfg As Config)
        Dim sets As String = String.Join(", ", Fields.Select(Function(f, i) f.Name & " = @p" & i))
        DBase.ExecuteQuery("UPDATE appconfig SET " & sets, Values(cfg))
    End Sub

    Private Shared Function Fields() As FieldInfo()
        Return GetType(Config).GetFields()
    End Function

    Private Shared Function Values(ByVal cfg As Config) As Object()
        Return Fields.Select(Function(f) f.GetValue(cfg)).ToArray
    End Function

    ''' <summary>
    ''' The database file that DBDec.dbConnString names.
    ''' </summary>
    Private Shared Function DBPath() As String
        Dim builder As New Common.DbConnectionStringBuilder()
        builder.ConnectionString = DBDec.dbConnString
        Return builder("Data Source").ToString
    End Function

End Class
