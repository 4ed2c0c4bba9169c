' Stand-in: replaces the framework assembly MIDETRA.DTM.Remoting. The real one reaches the business
' layer in another process; this one keeps both sides in one process: the side that serves a channel
' publishes the stub classes it creates, and a proxy's CreateRemote has one created and attached.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     Remoting.vb
'
'=============================================================================

#End Region

Namespace MIDETRA.DTM.Remoting

	' The base of an object on the remote side
	Public Class CRemoteStub

		Private Shared m_Offers As New Dictionary(Of String, Type)

		' The serving side offers on aChannelId a new aStubType for each proxy of aRemoteType
		Public Shared Sub Publish(ByVal aChannelId As String, ByVal aRemoteType As Type, ByVal aStubType As Type)
			SyncLock m_Offers
				m_Offers(aChannelId & "|" & aRemoteType.FullName) = aStubType
			End SyncLock
		End Sub

		Friend Shared Function CreateOnChannel(ByVal aChannelId As String, ByVal aRemoteType As Type) As CRemoteStub
			Dim stubType As Type = Nothing
			SyncLock m_Offers
				If Not m_Offers.TryGetValue(aChannelId & "|" & aRemoteType.FullName, stubType) Then
					Return Nothing
				End If
			End SyncLock
			Return DirectCast(Activator.CreateInstance(stubType), CRemoteStub)
		End Function

	End Class

	' The base of a proxy for an object on the remote side of a channel
	Public MustInherit Class CRemoteProxy

		Private m_ChannelId As String
		Private m_Stub As CRemoteStub = Nothing

		Public Sub New(ByVal aChannelId As String)
			Me.m_ChannelId = aChannelId
		End Sub

		' On the same channel as its creator
		Public Sub New(ByVal aCreator As CRemoteProxy)
			Me.New(aCreator.m_ChannelId)
		End Sub

		Public MustOverride ReadOnly Property DispatchInterface() As Object

		Public MustOverride ReadOnly Property RemoteType() As System.Type

		Protected Overridable Function Attach(ByVal aStub As CRemoteStub) As Boolean
			Me.m_Stub = aStub
			Return True
		End Function

		' Has the remote side create a new object of RemoteType and attaches its stub
		Public Function CreateRemote() As Boolean
			Dim stub As CRemoteStub = CRemoteStub.CreateOnChannel(Me.m_ChannelId, Me.RemoteType)
			If stub Is Nothing Then
				Return False
			End If
			Return Me.Attach(stub)
		End Function

	End Class

End Namespace
