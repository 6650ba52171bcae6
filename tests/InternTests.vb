Imports Microsoft.Win32
Imports Xunit
Imports Zalsalor.Intrn

Public Class InternGeneralTests

    ''' <summary>
    ''' The cases show what makes the whole string fail: an address that starts with a digit, a
    ''' domain with no dot, or a space anywhere.
    ''' </summary>
    <Theory>
    <InlineData("john.smith@mail.example.com", True)>
    <InlineData("first_last@site.org", True)>
    <InlineData("1john@mail.com", False)>
    <InlineData("john@mail", False)>
    <InlineData("john smith@mail.com", False)>
    Public Sub ValidateEmail_AcceptsOnlyWholeAddresses(ByVal email As String, ByVal valid As Boolean)
        Assert.Equal(valid, InternGeneral.ValidateEmail(email))
    End Sub

    ''' <summary>
    ''' The cases show that http, https and ftp are all accepted, and so is a numeric host with a
    ''' port. A host part of 256 fails, and so does text with no scheme.
    ''' </summary>
    <Theory>
    <InlineData("http://www.scoreapp.example.com/update/updateInfo.xml", True)>
    <InlineData("https://127.0.0.1:8080/feeds", True)>
    <InlineData("ftp://files.site.org", True)>
    <InlineData("http://256.1.1.1/", False)>
    <InlineData("not a url", False)>
    Public Sub ValidateURL_AcceptsSchemesHostsAndAddresses(ByVal url As String, ByVal valid As Boolean)
        Assert.Equal(valid, InternGeneral.ValidateURL(url))
    End Sub

    <Fact>
    Public Sub ToProperCase_CapitalisesEachWordAndDropsEmptyOnes()
        ' The double space yields an empty word, and that word is dropped. The other words are
        ' joined by one space, each with only its first letter upper case.
        Assert.Equal("Hello World", InternGeneral.ToProperCase("hELLO  wORLD"))
        ' A trailing space is kept after the last word.
        Assert.Equal("A ", InternGeneral.ToProperCase("a "))
    End Sub

    <Fact>
    Public Sub GenerateMD5_IsBase64OfTheUtf16Hash()
        ' The expected value is the MD5 of the UTF-16 little-endian bytes, not the UTF-8 bytes,
        ' written as Base64. The 16-byte hash always gives 24 characters.
        Dim hash As Byte() = System.Security.Cryptography.MD5.Create().ComputeHash(Text.Encoding.Unicode.GetBytes("livecricket"))
        Assert.Equal(Convert.ToBase64String(hash), InternGeneral.GenerateMD5("livecricket"))
        ' Case changes the input bytes, so the hash is case-sensitive.
        Assert.NotEqual(InternGeneral.GenerateMD5("livecricket"), InternGeneral.GenerateMD5("LiveCricket"))
    End Sub

    <Fact>
    Public Sub UrlEncode_KeepsUnreservedAndEscapesTheRestAsUtf8()
        ' Letters, digits, -, _, ., ~, and also !, *, ' and the brackets, pass through unchanged.
        Assert.Equal("a-b_c.d~!*'()", InternGeneral.UrlEncode("a-b_c.d~!*'()"))
        ' The space becomes %20, not +. The é is taken as its two UTF-8 bytes, C3 and A9, and hex
        ' digits are upper case.
        Assert.Equal("x%20%26%3Dy%C3%A9", InternGeneral.UrlEncode("x &=yé"))
    End Sub

End Class

''' <summary>
''' Joining the "Site" collection makes xUnit pass in the single SiteServer that WebpostTests
''' shares.
''' </summary>
<Collection("Site")>
Public Class InternGeneralHeaderTests

    Private ReadOnly Site As SiteServer

    Public Sub New(ByVal site As SiteServer)
        Me.Site = site
    End Sub

    <Fact>
    Public Sub GetHeader_GivesTheHeadersOfAServedFile_AndThrowsForAMissingOne()
        Dim served As New IO.FileInfo(IO.Path.Combine(SiteServer.Root, "stubs", "site", "www", "matches.html"))
        ' The header is looked up by its lower-case name, and its value must equal the file's size
        ' on disk.
        Assert.Equal(served.Length.ToString, InternGeneral.GetHeader(Site.Url & "/matches.html")("content-length"))
        ' A missing file surfaces as a WebException from GetHeader, not as an empty result.
        Assert.Throws(Of Net.WebException)(Function() InternGeneral.GetHeader(Site.Url & "/no_such_file.xml"))
    End Sub

End Class

Public Class InternSystemTests

    Private Const NDP As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP"

    <Fact>
    Public Sub DetectDotNet_MapsEachNdpKeyToItsInstallValue()
        ' Recorded so that cleanup removes the NDP key itself only when this test created it.
        Dim existed As Boolean = Registry.LocalMachine.OpenSubKey(NDP) IsNot Nothing
        Try
            ' One key has an Install value and one has none. This covers both ways DetectDotNet
            ' fills in a value.
            Registry.LocalMachine.CreateSubKey(NDP & "\v4.8-test").SetValue("Install", 1)
            Registry.LocalMachine.CreateSubKey(NDP & "\v9-test")

            Dim found As Dictionary(Of String, String) = InternSystem.DetectDotNet()
            Assert.Equal("1", found("v4.8-test"))
            ' A key with no Install value maps to its own name.
            Assert.Equal("v9-test", found("v9-test"))
            ' The string form holds one "name - value" line per key, each ending in
            ' Environment.NewLine.
            Assert.Contains("v4.8-test - 1" & Environment.NewLine, InternSystem.DetectDotNetString())
        Finally
            Registry.LocalMachine.DeleteSubKeyTree(NDP & "\v4.8-test")
            Registry.LocalMachine.DeleteSubKeyTree(NDP & "\v9-test")
            If Not existed Then Registry.LocalMachine.DeleteSubKeyTree(NDP)
        End Try
        ' Once the NDP key is gone, both calls give Nothing rather than an empty result.
        If Not existed Then
            Assert.Null(InternSystem.DetectDotNet())
            Assert.Null(InternSystem.DetectDotNetString())
        End If
    End Sub

    <Fact>
    Public Sub GetOSBit_IsThePointerSizeOfTheProcess()
        ' The expected value follows the process, so a 32-bit process on a 64-bit system expects
        ' Bit32.
        Assert.Equal(If(Environment.Is64BitProcess, InternSystem.enumOSBit.Bit64, InternSystem.enumOSBit.Bit32), InternSystem.GetOSBit())
    End Sub

    ''' <summary>
    ''' WMI is Windows' own: elsewhere GetOSDetails answers "" from its own catch and GetCPUID
    ''' passes the failure on.
    ''' </summary>
    <Fact>
    Public Sub WmiCalls_WhereWmiFails()
        ' Mono.Runtime resolves only under Mono, so elsewhere the test returns at once.
        If Type.GetType("Mono.Runtime") Is Nothing Then Return
        Assert.Equal("", InternSystem.GetOSDetails())
        Assert.ThrowsAny(Of Exception)(Function() InternSystem.GetCPUID())
    End Sub

End Class
