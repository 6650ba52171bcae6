Namespace Global.Zalsalor

    ''' <summary>
    ''' Values shared by every Zalsalor library.
    ''' </summary>
    Public Class Dec
        ''' <summary>
        ''' The User-Agent sent with every web request to the site.
        ''' </summary>
        Public Shared commUserAgent As String = "LiveCricket"
    End Class

End Namespace
