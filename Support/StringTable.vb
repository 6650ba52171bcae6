' Decodes strings from a byte blob read once from an embedded resource, whose name is the
' executing assembly's simple name written twice. GetString treats index as the byte offset of a
' length prefix, followed by that many bytes of UTF-16 text, and returns the interned string.
Imports System.Reflection
Imports System.IO
Imports System.Text

Friend Class StringTable
	Friend Shared ReadOnly StringData As Byte()

	Shared Sub New()
		If StringData Is Nothing Then
			Dim l_assembly As Assembly = Assembly.GetExecutingAssembly()
			Dim l_resourceStream As Stream = l_assembly.GetManifestResourceStream(l_assembly.GetName().Name & l_assembly.GetName().Name)
			StringData = StreamHelper.ReadAllBytes(l_resourceStream)
		End If
	End Sub

	Friend Shared Function GetString(ByVal index As Integer) As String
		Dim length As Integer = 0
		' A clear top bit means a one-byte length (0–127). A top-bit pattern of 10 means a
		' two-byte big-endian length with those two bits dropped; for example, 0x81 0x02 gives
		' 258. A pattern of 11 means four bytes with the top two bits masked.
		If (StringData(index) And 128) = 0 Then
			length = StringData(index)
			index += 1
		ElseIf (StringData(index) And 64) = 0 Then
			length = (StringData(index) And -129) << 8
			length = length Or StringData(index + 1)
			index += 2
		Else
			length = (StringData(index) And -193) << 24
			length = length Or (CInt(StringData(index + 1)) << 16)
			length = length Or (CInt(StringData(index + 2)) << 8)
			length = length Or StringData(index + 3)
			index += 4
		End If
		If length < 1 Then
			Return String.Empty
		End If
		Dim text As String = Encoding.Unicode.GetString(StringData, index, length)
		Return String.Intern(text)
	End Function
End Class
