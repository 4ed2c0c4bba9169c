' Client-side proxy that exposes the IDtmExternalControl interface across a remote channel. Attach
' accepts only a stub implementing that interface, keeps it for DispatchInterface, and then lets
' the base proxy finish the attachment. Each read of FunctionDepend builds a fresh
' function-dependency proxy that is bound to this one.
Imports MIDETRA.DTM.Remoting
Imports MIDETRA.DTM.DeviceDTM.Business.Remoting
Imports MIDETRA.DTM.Model.PrivateFunctions.Remoting.Presentation

Namespace Remoting

    <System.Runtime.InteropServices.ComVisible(False)> Public Class CRemoteExternalControl
        Inherits MIDETRA.DTM.Remoting.CRemoteProxy
        Implements MIDETRA.DTM.DeviceDTM.Business.Remoting.IDtmExternalControl

        Sub New(ByVal aChannelId As String)
            MyBase.New(aChannelId)
        End Sub

        Sub New(ByVal aCreator As MIDETRA.DTM.Remoting.CRemoteProxy)
            MyBase.New(aCreator)
        End Sub

        ''' <summary>
        ''' Returns Nothing rather than a half-built proxy when CreateRemote fails, so callers of
        ''' FunctionDepend must check for Nothing.
        ''' </summary>
        Private Function CreateFunctionDepend() As CRemoteFunctionDepend

            Dim RemoteFunctionDepend As New MIDETRA.DTM.Model.PrivateFunctions.Remoting.Presentation.CRemoteFunctionDepend(Me)

            If RemoteFunctionDepend.CreateRemote Then

                Return RemoteFunctionDepend

            Else
                Return Nothing
            End If

        End Function

        Private m_ExternalControl As MIDETRA.DTM.DeviceDTM.Business.Remoting.IDtmExternalControl = Nothing

        ''' <summary>
        ''' A stub of any other type is rejected with False before the base class sees it, and
        ''' m_ExternalControl keeps its previous value.
        ''' </summary>
        Protected Overrides Function Attach(ByVal aStub As MIDETRA.DTM.Remoting.CRemoteStub) As Boolean
            Dim ExternalControlStub As MIDETRA.DTM.DeviceDTM.Business.Remoting.IDtmExternalControl

            ExternalControlStub = TryCast(aStub, MIDETRA.DTM.DeviceDTM.Business.Remoting.IDtmExternalControl)

            If ExternalControlStub Is Nothing Then
                Return False
            Else
                m_ExternalControl = ExternalControlStub
                Return MyBase.Attach(aStub)
            End If

        End Function

        Public Overrides ReadOnly Property DispatchInterface() As Object
            Get
                ' This is Nothing until Attach has succeeded.
                Return m_ExternalControl
            End Get
        End Property

        Public Overrides ReadOnly Property RemoteType() As System.Type
            Get
                Return GetType(MIDETRA.DTM.DeviceDTM.Business.Remoting.IDtmExternalControl)
            End Get
        End Property

        Public ReadOnly Property FunctionDepend() As MIDETRA.DTM.Model.PrivateFunctions.IFunctionDepend Implements MIDETRA.DTM.DeviceDTM.Business.Remoting.IDtmExternalControl.FunctionDepend
            Get
                ' Nothing is cached here, so every access creates and connects a new remote
                ' object.
                Return CreateFunctionDepend()
            End Get
        End Property

    End Class

End Namespace
