' Stand-in: replaces the framework assembly MIDETRA.DTM.DeviceDTM.Business.Remoting, and stands in for
' the business layer's remote side: the stubs it serves on a channel, published with
' CRemoteStub.Publish. It is not the business layer; it lets the presentation's proxies run.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     BusinessRemoting.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports MIDETRA.DTM.Model.PrivateFunctions
Imports MIDETRA.DTM.Remoting

#End Region

Namespace MIDETRA.DTM.DeviceDTM.Business.Remoting

	Public Interface IDtmExternalControl
		ReadOnly Property FunctionDepend() As IFunctionDepend
	End Interface

	' The business layer's function depend object
	Public Class CFunctionDependStub
		Inherits CRemoteStub
		Implements IFunctionDepend
	End Class

	' The business layer's external control object
	Public Class CDtmExternalControlStub
		Inherits CRemoteStub
		Implements IDtmExternalControl

		Public ReadOnly Property FunctionDepend() As IFunctionDepend Implements IDtmExternalControl.FunctionDepend
			Get
				Return New CFunctionDependStub
			End Get
		End Property

	End Class

End Namespace
