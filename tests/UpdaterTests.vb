Imports System.IO.Compression
Imports Xunit

''' <summary>
''' Runs the built lc.update.exe as its own process under Mono, in a folder of its own, against the
''' stand-in site serving zips that the test makes.
''' </summary>
Public Class UpdaterTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own fresh folder tree.
    ''' </summary>
    Private ReadOnly Work As String = IO.Path.Combine(IO.Path.GetTempPath(), "lc-update-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Install As String = IO.Path.Combine(Work, "install")
    Private ReadOnly Served As String = IO.Path.Combine(Work, "served")

    Public Sub New()
        ' Reuses the last folder name of the test output. For example, ".../bin/Debug/" gives
        ' "Debug", so the updater is taken from lc.update/bin/Debug.
        Dim built As String = IO.Path.Combine(SiteServer.Root, "lc.update", "bin", IO.Path.GetFileName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar)))
        IO.Directory.CreateDirectory(Install)
        IO.Directory.CreateDirectory(Served)
        For Each file As String In IO.Directory.GetFiles(built)
            ' The updater runs from Install, so that is the folder it unpacks into.
            IO.File.Copy(file, IO.Path.Combine(Install, IO.Path.GetFileName(file)))
        Next
        ' The main program: records the arguments it was started with.
        IO.File.WriteAllText(IO.Path.Combine(Install, "main.sh"), "#!/bin/sh" & vbLf & "echo ""$@"" > ""$(dirname ""$0"")/started.txt""" & vbLf)
        ' The script must be executable before the updater can start it.
        Process.Start("chmod", "+x " & IO.Path.Combine(Install, "main.sh")).WaitForExit()
    End Sub

    ''' <summary>
    ''' Each entry holds "content of " plus its own name, so a test can tell which entry landed in
    ''' which file.
    ''' </summary>
    Private Sub MakeZip(ByVal name As String, ByVal ParamArray entries() As String)
        Using zip As ZipArchive = ZipFile.Open(IO.Path.Combine(Served, name), ZipArchiveMode.Create)
            For Each entry As String In entries
                Using writer As New IO.StreamWriter(zip.CreateEntry(entry).Open())
                    writer.Write("content of " & entry)
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Runs the updater on a served zip with no display, so that its error box cannot wait.
    ''' </summary>
    Private Sub RunUpdater(ByVal zipName As String)
        ' The server serves only this test's Served folder and is stopped when the run ends.
        Using site As New SiteServer(Served)
            Dim start As New ProcessStartInfo("mono", """" & IO.Path.Combine(Install, "lc.update.exe") & """ URL:" & site.Url & "/" & zipName & " MainExe:main.sh") With {
                .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True, .WorkingDirectory = Work}
            ' Under Mono this setting makes file names ignore case and accept backslashes.
            start.EnvironmentVariables("MONO_IOMAP") = "all"
            ' Keeps the updater's application data inside the work folder, which Dispose removes.
            start.EnvironmentVariables("XDG_CONFIG_HOME") = IO.Path.Combine(Work, "appdata")
            start.EnvironmentVariables.Remove("DISPLAY")
            Using updater As Process = Process.Start(start)
                ' Both pipes are drained so the child cannot block on a full output buffer.
                updater.StandardOutput.ReadToEndAsync()
                updater.StandardError.ReadToEndAsync()
                ' Gives the updater up to 60 seconds to exit.
                Assert.True(updater.WaitForExit(60000), "lc.update.exe did not finish")
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Polls up to 50 times, 100 ms apart, because the main program may still be writing after the
    ''' updater exits. It returns Nothing if nothing is ever written.
    ''' </summary>
    Private Function Started() As String
        Dim file As String = IO.Path.Combine(Install, "started.txt")
        For tries As Integer = 1 To 50
            If IO.File.Exists(file) AndAlso New IO.FileInfo(file).Length > 0 Then Return IO.File.ReadAllText(file).Trim
            Threading.Thread.Sleep(100)
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub Update_UnzipsIntoItsFolderAndStartsTheMainProgram()
        MakeZip("update.zip", "readme.txt", "data/feed.xml", "lc.update.exe")
        RunUpdater("update.zip")

        Assert.Equal("content of readme.txt", IO.File.ReadAllText(IO.Path.Combine(Install, "readme.txt")))
        Assert.Equal("content of data/feed.xml", IO.File.ReadAllText(IO.Path.Combine(Install, "data", "feed.xml")))
        ' The updater's own file from the zip is written as lc.update_new.exe. The copy being run
        ' stays as it was.
        Assert.Equal("content of lc.update.exe", IO.File.ReadAllText(IO.Path.Combine(Install, "lc.update_new.exe")))
        Assert.NotEqual("content of lc.update.exe", IO.File.ReadAllText(IO.Path.Combine(Install, "lc.update.exe")))
        ' The main program must have been started with the single argument CallUpdate:1.
        Assert.Equal("CallUpdate:1", Started())
    End Sub

    <Fact>
    Public Sub Update_RefusesAnEntryOutsideItsFolder()
        ' Covers a parent step, a backslash parent step, and a nested folder that backs out two
        ' levels.
        MakeZip("evil.zip", "../outside.txt", "..\outside2.txt", "sub/../../outside3.txt")
        RunUpdater("evil.zip")

        ' Work is the parent of Install. So "../outside.txt" would land at Work/outside.txt, and
        ' "sub/../../outside3.txt" also resolves to Work/outside3.txt, both inside this search.
        Assert.Empty(IO.Directory.GetFiles(Work, "outside*", IO.SearchOption.AllDirectories))
        ' A refused zip must also leave the main program unstarted.
        Assert.Null(Started())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(Work, True)
    End Sub

End Class
