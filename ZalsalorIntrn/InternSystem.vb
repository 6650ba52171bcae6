' Reads facts about the machine: installed .NET Framework entries from the registry, the pointer
' size of the running process, operating-system properties and processor IDs through WMI. The
' methods are independent static calls with no shared state. The registry and OS-detail readers
' catch errors and return Nothing or an empty string, while GetCPUID lets exceptions reach the
' caller.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Management
Public Class InternSystem
    Public Enum enumOSBit
        Bit32
        Bit64
        bitUnknown
    End Enum

    ''' <summary>
    ''' Maps each subkey name under the NDP registry key to its Install value as text, or to its own
    ''' name when it has no Install value. If the key is missing, a subkey cannot be read or any
    ''' other error occurs, the method returns Nothing rather than a partly filled dictionary.
    ''' </summary>
    Public Shared Function DetectDotNet() As Dictionary(Of String, String)
        Dim Release As Dictionary(Of String, String) = Nothing
        Try
            Release = New Dictionary(Of String, String)
            Using ndpKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP")
                For Each kName As String In ndpKey.GetSubKeyNames
                    Using kSub As Microsoft.Win32.RegistryKey = ndpKey.OpenSubKey(kName)
                        If kSub.GetValue("Install") IsNot Nothing Then
                            Release.Add(kName, kSub.GetValue("Install").ToString)
                        Else
                            Release.Add(kName, kName)
                        End If
                    End Using
                Next
            End Using
            Return Release
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the same map as DetectDotNet, then writes one "name - value" line per entry, each
    ''' ending in a newline; a subkey "v4" with Install 1 gives "v4 - 1". Returns Nothing on any
    ''' error and an empty string when there are no subkeys.
    ''' </summary>
    Public Shared Function DetectDotNetString() As String
        Try
            Dim Release As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Using ndpKey As Microsoft.Win32.RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP")
                For Each kName As String In ndpKey.GetSubKeyNames
                    Using kSub As Microsoft.Win32.RegistryKey = ndpKey.OpenSubKey(kName)
                        If kSub.GetValue("Install") IsNot Nothing Then
                            Release.Add(kName, kSub.GetValue("Install").ToString)
                        Else
                            Release.Add(kName, kName)
                        End If
                    End Using
                Next
            End Using

            Dim returnString As String = ""
            For Each k In Release.Keys
                returnString = returnString & k & " - " & Release.Item(k) & System.Environment.NewLine
            Next
            Return returnString
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Measures IntPtr in the running process, so it reports the process's bitness: a 32-bit
    ''' process on 64-bit Windows returns Bit32. bitUnknown covers any size other than 4 or 8.
    ''' </summary>
    Public Shared Function GetOSBit() As enumOSBit
        If Marshal.SizeOf(GetType(IntPtr)) = 8 Then
            Return enumOSBit.Bit64
        ElseIf Marshal.SizeOf(GetType(IntPtr)) = 4 Then
            Return enumOSBit.Bit32
        Else
            Return enumOSBit.bitUnknown
        End If
    End Function

    Public Shared Function GetOSDetails() As String
        Try

            Dim objMO As ManagementObject
            Dim objMOS As ManagementObjectSearcher

            Dim strDescription As String = ""
            Dim strManufacturer As String = ""
            Dim strOSArchitecture As String = ""
            Dim strOSLanguage As String = ""
            Dim strCaption As String = ""

            objMOS = New ManagementObjectSearcher("SELECT Description, Manufacturer, OSArchitecture, OSLanguage, Caption FROM Win32_OperatingSystem")

            ' If the query returns several instances, the fields keep the values of the last one.
            ' If it returns none, all fields stay empty and the result is four spaces.
            For Each objMO In objMOS.Get
                strDescription = objMO("Description").ToString
                strManufacturer = objMO("Manufacturer").ToString
                strOSArchitecture = objMO("OSArchitecture").ToString
                strOSLanguage = objMO("OSLanguage").ToString
                strCaption = objMO("Caption").ToString
            Next

            If strDescription.Contains("|") Then strDescription = strDescription.Split("|"c)(0)

            ' Fields are joined with single spaces in a fixed order, and OSLanguage is its numeric
            ' value as text. Any failure, including a missing property whose ToString throws,
            ' returns an empty string.
            Return strDescription & " " & strManufacturer & " " & strOSArchitecture & " " & strOSLanguage & " " & strCaption
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Shared Function GetCPUID() As String
        Dim ret As String = ""
        Try
            Dim searchResults As ManagementObjectCollection = Nothing
            Dim searcher As ManagementObjectSearcher = New ManagementObjectSearcher("SELECT ProcessorID FROM Win32_Processor")
            searchResults = searcher.Get
            For Each processor As ManagementObject In searchResults
                ' Each ID gets a newline on both sides, so two processors give newline, id1,
                ' newline, newline, id2, newline.
                ret = ret & System.Environment.NewLine & processor("ProcessorID").ToString & System.Environment.NewLine
            Next
            Return ret
        Catch ex As Exception
            ' Unlike the other readers here, this one rethrows failures to the caller instead of
            ' turning them into an empty result.
            Throw ex
        End Try
    End Function

End Class
