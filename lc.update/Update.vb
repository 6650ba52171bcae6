Imports System.Net
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Downloads an update package named on the command line, extracts it into the folder the program
''' runs from, and restarts the main application. Main first ends any running processes of the main
''' application. It then reads the url, mainexe and execute arguments and creates a temporary folder
''' under the user's application data. Next it calls GetHeader for the package size, DownloadUpdate
''' to stream the package into that folder, and unzip, which places every entry through EntryPath.
''' Any exception on this path lands in Main's single catch, which only shows a message box and
''' starts nothing.
''' </summary>
Module Update

    ''' <summary>
    ''' Per-user cache root under the application data folder, ending in a backslash so subfolder
    ''' names can be appended directly; it is set at the start of Main.
    ''' </summary>
    Dim cacheDir As String
    Dim _bkWorkerProcess As BackgroundWorker
    Dim _bkCancel As Boolean = False
    ''' <summary>
    ''' Filled from the url argument in Main and then used for both the HEAD request and the
    ''' download.
    ''' </summary>
    Dim url As String = ""

    Sub Main()
        Try
            cacheDir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\LiveCricket\"
            ' Makes Ctrl+C arrive as ordinary input instead of interrupting the process partway
            ' through downloading or extracting.
            Console.TreatControlCAsInput = True
            Console.Title = "LiveCricket update progress : 0%"

            Dim args() As String = Environment.GetCommandLineArgs()
            ' args(0) is the program's own path, so a length of 1 or less means no arguments were
            ' given, and the updater does nothing.
            If args.Length <= 1 Then Exit Sub

            Dim liveClients = Process.GetProcessesByName("LiveCricket")
            For Each liveClient As Process In liveClients
                'killing every livecricket application, and waiting till its files are free.
                liveClient.Kill()
                ' Waiting for each killed process to exit keeps the files in the install folder
                ' from still being held open when unzip overwrites them.
                liveClient.WaitForExit()
            Next

            Dim mainExe As String = My.Application.Info.DirectoryPath + "\LiveCricket.exe"
            Dim installPath As String = My.Application.Info.DirectoryPath + "\"
            Dim updateFile As String = ""

            Dim executeList As New List(Of String)

            For Each arg As String In args
                If arg.ToLower.StartsWith("url") Then
                    ' Remove(0, 4) drops the three-letter prefix plus one separator character; for
                    ' an argument like "url=a/b/pkg.zip", url becomes "a/b/pkg.zip" and updateFile
                    ' becomes cacheDir + "tmp.update\pkg.zip".
                    url = arg.Remove(0, 4).Trim
                    Dim tmp() As String = Split(url, "/")
                    updateFile = cacheDir + "tmp.update\" + tmp(tmp.Length - 1)
                End If
                If arg.ToLower.StartsWith("mainexe") Then
                    ' "mainexe" is seven characters, so Remove(0, 8) also drops the separator
                    ' after it, and the rest is taken relative to the install folder.
                    mainExe = installPath + arg.Remove(0, 8).Trim
                End If

                If arg.ToLower.StartsWith("execute") Then
                    ' Each execute argument adds one program, resolved against the install folder,
                    ' and these run after extraction in the order given.
                    executeList.Add(installPath + arg.Remove(0, 8).Trim)
                End If

            Next

            If Not My.Computer.FileSystem.DirectoryExists(cacheDir + "tmp.update") Then My.Computer.FileSystem.CreateDirectory(cacheDir + "tmp.update")
            ' Deleting any leftover copy is required because the FileStream below uses
            ' FileMode.CreateNew, which throws if the file already exists.
            If My.Computer.FileSystem.FileExists(updateFile) Then My.Computer.FileSystem.DeleteFile(updateFile)

            Dim headers As System.Net.WebHeaderCollection = GetHeader(url)
            Using fs As New FileStream(updateFile, FileMode.CreateNew)
                ' If the HEAD response has no content-length header, CInt of the missing value
                ' gives 0, and DownloadUpdate then falls back to the length reported by the GET
                ' response.
                DownloadUpdate(url, CInt(headers.Item("content-length")), fs)
            End Using

            ' Overwrite is True, so existing installed files are replaced rather than causing an
            ' error.
            unzip(updateFile, installPath, True)

            If My.Computer.FileSystem.DirectoryExists(cacheDir + "tmp.update") Then My.Computer.FileSystem.DeleteDirectory(cacheDir + "tmp.update", FileIO.DeleteDirectoryOption.DeleteAllContents)

            If executeList.Count > 0 Then
                For Each executeFile As String In executeList
                    Process.Start(executeFile)
                Next
            End If

            'starting livecricket application after updates has been applied
            Dim mainApp As New Process
            mainApp.StartInfo.FileName = mainExe
            mainApp.StartInfo.Arguments = "CallUpdate:1"
            mainApp.Start()

        Catch ex As Exception
            ' Every failure in the steps above, including an archive entry rejected by EntryPath,
            ' ends here, and the main application is not restarted.
            MessageBox.Show("Please restart the application.", "LiveCricket", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the archive sequentially with SharpZipLib, creating folders for directory entries and
    ''' copying each file entry's bytes to its resolved path.
    ''' </summary>
    Private Sub unzip(ByVal filename As String, ByVal targetdir As String, ByVal overwrite As Boolean, _
      Optional ByVal password As String = "")
        Dim zipInput As ZipInputStream
        Dim item As ZipEntry
        zipInput = New ZipInputStream(File.OpenRead(filename))
        Try
            zipInput.Password = password
            item = zipInput.GetNextEntry

            Do While Not (item Is Nothing)
                ' An entry name ending in "/" is a directory entry and is handled by the Else
                ' branch.
                If item.Name.LastIndexOf("/") <> item.Name.Length - 1 Then

                    Dim entryFile As String = EntryPath(targetdir, item.Name)

                    ' Parent folders are created only for names containing a slash past the first
                    ' character; top-level files go straight into targetdir.
                    If item.Name.IndexOf("/") > 0 AndAlso Not Directory.Exists(Path.GetDirectoryName(entryFile)) Then
                        Directory.CreateDirectory(Path.GetDirectoryName(entryFile))
                    End If

                    ' New Byte(2048) allocates 2049 bytes, and each Read asks for that full
                    ' length.
                    Dim readBuffer As Byte() = New Byte(2048) {}
                    Dim count As Integer = -1

                    Dim zipstream As FileStream
                    If overwrite Then

                        ' The archive's own lc.update.exe is written as lc.update_new.exe at the
                        ' top of targetdir, so the file with the updater's name is never opened
                        ' for writing.
                        If item.Name = "lc.update.exe" Then
                            zipstream = New FileStream(Path.Combine(targetdir, "lc.update_new.exe"), FileMode.Create)
                        Else
                            zipstream = New FileStream(entryFile, FileMode.Create)
                        End If

                    Else

                        ' Without overwrite, CreateNew throws for any file that already exists,
                        ' aborting the whole extraction.
                        If item.Name = "lc.update.exe" Then
                            zipstream = New FileStream(Path.Combine(targetdir, "lc.update_new.exe"), FileMode.CreateNew)
                        Else
                            zipstream = New FileStream(entryFile, FileMode.CreateNew)
                        End If

                    End If

                    Try
                        Do
                            count = zipInput.Read(readBuffer, 0, readBuffer.Length)
                            If count > 0 Then
                                zipstream.Write(readBuffer, 0, count)
                            Else : Exit Do
                            End If
                        Loop

                        zipstream.Flush()
                    Finally
                        zipstream.Close()
                    End Try
                    item = zipInput.GetNextEntry
                Else
                    Directory.CreateDirectory(EntryPath(targetdir, item.Name))
                    item = zipInput.GetNextEntry
                End If

            Loop
        Finally
            zipInput.Close()
        End Try
        zipInput = Nothing
    End Sub

    ''' <summary>
    ''' Resolves an archive entry name under targetdir and refuses any name whose resolved path
    ''' falls outside it.
    ''' </summary>
    Private Function EntryPath(ByVal targetdir As String, ByVal name As String) As String
        Dim baseDir As String = Path.GetFullPath(If(String.IsNullOrEmpty(targetdir), ".", targetdir))
        ' The trailing separator stops a sibling folder such as "C:\app2" from passing the prefix
        ' check for "C:\app".
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then baseDir += Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(Path.Combine(baseDir, name.Replace("/", "\")))
        ' Example: base "C:\app\" with "sub/a.dll" gives "C:\app\sub\a.dll" and is accepted, while
        ' "../x.dll" resolves to "C:\x.dll" and throws.
        If Not fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Invalid archive entry: " & name)
        End If
        Return fullPath
    End Function

    ''' <summary>
    ''' Streams the response body into fs in 1000-byte reads, updating the console title with a
    ''' percentage and printing a dot per read.
    ''' </summary>
    Private Sub DownloadUpdate(ByVal updateURL As String, ByVal maxProgress As Integer, ByVal fs As FileStream)
        Dim updateRequest As HttpWebRequest = WebRequest.Create(updateURL)
        updateRequest.KeepAlive = False
        Using updateResponse As HttpWebResponse = updateRequest.GetResponse()

            Dim isIndeterminateProgress As Boolean = False
            Dim bytes(999) As Byte  ' buffer
            Dim downloaded As Integer

            Console.Write("downloading.")

            Dim strmdl As Stream
            Dim state As New dnState
            Dim state_downloaded As Integer

            Try
                strmdl = updateRequest.GetResponse().GetResponseStream

                ' The size from the header wins; only when it is 0 or less is the GET response
                ' length used, and if that is also unknown, progress becomes indeterminate with
                ' size -1.
                If maxProgress <= 0 Then

                    If updateResponse.ContentLength <= 0 Then
                        isIndeterminateProgress = True
                        maxProgress = -1
                        state.size = maxProgress
                    Else
                        maxProgress = updateResponse.ContentLength
                        state.size = maxProgress
                    End If

                Else
                    state.size = maxProgress
                End If


                Do
                    ' The loop ends on the first read that returns 0; that final zero-length write
                    ' adds nothing to the file.
                    downloaded = strmdl.Read(bytes, 0, 1000)  ' read the buffer

                    ' write to the file
                    fs.Write(bytes, 0, downloaded)

                    ' updating progress bar

                    If isIndeterminateProgress Then

                        ' In indeterminate mode, state_downloaded only cycles from 0 to 100 in
                        ' steps of 5, and the title is left unchanged.
                        If state_downloaded >= 100 Then
                            state_downloaded = 0
                            state.downloaded += downloaded
                        Else
                            state_downloaded += 5
                            state.downloaded += downloaded
                        End If

                    Else

                        ' Bytes past the declared size are not counted; for example, with size
                        ' 2500 and three 1000-byte reads, the count goes 1000, 2000, then stays at
                        ' 2000, so the title shows 80%.
                        If (state_downloaded + downloaded) <= maxProgress Then
                            state_downloaded += downloaded
                        Else
                            maxProgress = maxProgress
                        End If
                        state.downloaded = state_downloaded

                    End If
                    ' Math.Min caps the figure at 100, and skipping indeterminate mode avoids
                    ' dividing by the size of -1.
                    If Not isIndeterminateProgress Then Console.Title = "LiveCricket update progress : " & CInt(Math.Min(100, ((state.downloaded / state.size) * 100))) & "%"
                    Console.Write(".")

                Loop While downloaded <> 0

                strmdl.Close()

            Catch ex As Exception
                Throw ex
            Finally
                strmdl = Nothing
                updateRequest.Abort()
                updateRequest = Nothing
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Sends a HEAD request so the package size can be known before the download starts.
    ''' </summary>
    Private Function GetHeader(ByVal url As String) As System.Net.WebHeaderCollection
        Dim request As HttpWebRequest = Nothing

        Try
            request = TryCast(WebRequest.Create(url), HttpWebRequest)
            request.KeepAlive = False
            request.Method = "HEAD"

            Using response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)

                Using reader As New StreamReader(response.GetResponseStream())
                End Using

                Return response.Headers
            End Using
        Catch we As WebException

            ' A DNS failure is reported with the URL, and a 404 is recognised only by the exact
            ' English message text; every other web error becomes a WebException with no details.
            If we.Status = WebExceptionStatus.NameResolutionFailure Then
                Throw New WebException("Unable to connect URL : '" & url & "'")
            ElseIf we.Message = "The remote server returned an error: (404) Not Found." Then
                Throw New WebException("Invalid Feed URL: (404) Not Found")
            Else
                Throw New WebException()
            End If
        Finally
            If request IsNot Nothing Then request.Abort()
            request = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Progress record for DownloadUpdate, where size -1 marks an unknown total.
    ''' </summary>
    Private Structure dnState
        Dim downloaded As Integer
        Dim size As Integer
    End Structure

End Module
