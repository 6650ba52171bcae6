' Loads an assembly stored as a manifest resource of the executing assembly and uses it to answer
' the app domain's resource-resolve requests. The shared constructor picks the resource whose name
' equals the executing assembly's simple name, reads its bytes and loads them.
' RegisterResourceResolve then hooks ResolveResource.
Imports System.Reflection
Imports System.IO

Friend Class EmbeddedAssemblyLoader
	Private Shared ReadOnly s_hostedAssembly As Assembly
	Shared Sub New()
		If s_hostedAssembly Is Nothing Then
			Dim l_assmebly As Assembly = Assembly.GetExecutingAssembly()
			Dim l_resourceName As String = l_assmebly.GetName().Name

			For Each name As String In l_assmebly.GetManifestResourceNames()
				If l_resourceName = name Then
					Dim l_resourceStream As Stream = l_assmebly.GetManifestResourceStream(l_resourceName)
					Dim l_bytes As Byte() = StreamHelper.ReadAllBytes(l_resourceStream)
					s_hostedAssembly = Assembly.Load(l_bytes)
					' We just care about the first one.  There should only be one of these.
					Return
				End If
			Next
		End If
	End Sub

	Friend Shared Sub RegisterResourceResolve()

		AddHandler AppDomain.CurrentDomain.ResourceResolve, AddressOf ResolveResource
	End Sub

	Private Shared Function ResolveResource(ByVal sender As Object, ByVal e As ResolveEventArgs) As Assembly
		' If no embedded assembly was found, this returns Nothing so other resolution can
		' continue.
		If s_hostedAssembly Is Nothing Then
			Return s_hostedAssembly
		Else
			' The request is claimed only when the embedded assembly lists a resource with exactly
			' the requested name. Otherwise Nothing is returned.
			For Each name As String In s_hostedAssembly.GetManifestResourceNames()
				If name = e.Name Then
					Return s_hostedAssembly
				End If
			Next
			Return Nothing
		End If
	End Function


End Class
