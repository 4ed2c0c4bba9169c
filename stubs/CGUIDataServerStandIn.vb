' Stand-in: a plain replacement for the DTM's business layer and the FDT frame, which are not rebuilt.
' It holds their state in settable properties, records what the presentation asks of them, and sends
' GUI events to the registered observers as the business layer does.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CGUIDataServerStandIn.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports System.Windows.Forms
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.Model.DataBinding

#End Region

Namespace MIDETRA.DTM.DeviceDTM.Business

	Public Class CGUIDataServerStandIn
		Implements IGUIDataServer, IGUIMirror, IGUIDataState, IGUICommunicator, IGUIAppEnvironment

		Private m_Observers As New Dictionary(Of IGUIObserver.eControlingContext, List(Of IGUIObserver))
		Private m_LockHolder As String = Nothing
		Private m_Calls As New List(Of String)

#Region " The state "

		Public Property IsRemote As Boolean Implements IGUIDataServer.IsRemote
		Public Property IsDeviceDataSource As Boolean Implements IGUIDataServer.IsDeviceDataSource
		Public Overridable Property DeviceState As Integer Implements IGUIDataServer.DeviceState
		Public Property IsFdtCommunication As Boolean Implements IGUICommunicator.IsFdtCommunication
		Public Property CommState As ConnectionStates Implements IGUICommunicator.CommState
		Public Property CommunicationInProgressState As CommunicationInProgressStates Implements IGUICommunicator.CommunicationInProgressState
		Public Property IsForeignLocked As Boolean Implements IGUIDataState.IsForeignLocked
		Public Property DataSourceState As DataSourceStates Implements IGUIDataState.DataSourceState
		Public Property InstanceDataSetState As ParameterState Implements IGUIDataState.InstanceDataSetState
		Public Property UserRole As UserRoleStates Implements IGUIMirror.UserRole
		Public Property UserLevel As Integer Implements IGUIMirror.UserLevel
		Public Property IsDatasetModified As Boolean
		' The answer the user gives to every message
		Public Property MessageAnswer As DialogResult

		' What the presentation asked, in order
		Public ReadOnly Property Calls() As List(Of String)
			Get
				Return Me.m_Calls
			End Get
		End Property

		' The invoke id that holds the lock, or Nothing
		Public ReadOnly Property LockHolder() As String
			Get
				Return Me.m_LockHolder
			End Get
		End Property

		Public Function Observers(ByVal aContext As IGUIObserver.eControlingContext) As List(Of IGUIObserver)
			If Not Me.m_Observers.ContainsKey(aContext) Then
				Me.m_Observers(aContext) = New List(Of IGUIObserver)
			End If
			Return Me.m_Observers(aContext)
		End Function

		' The business layer's side: sends a GUI event to every observer of the context
		Public Sub SendGUIEvent(ByVal aContext As IGUIObserver.eControlingContext, ByVal aEvent As IGUIObserver.GuiManEventType, Optional ByVal aEventParameter As Object = Nothing)
			For Each observer As IGUIObserver In Me.Observers(aContext).ToArray
				observer.GUIEvent(aEvent, aEventParameter)
			Next
		End Sub

#End Region

#Region " IGUIDataServer "

		Public ReadOnly Property Mirror() As IGUIMirror Implements IGUIDataServer.Mirror
			Get
				Return Me
			End Get
		End Property

		Public ReadOnly Property DataState() As IGUIDataState Implements IGUIDataServer.DataState
			Get
				Return Me
			End Get
		End Property

		Public ReadOnly Property Communicator() As IGUICommunicator Implements IGUIDataServer.Communicator
			Get
				Return Me
			End Get
		End Property

		' An observer already registered for the context is refused
		Public Function RegisterGuiObserver(ByVal aContext As IGUIObserver.eControlingContext, ByVal aObserver As IGUIObserver) As Boolean Implements IGUIDataServer.RegisterGuiObserver
			If Me.Observers(aContext).Contains(aObserver) Then
				Return False
			End If
			Me.Observers(aContext).Add(aObserver)
			Return True
		End Function

		Public Sub DeregisterGuiObserver(ByVal aContext As IGUIObserver.eControlingContext, ByVal aObserver As IGUIObserver) Implements IGUIDataServer.DeregisterGuiObserver
			Me.Observers(aContext).Remove(aObserver)
		End Sub

		Public Sub OnTerminateGUI(ByVal aIsDeviceDataSource As Boolean, ByVal aInvokeId As String) Implements IGUIDataServer.OnTerminateGUI
			Me.m_Calls.Add("OnTerminateGUI(" & aIsDeviceDataSource & ", " & aInvokeId & ")")
		End Sub

		''' <summary>
		''' Refuses no request: both this and OpenActiveXControlRequest only record the call and
		''' return True.
		''' </summary>
		Public Function CloseActiveXControlRequest(ByVal aInvokeId As String) As Boolean Implements IGUIDataServer.CloseActiveXControlRequest
			Me.m_Calls.Add("CloseActiveXControlRequest(" & aInvokeId & ")")
			Return True
		End Function

		Public Function OpenActiveXControlRequest(ByVal aFunctionId As String, ByVal aNodeId As String) As Boolean Implements IGUIDataServer.OpenActiveXControlRequest
			Me.m_Calls.Add("OpenActiveXControlRequest(" & aFunctionId & ", " & aNodeId & ")")
			Return True
		End Function

		Public Sub DoSaveRequest() Implements IGUIDataServer.DoSaveRequest
			Me.m_Calls.Add("DoSaveRequest()")
		End Sub

		''' <summary>
		''' Does no lookup: the key itself comes back as the text.
		''' </summary>
		Public Function GetLanguageText(ByVal aKey As String) As String Implements IGUIDataServer.GetLanguageText
			Return aKey
		End Function

#End Region

#Region " IGUIMirror, IGUIDataState "

		Public ReadOnly Property Environment() As IGUIAppEnvironment Implements IGUIMirror.Environment
			Get
				Return Me
			End Get
		End Property

		''' <summary>
		''' Both ids are ignored, so every GUI gets the one settable IsDatasetModified answer.
		''' </summary>
		Public Function IsDatasetModifiedByGui(ByVal aInvokeId As String, ByVal aFunctionId As String) As Boolean Implements IGUIMirror.IsDatasetModifiedByGui
			Return Me.IsDatasetModified
		End Function

		Public Sub StopRecording(ByVal aInvokeId As String) Implements IGUIMirror.StopRecording
			Me.m_Calls.Add("StopRecording(" & aInvokeId & ")")
		End Sub

		Public Sub RestoreRecorded(ByVal aInvokeId As String) Implements IGUIMirror.RestoreRecorded
			Me.m_Calls.Add("RestoreRecorded(" & aInvokeId & ")")
		End Sub

		Public Sub UpdateDataSetModified(ByVal aFunctionId As String) Implements IGUIMirror.UpdateDataSetModified
			Me.m_Calls.Add("UpdateDataSetModified(" & aFunctionId & ")")
		End Sub

		' Fails while another party holds the lock
		Public Function Lock(ByVal aInvokeId As String) As Boolean Implements IGUIDataState.Lock
			' Only the settable IsForeignLocked makes Lock fail. A Lock with a new invoke id while
			' another id holds the lock still succeeds and takes over LockHolder.
			If Me.IsForeignLocked Then
				Return False
			End If
			Me.m_LockHolder = aInvokeId
			Return True
		End Function

		Public Sub Unlock(ByVal aInvokeId As String) Implements IGUIDataState.Unlock
			If Me.m_LockHolder = aInvokeId Then
				Me.m_LockHolder = Nothing
			End If
		End Sub

#End Region

#Region " IGUIAppEnvironment "

		Public ReadOnly Property ApplicationPath() As String Implements IGUIAppEnvironment.ApplicationPath
			Get
				Return AppDomain.CurrentDomain.BaseDirectory
			End Get
		End Property

		Public Sub LogErrorMessage(ByVal aMessage As String) Implements IGUIAppEnvironment.LogErrorMessage
			Me.m_Calls.Add("LogErrorMessage(" & aMessage & ")")
		End Sub

		Public Function DisplayMessage(ByVal aText As String, ByVal aCaption As String, ByVal aButtons As MessageBoxButtons, ByVal aIcon As MessageBoxIcon, ByVal aDefaultButton As MessageBoxDefaultButton, ByVal aHelpFilePath As String, ByVal aKeyword As String) As DialogResult Implements IGUIAppEnvironment.DisplayMessage
			' Shows nothing: only the text is recorded, and every call gets the preset
			' MessageAnswer, whatever caption, buttons, icon or help arguments are passed.
			Me.m_Calls.Add("DisplayMessage(" & aText & ")")
			Return Me.MessageAnswer
		End Function

#End Region

	End Class

End Namespace
