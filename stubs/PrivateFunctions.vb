' Stand-in: replaces the framework assemblies MIDETRA.DTM.Model.PrivateFunctions and
' MIDETRA.DTM.Model.PrivateFunctions.Remoting.Presentation.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     PrivateFunctions.vb
'
'=============================================================================

#End Region

Namespace MIDETRA.DTM.Model.PrivateFunctions

	Public Interface IFunctionDepend
	End Interface

End Namespace

Namespace MIDETRA.DTM.Model.PrivateFunctions.Remoting.Presentation

	Public Class CRemoteFunctionDepend
		Inherits MIDETRA.DTM.Remoting.CRemoteProxy
		Implements MIDETRA.DTM.Model.PrivateFunctions.IFunctionDepend

		Private m_FunctionDepend As MIDETRA.DTM.Model.PrivateFunctions.IFunctionDepend = Nothing

		Public Sub New(ByVal aCreator As MIDETRA.DTM.Remoting.CRemoteProxy)
			MyBase.New(aCreator)
		End Sub

		' Only a stub that implements IFunctionDepend is attached
		Protected Overrides Function Attach(ByVal aStub As MIDETRA.DTM.Remoting.CRemoteStub) As Boolean
			Dim functionDependStub As MIDETRA.DTM.Model.PrivateFunctions.IFunctionDepend = TryCast(aStub, MIDETRA.DTM.Model.PrivateFunctions.IFunctionDepend)
			If functionDependStub Is Nothing Then
				Return False
			End If
			Me.m_FunctionDepend = functionDependStub
			Return MyBase.Attach(aStub)
		End Function

		Public Overrides ReadOnly Property DispatchInterface() As Object
			Get
				Return Me.m_FunctionDepend
			End Get
		End Property

		Public Overrides ReadOnly Property RemoteType() As System.Type
			Get
				Return GetType(MIDETRA.DTM.Model.PrivateFunctions.IFunctionDepend)
			End Get
		End Property

	End Class

End Namespace
