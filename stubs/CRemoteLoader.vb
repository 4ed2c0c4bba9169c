' Stand-in: replaces the assembly loader of the framework assembly MIDETRA.DTM.GUI.Interface.Remoting.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CRemoteLoader.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports System.Reflection

#End Region

Namespace MIDETRA.DTM.GUI.Interface.Remoting

	Public Class CRemoteLoader

		' The assembly of that name that is already loaded, else the <name>.dll in aApplicationPath,
		' else Nothing
		Public Shared Function AssemblyResolve(ByVal aApplicationPath As String, ByVal aAssemblyString As String) As Assembly
			Dim name As String = aAssemblyString.Split(","c)(0).Trim
			For Each loaded As Assembly In AppDomain.CurrentDomain.GetAssemblies
				If loaded.FullName = aAssemblyString OrElse loaded.GetName.Name = aAssemblyString Then
					Return loaded
				End If
			Next

			Dim path As String = System.IO.Path.Combine(aApplicationPath, name & ".dll")
			If System.IO.File.Exists(path) Then
				Return Assembly.LoadFrom(path)
			End If
			Return Nothing
		End Function

	End Class

End Namespace
