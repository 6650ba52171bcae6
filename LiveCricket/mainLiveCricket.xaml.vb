Imports System
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Xml
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Threading
Imports System.Timers
Imports System.Windows.Threading
Imports System.Windows.Markup
Imports System.Xml.XPath
Imports Zalsalor

Partial Public Class mainLiveCricket
    Inherits Window
    ''' <summary>
    ''' Folder under the user's roaming application data where LiveCricket keeps its files; it is
    ''' set in the Loaded handler before SetupAppConfig runs, because SetupAppConfig creates this
    ''' folder.
    ''' </summary>
    Dim cacheDir As String
    ''' <summary>
    ''' CheckUpdate sets this to True as its first step and the LiveMatchesError handler sets it
    ''' back to False; ReconnectCountdown reads it to decide whether to ask for the match list
    ''' again.
    ''' </summary>
    Dim boolInternetConn As Boolean = False
    ''' <summary>
    ''' One-second timer behind the reconnect countdown; it is created anew in the LiveMatchesError
    ''' handler, and WithEvents ties its Elapsed event to tmrReconnect_Elapsed.
    ''' </summary>
    Dim WithEvents tmrReconnect As Timers.Timer
    ''' <summary>
    ''' Seconds left in the current countdown; it is reset to 20 on each connection error and
    ''' counted down once per tick.
    ''' </summary>
    Dim reconectGap As Byte = 20
    ''' <summary>
    ''' Reconnect attempts left for the whole session; nothing resets it, so the fifth countdown
    ''' that runs out shuts the application down.
    ''' </summary>
    Dim reconectCount As Byte = 5
    ''' <summary>
    ''' Holds the single "Matches" table that lstMatches shows through its DefaultView; the columns
    ''' are added in the Loaded handler.
    ''' </summary>
    Dim ds As New DataSet("MatchSource")
    ''' <summary>
    ''' WithEvents links LiveMatchesUpdate and LiveMatchesError to this object; when a new instance
    ''' is assigned, the handlers move to that instance.
    ''' </summary>
    Private WithEvents matches As Scorecard.Cricket.Matches
    Dim firstTimeLoading As Boolean = True
    ''' <summary>
    ''' The "please wait" window, created with the form; it is shown at the start of the Loaded
    ''' handler and then closed and set to Nothing, so it is only used once.
    ''' </summary>
    Private dialogLoading As New dialogLoading

    ''' <summary>
    ''' Win32 FindWindow returns the handle of a top-level window that matches a class name and/or a
    ''' window title, or zero when none matches.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True, CharSet:=CharSet.Auto)> _
         Private Shared Function FindWindow(ByVal lpClassName As String, ByVal lpWindowName As String) As IntPtr
    End Function

    ''' <summary>
    ''' Win32 SetParent moves a window under a new parent window and returns the handle of the old
    ''' parent.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As System.IntPtr
    End Function

    ''' <summary>
    ''' Progress counters kept by DownloadUpdateXML: bytes or pulse steps done, and the expected
    ''' total, which is -1 when the total is not known.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure dnState
        Public downloaded As Integer
        Public size As Integer
    End Structure

    ''' <summary>
    ''' Loads the saved settings into AppCFG, falling back to new settings when Load returns Nothing
    ''' or throws; if creating new settings also throws, the user sees an error and the handler
    ''' stops with AppCFG not set.
    ''' </summary>
    Private Sub mainLiveCricket_Initialized(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Initialized
        AppCFG = New AppConfig.Config

        Try
            AppCFG = AppConfig.Load
            If AppCFG Is Nothing Then
                AppCFG = AppConfig.CreateSettings
            End If
        Catch ex As Exception
            Try
                AppCFG = AppConfig.CreateSettings
            Catch inner_ex As Exception
                guiMessageBox.Show(Me, "Failed to create database/settings!", "Please check your Window's user permissions or contact the software vendor.", "LiveCricket", MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, MessageBoxResult.OK)
                Exit Sub
            End Try
        End Try
    End Sub

    Private Sub mainLiveCricket_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Checking OldValue means only a change from hidden to visible calls LoadingScore, not the
        ' change back to hidden.
        If e.OldValue = False And e.NewValue = True Then
            LoadingScore(False, Nothing)
        End If
    End Sub


    Private Sub mainLiveCricket_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' The first element is the program's own path, so the length check below is always
            ' true when the program is started normally.
            Dim appParams As String() = Environment.GetCommandLineArgs()

            'Processing the parameters here.
            Dim boolBleedingUpdate As Boolean = False
            Dim boolForceUpdate As Boolean = False
            If appParams.Length > 0 Then
                For Each param As String In appParams
                    ' Switches are matched without regard to case and by prefix, so
                    ' "UpdateType:Private" and "force:1x" both count; the bleeding flag lets
                    ' CheckUpdate follow private update entries.
                    If param.ToLower.StartsWith("updatetype:private") Then
                        boolBleedingUpdate = True
                    End If
                    If param.ToLower.StartsWith("force:1") Then
                        boolForceUpdate = True
                    End If
                Next
            End If

            ' Start time and loading dialog are set up before any slow work so the user sees the
            ' dialog while the cache folder, settings and match list are prepared.
            AppConfig.AppStartupTime = Now
            dialogLoading.loadingText = "Hang On" & vbCrLf & "I'm loading Match details..."
            dialogLoading.Owner = Me
            dialogLoading.Show()


            RemoveOldErrorLog()

            ' cacheDir must be set before SetupAppConfig, which creates this folder when it does
            ' not exist.
            cacheDir = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\LiveCricket\"
            Me.Title = "LiveCricket"
            tblTitle2.Text = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor

            SetupAppConfig()

            'Load Live-Matches' controls.
            ds.Tables.Add("Matches")
            ' Column order matters: LiveMatchesUpdate adds rows by position as date, month, title,
            ' details, commentary URL and scorecard URL.
            ds.Tables(0).Columns.Add("date", Type.GetType("System.String"))
            ds.Tables(0).Columns.Add("month", Type.GetType("System.String"))
            ds.Tables(0).Columns.Add("matchTitle", Type.GetType("System.String"))
            ds.Tables(0).Columns.Add("matchDetails", Type.GetType("System.String"))
            ds.Tables(0).Columns.Add("matchComm", Type.GetType("System.String"))
            ds.Tables(0).Columns.Add("matchScorecardURL", Type.GetType("System.String"))
            Me.lstMatches.ItemsSource = ds.Tables(0).DefaultView

            ' The guard makes the update check, the Vista fix and the first match request run only
            ' once, even if Loaded is raised again.
            If firstTimeLoading Then


                firstTimeLoading = False

                'Check for Update here
                If DBDec.pubMain_Mode = DBDec.SoftwareMode.ONLINE Then
                    CheckUpdate(boolBleedingUpdate, boolForceUpdate)
                End If
                ' Unlike the switches above, this one is compared exactly, with case.
                For Each param As String In appParams
                    If param = "/installvistafix" Then
                        CheckVista()
                    End If
                Next
                ' A vistafix.txt marker in the app data folder also triggers the fix; CheckVista
                ' deletes the marker, so this happens once.
                If My.Computer.FileSystem.FileExists(environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\LiveCricket\vistafix.txt") Then
                    CheckVista()
                End If

                ' These loading and status controls are stored in the pubMain_ members before the
                ' Matches object is created and asked for matches.
                pubMain_tlbLoading = tblLoading
                pubMain_grdLoading = grdLoading
                pubMain_grdMidContents = grdMidContents
                pubMain_grdStatusBar = grdStatusBar
                matches = New Scorecard.Cricket.Matches
                ' Offline mode reads matches from the configured offline address and marks the
                ' title; online mode asks for "matches.html".
                If DBDec.pubMain_Mode = DBDec.SoftwareMode.OFFLINE Then
                    Me.Title = Me.Title & "  (OFFLINE Mode)  "
                    matches.GetOnGoingMatches(True, DBDec.pubMain_OfflineMatchURL)
                Else
                    matches.GetOnGoingMatches(False, "matches.html")
                End If
            End If
            ' Nothing is assigned afterwards, so the catch block below must test for Nothing
            ' before it closes the dialog.
            dialogLoading.Close()
            dialogLoading = Nothing

            ' The tray icon is shown only after loading has finished without an exception.
            If My.Application.notifyIconComponent Is Nothing = False Then
                My.Application.notifyIconComponent.SystemTrayIcon.Visible = True
            End If
        Catch ex As Exception
            ' Any failure during loading is written to the debug output and shown to the user; the
            ' window stays open.
            System.Diagnostics.Debug.Print(ex.ToString)
            If dialogLoading IsNot Nothing Then dialogLoading.Close()
            guiMessageBox.Show(Me, "Failed to load LiveCricket!", ex.Message, "LiveCricket", MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, MessageBoxResult.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Installs the bundled Windows performance update package and clears the one-shot marker file;
    ''' any error ends the method without a message.
    ''' </summary>
    Private Sub CheckVista()

        Try
            ' Major version 6 or higher covers Windows Vista and later; on older systems only the
            ' marker file is removed.
            If System.Environment.OSVersion.Version.Major >= 6 Then
                If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\vistafix-x86.msu") Then
                    guiMessageBox.Show("Microsoft Vista Performance Update", "Please click OK to install this required Microsoft Vista performance update. It is an 'update fix' to automatically increase the performance of this application on Windows Vista." & vbCrLf & vbCrLf & "If the installer says 'The update does not apply to your system' then it means your system is already updated.", "LiveCricket", MessageBoxButton.OK, MessageBoxImage.Information)
                    ' Process.Start on an .msu file hands it to the shell, which opens the Windows
                    ' update installer for it.
                    System.Diagnostics.Process.Start(My.Application.Info.DirectoryPath & "\vistafix-x86.msu")
                End If
            End If

            ' Deleting the marker keeps the next start from running the fix again.
            If My.Computer.FileSystem.FileExists(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\LiveCricket\vistafix.txt") Then
                My.Computer.FileSystem.DeleteFile(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\LiveCricket\vistafix.txt")
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub mainLiveCricket_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the window; Unloaded then disposes the tray icon and shuts the application
        ' down.
        If e.Key = Key.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub lstMatches_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles lstMatches.KeyDown
        ' Passing True skips the mouse-over test in ShowScoreTicker, because a keyboard user's
        ' pointer can be anywhere.
        If e.Key = Key.Enter Then
            ShowScoreTicker(True)
        End If
    End Sub

    Private Sub lstMatches_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles lstMatches.MouseDoubleClick
        ' Without an argument ShowScoreTicker opens the ticker only when the pointer is over the
        ' selected row, so a double-click on blank space or the scrollbar does nothing.
        ShowScoreTicker()
    End Sub

    ''' <summary>
    ''' Starts a fresh 20-second countdown and a new one-second timer; ReconnectCountdown then tries
    ''' again when the countdown ends.
    ''' </summary>
    Private Sub matches_LiveMatchesError(ByVal strError As String) Handles matches.LiveMatchesError
        reconectGap = 20

        Me.tmrReconnect = New Timers.Timer
        Me.tmrReconnect.Interval = 1000 'ms
        Me.tmrReconnect.Start()
        LoadingScore(True, Nothing)
        ' The text matches the starting value of reconectGap; ReconnectCountdown rewrites it on
        ' each tick.
        tblLoading.Text = "Unable to connect server." & vbCrLf & "reconnecting in....20 secs"
        boolInternetConn = False
    End Sub

    ''' <summary>
    ''' Adds one list row for each match header; rows are added to the existing table without
    ''' clearing it first.
    ''' </summary>
    Private Sub matches_LiveMatchesUpdate(ByVal liveMatches As System.Collections.Generic.List(Of DBDec.LiveMatchHeader)) Handles matches.LiveMatchesUpdate
        For count As Integer = 0 To liveMatches.Count - 1
            Dim dateRange As String
            ' A one-day match shows a single day, for example "12"; a match from the 12th to the
            ' 16th shows "12-16". Only day numbers are used, so a match that crosses a month end
            ' reads like "30-2", with the month taken from the start date.
            If liveMatches(count).startDate = liveMatches(count).endDate Then
                dateRange = liveMatches(count).startDate.Day
            Else
                dateRange = liveMatches(count).startDate.Day & "-" & liveMatches(count).endDate.Day
            End If
            Dim month As String = Int2Month(liveMatches(count).startDate.Month)
            Dim title As String = liveMatches(count).team1 & " v/s " & liveMatches(count).team2
            Dim details As String = "(" & liveMatches(count).seriesName & ")"
            Dim commURL As String = liveMatches(count).commentaryUrl
            Dim scorecardURL As String = liveMatches(count).scorecardUrl
            ds.Tables(0).Rows.Add(dateRange, month, title, details, commURL, scorecardURL)
        Next
        ' Selecting the first row lets Enter open a ticker at once without a click.
        If liveMatches.Count > 0 Then
            lstMatches.SelectedIndex = 0
        End If
    End Sub

    Private WithEvents dialogScoreTicker As mainScore
    ''' <summary>
    ''' Opens a score ticker window for the selected match, unless the commentary URL marks the
    ''' match as not yet started.
    ''' </summary>
    Private Sub ShowScoreTicker(Optional ByVal byKeyboard As Boolean = False)
        If lstMatches.SelectedItem IsNot Nothing Then
            Dim dvrowMatch As DataRowView = lstMatches.SelectedItem
            tblLoading.Text = "Please wait while loading..."
            ' A commentary URL that contains this marker text is treated as a match that has not
            ' begun, and only a notice is shown.
            If dvrowMatch("matchComm").ToString.Contains("gen_prestart_dtscrd") Then
                guiMessageBox.Show(Me, dvrowMatch("matchTitle"), "The Match " & dvrowMatch("matchTitle") & " has not started yet. Please wait for sometime and try back again.", "LiveCricket", MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation, MessageBoxResult.OK)
            Else
                ' The row's container is fetched so the code can check that a mouse double-click
                ' really landed on the selected row.
                Dim itm As ListBoxItem = CType(lstMatches.ItemContainerGenerator.ContainerFromItem(lstMatches.SelectedItem), ListBoxItem)
                If byKeyboard OrElse itm.IsMouseOver Then
                    dialogScoreTicker = New mainScore
                    ' The scorecard URL is set before Show so the ticker has it when it opens;
                    ' LoadingScore is then given the new ticker.
                    dialogScoreTicker.scorecardURL = dvrowMatch("matchScorecardURL").ToString
                    dialogScoreTicker.Show()
                    LoadingScore(True, dialogScoreTicker)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Maps 1 to 12 onto English month names; any other number matches no case, so the function
    ''' returns Nothing.
    ''' </summary>
    Private Function Int2Month(ByVal num As Int16) As String
        Select Case num
            Case 1
                Return "January"
            Case 2
                Return "February"
            Case 3
                Return "March"
            Case 4
                Return "April"
            Case 5
                Return "May"
            Case 6
                Return "June"
            Case 7
                Return "July"
            Case 8
                Return "August"
            Case 9
                Return "September"
            Case 10
                Return "October"
            Case 11
                Return "November"
            Case 12
                Return "December"
        End Select
    End Function

    ''' <summary>
    ''' Tries each comma-separated address in turn and returns the child nodes of the first XML
    ''' document that downloads and parses; a failure on one address is swallowed and the next is
    ''' tried, and if none works the function ends without a value and returns Nothing.
    ''' </summary>
    Private Function FetchUpdate(ByVal uri As String) As XmlNodeList
        Try
            Dim uris As String() = uri.Split(",")
            For x As Integer = 0 To uris.Length
                Try
                    Dim mstream As MemoryStream
                    ' The response header is fetched first so its content-length can be passed as
                    ' the expected size; a missing header gives CInt of Nothing, which is 0, and
                    ' DownloadUpdateXML then uses the response's own length.
                    Dim resHeader As WebHeaderCollection = Intrn.InternGeneral.GetHeader(uris(x))
                    For Each key As String In resHeader.AllKeys
                    Next
                    mstream = DownloadUpdateXML(uris(x), CInt(resHeader("content-length")))
                    mstream.Flush()
                    ' The stream is rewound because writing left its position at the end, and
                    ' XmlDocument.Load reads from the current position.
                    mstream.Seek(0, SeekOrigin.Begin)
                    Dim readxml As New XmlDocument
                    ' With no resolver, loading the document does not fetch external DTDs or
                    ' entities.
                    readxml.XmlResolver = Nothing
                    readxml.Load(mstream)
                    mstream.Close()
                    mstream.Dispose()
                    mstream = Nothing
                    Return readxml.ChildNodes
                Catch ex As Exception

                End Try

            Next

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Two-step update check: the index XML names a public update feed and, possibly, a feed for
    ''' this exact version; the chosen feed gives the new version, download address and change log;
    ''' the user is then asked to update, and either the updater is started or the application shuts
    ''' down.
    ''' </summary>
    Private Sub CheckUpdate(Optional ByVal IsBleeding As Boolean = False, Optional ByVal IsForce As Boolean = False)
        Try
            boolInternetConn = True
            Dim ApplicationVersion As Version = My.Application.Info.Version
            Dim UpdateDownloadURL As String
            Dim ChangeLog As String = ""
            Dim readxml As XmlNodeList
            ' Nothing means no address gave a readable document, and the check ends quietly.
            readxml = FetchUpdate(DBDec.updateXMLURL)
            If readxml Is Nothing Then
                Exit Sub
            End If
            Dim boolPrivate As Boolean = False
            Dim updatePrivateURL As String = ""
            Dim updatePublicURL As String = ""
            ' Index 1 is the second top-level node of the document, the one that follows an XML
            ' declaration when one is present; its children are the entries read here.
            For Each node As XmlNode In readxml(1)
                If node.Name.ToLower = "gen_update" Then
                    ' The general entry gives the public feed address; if its access attribute is
                    ' private, the entry is used only with the private update switch.
                    If node.Attributes("access").InnerText.ToLower = "private" Then
                        boolPrivate = True
                    End If
                    updatePublicURL = node.InnerText.Trim
                End If
                If node.Name.ToLower = "update" AndAlso node.Attributes("ver").InnerText = My.Application.Info.Version.ToString Then
                    If node.Attributes("access").InnerText.ToLower = "private" Then
                        boolPrivate = True
                    End If
                    updatePrivateURL = node.InnerText.Trim
                End If
            Next
            ' Private entries are ignored unless the program was started with updatetype:private;
            ' either kind of entry can mark the check as private.
            If IsBleeding = False And boolPrivate = True Then
                Exit Sub
            End If

            Dim updateURL As String = ""
            If updatePrivateURL.Trim <> "" Then
                updateURL = updatePrivateURL
            Else
                updateURL = updatePublicURL
            End If
            UpdateDownloadURL = ""
            ChangeLog = ""
            readxml = FetchUpdate(updateURL)
            Dim UpdatedVersion As Version
            For Each node As XmlNode In readxml(1)
                If node.Name.ToLower = "version" Then
                    UpdatedVersion = New Version(node.InnerText.Trim)
                End If
                If node.Name.ToLower = "download" Then
                    UpdateDownloadURL = node.InnerText.Trim
                End If
                If node.Name.ToLower = "changelog" Then
                    ChangeLog = node.InnerText.Trim
                End If
            Next

            ' Each change-log line is trimmed and ends with CRLF, so indentation from the XML does
            ' not show in the update dialog.
            Dim changelogs As String() = Split(ChangeLog, vbCrLf)
            ChangeLog = ""
            For Each clogs As String In changelogs
                ChangeLog = ChangeLog & clogs.Trim & vbCrLf
            Next

            Dim updateProcess As New Process
            Dim updateParam As String = ""
            ' The updater gets one argument string, for example "URL:<address> MainExe:<assembly
            ' name>.exe", with the fallback address from DBDec used when the feed gives no
            ' download element.
            If UpdateDownloadURL <> "" Then
                updateParam = "URL:" & UpdateDownloadURL
            Else
                updateParam = "URL:" & DBDec.updateZipParam
            End If

            updateParam = updateParam & " MainExe:" & My.Application.Info.AssemblyName & ".exe"

            Dim updateWindow As New dialogPreUpdate
            updateWindow.strChangeLog = ChangeLog
            updateWindow.strUpdatedVersion = UpdatedVersion.ToString

            ' A forced update asks the user whatever the version numbers are; declining closes the
            ' application instead of carrying on.
            If IsForce = True Then
                If updateWindow.ShowDialog = False Then
                    Me.Hide()
                    Application.Current.Shutdown()
                    Exit Sub
                Else
                    ' The tray icon is hidden and disposed before the updater starts so it does
                    ' not stay in the tray after shutdown.
                    If My.Application.notifyIconComponent Is Nothing = False Then
                        My.Application.notifyIconComponent.SystemTrayIcon.Visible = False
                        My.Application.notifyIconComponent.Dispose()
                    End If
                    updateProcess.StartInfo.FileName = My.Application.Info.DirectoryPath & "\lc.update.exe"
                    updateProcess.StartInfo.Arguments = updateParam
                    updateProcess.Start()
                    Application.Current.Shutdown()
                    Exit Sub
                End If
            End If

            If UpdatedVersion.Major > ApplicationVersion.Major OrElse UpdatedVersion.Major = ApplicationVersion.Major AndAlso UpdatedVersion.Minor > ApplicationVersion.Minor Then
                ' In every branch, declining the update dialog hides the window and shuts the
                ' application down.
                If updateWindow.ShowDialog = False Then
                    Me.Hide()
                    Application.Current.Shutdown()
                    Exit Sub
                Else
                    If My.Application.notifyIconComponent Is Nothing = False Then
                        My.Application.notifyIconComponent.SystemTrayIcon.Visible = False
                        My.Application.notifyIconComponent.Dispose()
                    End If
                    updateProcess.StartInfo.FileName = My.Application.Info.DirectoryPath & "\lc.update.exe"
                    updateProcess.StartInfo.Arguments = updateParam
                    updateProcess.Start()
                    Application.Current.Shutdown()
                End If
            ElseIf UpdatedVersion.Major = ApplicationVersion.Major And UpdatedVersion.Minor = ApplicationVersion.Minor Then
                If UpdatedVersion.Build > ApplicationVersion.Build Then
                    If updateWindow.ShowDialog = False Then
                        Me.Hide()
                        Application.Current.Shutdown()
                        Exit Sub
                    Else
                        If My.Application.notifyIconComponent Is Nothing = False Then
                            My.Application.notifyIconComponent.SystemTrayIcon.Visible = False
                            My.Application.notifyIconComponent.Dispose()
                        End If
                        updateProcess.StartInfo.FileName = My.Application.Info.DirectoryPath & "\lc.update.exe"
                        updateProcess.StartInfo.Arguments = updateParam
                        updateProcess.Start()
                        Application.Current.Shutdown()
                    End If
                ElseIf UpdatedVersion.Build = ApplicationVersion.Build Then
                    If UpdatedVersion.Revision > ApplicationVersion.Revision Then
                        If updateWindow.ShowDialog = False Then
                            Me.Hide()
                            Application.Current.Shutdown()
                            Exit Sub
                        Else
                            If My.Application.notifyIconComponent Is Nothing = False Then
                                My.Application.notifyIconComponent.SystemTrayIcon.Visible = False
                                My.Application.notifyIconComponent.Dispose()
                            End If

                            updateProcess.StartInfo.FileName = My.Application.Info.DirectoryPath & "\lc.update.exe"
                            updateProcess.StartInfo.Arguments = updateParam
                            updateProcess.Start()
                            Application.Current.Shutdown()
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reads the response body into a memory stream in 1000-byte chunks until a read returns 0,
    ''' keeping progress counters in a dnState as it goes; errors are thrown again to the caller.
    ''' </summary>
    Private Function DownloadUpdateXML(ByVal url As String, ByVal maxProgress As Integer) As MemoryStream
        Dim mstream As New MemoryStream

        Dim req As HttpWebRequest
        req = HttpWebRequest.Create(url)
        req.UserAgent = Dec.commUserAgent
        req.KeepAlive = False
        Using response As HttpWebResponse = req.GetResponse
            Dim downloaded As Integer
            Dim boolWaiting As Boolean = False
            ' Upper bound 999 gives 1000 elements, matching the count passed to Read.
            Dim buff(999) As Byte
            Dim state As dnState
            Dim state_downloaded As Integer

            Dim strm As Stream
            Try
                strm = req.GetResponse.GetResponseStream

                ' When the caller gives no size, the response's ContentLength is used; if that is
                ' also unknown, the download switches to a pulsing counter with a size of -1.
                If maxProgress <= 0 Then
                    If response.ContentLength <= 0 Then
                        boolWaiting = True
                        maxProgress = -1
                        state.size = maxProgress
                    Else
                        maxProgress = response.ContentLength
                        state.size = maxProgress
                    End If

                Else
                    state.size = maxProgress
                End If

                Do
                    downloaded = strm.Read(buff, 0, 1000)
                    mstream.Write(buff, 0, downloaded)

                    ' For an unknown size the counter goes up 5 per chunk and returns to 0 after
                    ' reaching 100, so it is 100 after 20 chunks and 0 on the 21st, while
                    ' state.downloaded keeps the real byte total.
                    If boolWaiting = True Then
                        If state_downloaded >= 100 Then
                            state_downloaded = 0
                            state.downloaded += downloaded
                        Else
                            state_downloaded += 5
                            state.downloaded += downloaded
                        End If
                    Else
                        ' For a known size the counter stops at the last total that did not pass
                        ' the limit: with 2500 expected and three 1000-byte reads it goes 1000,
                        ' 2000 and then stays at 2000.
                        If state_downloaded + downloaded <= maxProgress Then
                            state_downloaded += downloaded
                        Else
                            maxProgress = maxProgress
                        End If

                        state.downloaded = state_downloaded
                    End If

                Loop Until downloaded = 0
                strm.Close()

            Catch ex As Exception
                Throw ex
            Finally
                strm = Nothing
                ' Aborting the request in Finally releases its connection whether the read worked
                ' or threw.
                req.Abort()
                req = Nothing
            End Try
        End Using
        ' The returned stream is positioned at its end; FetchUpdate rewinds it before parsing.
        Return mstream
    End Function


    ''' <summary>
    ''' Deletes .log files in the cache's error_log folder and its subfolders that were last
    ''' modified more than 6 whole days ago; errors are ignored so cleanup never blocks startup.
    ''' </summary>
    Private Sub RemoveOldErrorLog()

        Try
            Dim logpath As String = AppConfig.GetCachePath
            logpath = logpath & "error_log"
            If My.Computer.FileSystem.DirectoryExists(logpath) Then
                Dim log_collection As ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(logpath, FileIO.SearchOption.SearchAllSubDirectories, "*.log")
                For Each log As String In log_collection
                    ' DateDiff counts day boundaries: a log from 7 days ago gives 7 and is
                    ' deleted, and one from 6 days ago is kept.
                    If DateDiff(DateInterval.Day, FileDateTime(log), Now) > 6 Then
                        Kill(log)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Prepares the cache folder, installs a newly downloaded copy of the updater, and removes old
    ''' library files when they are found.
    ''' </summary>
    Private Sub SetupAppConfig()
        If My.Computer.FileSystem.DirectoryExists(cacheDir) = False Then
            My.Computer.FileSystem.CreateDirectory(cacheDir)
        End If

        ' A file named lc.update_new.exe takes the place of lc.update.exe; if the delete or rename
        ' fails, the error is ignored and both files stay for the next start.
        If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\lc.update_new.exe") Then
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\lc.update.exe") Then
                Try
                    My.Computer.FileSystem.DeleteFile(My.Application.Info.DirectoryPath & "\lc.update.exe")
                    My.Computer.FileSystem.RenameFile(My.Application.Info.DirectoryPath & "\lc.update_new.exe", "lc.update.exe")
                Catch ex As Exception
                End Try
            Else
                Try
                    My.Computer.FileSystem.RenameFile(My.Application.Info.DirectoryPath & "\lc.update_new.exe", "lc.update.exe")
                Catch ex As Exception
                End Try
            End If
        End If
        ' The presence of intrn.dll is the sign that old files remain; the user is told before it
        ' and ZalsalorControls.dll are deleted.
        If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath + "\intrn.dll") Then
            guiMessageBox.Show("Removing old files.", "The application will now automatically remove unused old application files.", "LiveCricket", MessageBoxButton.OK, System.Windows.MessageBoxImage.Information, MessageBoxResult.OK)
            My.Computer.FileSystem.DeleteFile(My.Application.Info.DirectoryPath + "\intrn.dll")
            If My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath + "\ZalsalorControls.dll") Then
                My.Computer.FileSystem.DeleteFile(My.Application.Info.DirectoryPath + "\ZalsalorControls.dll")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Left-button drag on the custom title area moves the borderless window; DragMove is only
    ''' valid while the left button is down.
    ''' </summary>
    Private Sub StartWindowDragByTitle(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If e.LeftButton = Input.MouseButtonState.Pressed Then
            Me.DragMove()
        End If
    End Sub

    Private Sub ControlBox_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Only the close button is handled; the application shuts down instead of only closing
        ' this window.
        If sender Is btnClose Then
            Application.Current.Shutdown()
        End If
        Exit Sub
    End Sub

    ''' <summary>
    ''' Timers.Timer raises Elapsed on a thread-pool thread, so the countdown is run on the window's
    ''' dispatcher, where the UI text can be changed.
    ''' </summary>
    Private Sub tmrReconnect_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrReconnect.Elapsed
        Me.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, New System.Windows.Forms.MethodInvoker(AddressOf ReconnectCountdown))
    End Sub

    ''' <summary>
    ''' One tick of the reconnect countdown: it updates the text each second and, at zero, stops the
    ''' timer, uses up one attempt, checks for updates, and asks for the match list again.
    ''' </summary>
    Private Sub ReconnectCountdown()
        reconectGap -= 1

        ' At one second left the text already says "connecting..." instead of "1 secs".
        If reconectGap = 1 Then
            tblLoading.Text = "Unable to connect server." & vbCrLf & "connecting..."
        Else
            tblLoading.Text = "Unable to connect server." & vbCrLf & "reconnecting in...." & reconectGap & " secs"
        End If

        If reconectGap = 0 Then
            tmrReconnect.Stop()
            reconectCount -= 1

            ' After the fifth countdown ends, the user is told to check the connection and the
            ' application is shut down.
            If reconectCount = 0 Then
                guiMessageBox.Show(Me, "Enough Reconnecting! Huh!", "It seems there may be a problem with your internet connection. Please check your internet connection and restart the application.", "LiveCricket", MessageBoxButton.OK, System.Windows.MessageBoxImage.Exclamation)
                Application.Current.Shutdown()
            End If

            LoadingScore(False, Nothing)
            CheckUpdate()
            ' CheckUpdate sets boolInternetConn to True as its first step, so this test follows
            ' the result of that call; the new Matches object takes over the WithEvents handlers.
            If boolInternetConn = True Then
                matches = New Scorecard.Cricket.Matches
                matches.GetOnGoingMatches(False, "matches.html")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Closing the main window ends the whole program, and the tray icon is disposed first so it
    ''' does not stay in the tray.
    ''' </summary>
    Private Sub mainLiveCricket_Unloaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        If My.Application.notifyIconComponent Is Nothing = False Then
            My.Application.notifyIconComponent.SystemTrayIcon.Visible = False
            My.Application.notifyIconComponent.Dispose()
        End If
        Application.Current.Shutdown()
    End Sub


    Private WithEvents dialogSettings As dialogSettings
    ''' <summary>
    ''' ShowDialog blocks until the settings window is closed; the field is then cleared, which also
    ''' detaches the Updated handler.
    ''' </summary>
    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        dialogSettings = New dialogSettings
        dialogSettings.Owner = Me
        dialogSettings.ShowDialog()
        dialogSettings.Close()
        dialogSettings = Nothing
    End Sub

    Private Sub dialogSettings_Updated() Handles dialogSettings.Updated

    End Sub

    Private Sub btnSplitContact_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The main part of the split button acts as the Feedback menu item by passing mnuFeedback
        ' as the sender.
        splitContactMenu_Click(mnuFeedback, e)
    End Sub

    Private Sub splitContactMenu_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The sender must be a MenuItem; the choice of tab depends on its Name, and a name
        ' matching no case creates the dialog without showing it.
        Dim selectedMenu As MenuItem = CType(sender, MenuItem)

        Dim dialog As New dialogFeedback
        Select Case selectedMenu.Name
            Case "mnuFeedback"
                dialog.tabFeedback.IsSelected = True
                dialog.Owner = Me
                dialog.ShowDialog()
            Case "mnuReportBUG"
                dialog.tabReportBug.IsSelected = True
                dialog.Owner = Me
                dialog.ShowDialog()
            Case "mnuTAF"
                dialog.tabTellaFriend.IsSelected = True
                dialog.Owner = Me
                dialog.ShowDialog()
        End Select
    End Sub

    ''' <summary>
    ''' Clearing the field when the ticker unloads detaches its WithEvents handler and lets the next
    ''' ShowScoreTicker start with a new window.
    ''' </summary>
    Private Sub scoreTicker_Unloaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles dialogScoreTicker.Unloaded
        If dialogScoreTicker Is Nothing = False Then
            dialogScoreTicker = Nothing
        End If

    End Sub

    Private Sub btnTweet_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Process.Start with a web address hands it to the shell, which opens the default browser
        ' on the share page with preset text.
        Process.Start("http://twitter.com/intent/tweet?text=LiveCricket Ball-by-Ball Desktop Scorecard and ScoreTicker&url=http://scoreticker.example/")
    End Sub

    Private Sub btnFB_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' As with the tweet button, the shell opens the default browser on the share page for the
        ' product site.
        Process.Start("http://www.facebook.com/sharer.php?u=http://scoreticker.example/")
    End Sub

End Class
