Imports System.IO

Friend Class StreamHelper
	''' <summary>
	''' Reads the stream from its current position to its end.
	''' </summary>
	Friend Shared Function ReadAllBytes(ByVal stream As Stream) As Byte()
		Using buffer As New MemoryStream
			stream.CopyTo(buffer)
			Return buffer.ToArray()
		End Using
	End Function
End Class
