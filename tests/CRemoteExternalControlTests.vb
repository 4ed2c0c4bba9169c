#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CRemoteExternalControlTests.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports MIDETRA.DTM.DeviceDTM.Business.Remoting
Imports MIDETRA.DTM.DeviceDTM.Presentation.Remoting
Imports MIDETRA.DTM.Model.PrivateFunctions
Imports MIDETRA.DTM.Model.PrivateFunctions.Remoting.Presentation
Imports MIDETRA.DTM.Remoting

#End Region

#Region " CRemoteExternalControlTests "

' Job 12: the remote external control, with the business layer's stubs published on a channel
Public Class CRemoteExternalControlTests

	<Fact()> _
	Public Sub ExternalControlCreatesANewFunctionDependOnEachRead()
		' Offers are kept in a shared dictionary for the whole test run, so each test uses its own
		' channel names.
		CRemoteStub.Publish("Channel1", GetType(IDtmExternalControl), GetType(CDtmExternalControlStub))
		CRemoteStub.Publish("Channel1", GetType(IFunctionDepend), GetType(CFunctionDependStub))
		CRemoteStub.Publish("Channel2", GetType(IDtmExternalControl), GetType(CDtmExternalControlStub))

		Dim externalControl As New CRemoteExternalControl("Channel1")
		' Channel1 offers stubs for both interfaces. CreateOnChannel creates a new stub instance
		' per call, and each read of FunctionDepend must give a new proxy with its own stub.
		Assert.True(externalControl.CreateRemote())
		Assert.IsType(Of CDtmExternalControlStub)(externalControl.DispatchInterface)
		Dim first As CRemoteFunctionDepend = Assert.IsType(Of CRemoteFunctionDepend)(externalControl.FunctionDepend)
		Dim second As CRemoteFunctionDepend = Assert.IsType(Of CRemoteFunctionDepend)(externalControl.FunctionDepend)
		Assert.NotSame(first, second)
		Assert.IsType(Of CFunctionDependStub)(first.DispatchInterface)
		Assert.NotSame(first.DispatchInterface, second.DispatchInterface)

		' Channel2 offers no IFunctionDepend stub, so reading FunctionDepend gives Nothing.
		Dim withoutFunctionDepend As New CRemoteExternalControl("Channel2")
		Assert.True(withoutFunctionDepend.CreateRemote())
		Assert.Null(withoutFunctionDepend.FunctionDepend)
	End Sub

	<Fact()> _
	Public Sub StubOfAnotherTypeIsRefused()
		' A CFunctionDependStub is offered for IDtmExternalControl. CreateRemote must return False
		' and leave DispatchInterface Nothing.
		CRemoteStub.Publish("Channel3", GetType(IDtmExternalControl), GetType(CFunctionDependStub))
		Dim externalControl As New CRemoteExternalControl("Channel3")
		Assert.False(externalControl.CreateRemote())
		Assert.Null(externalControl.DispatchInterface)
	End Sub

End Class

#End Region
