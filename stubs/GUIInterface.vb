' Stand-in: replaces the framework assembly MIDETRA.DTM.GUI.Interface (its interfaces and enums),
' with the members that the presentation calls.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     GUIInterface.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports System.Windows.Forms
Imports MIDETRA.DTM.Model.DataBinding

#End Region

Namespace MIDETRA.DTM.GUI.Interface

	Public Enum DataSourceStates
		Offline = 0
		DeviceOnline
		DeviceOnlineChanges
		DeviceOnlineChangesLocked
		DeviceOffline
		DeviceOfflineChanges
		DeviceOfflineChangesLocked
		DatasetOfflineChanges
		DatasetOfflineChangesLocked
	End Enum

	Public Enum DeviceDiagnosisStates
		NoDiagnosis = 0
		Good
		Fault
		Check
		Maintenance
		OutOfSpecification
		NoDevice
	End Enum

	Public Enum ConnectionStates
		Offline = 0
		Online
	End Enum

	Public Enum CommunicationInProgressStates
		NoCommunication = 0
		CommunicationInProgress
	End Enum

	' The user roles of FDT
	Public Enum UserRoleStates
		Observer = 0
		[Operator]
		Maintenance
		PlanningEngineer
		Administrator
		OEMService
	End Enum

	Public Enum ActionAreaButton
		None = 0
		OK
		Cancel
		Apply
		Yes
		No
	End Enum

	' The GUI's observer, which the business layer sends its GUI events to
	Public Interface IGUIObserver
		Enum GuiManEventType
			GuiConstructor
			GuiExit
			InitGUI
			Enable
			Disable
			Lock
			HardwareLock
			ShowLockMessage
			Unlock
			ValidateGUI
			AllowFinalPrepareToRelease
			UpdateAll
			DoRecord
			CyclicRefresh
			EndCyclicRefresh
			StartReadNodeParameter
			DoneReadNodeParameter
			StartWriteNodeParameter
			DoneWriteNodeParameter
			StartWriteParameter
			DoneWriteParameter
			CommunicationInProgress
			CommunicationState
			ConnectionState
			DataSourceState
			InstanceDataSetState
			DeviceDiagnosisState
			UserLevel
			ProcessProgress
			Language
			ActionUpdate
			RefreshGUI
			UpdateGUI
			SelectNode
		End Enum

		Enum eControlingContext
			GUIControl
			CommunicationCtl
		End Enum

		Function GUIEvent(ByVal aEvent As GuiManEventType, Optional ByVal aEventParameter As Object = Nothing) As Boolean
		Function AssemblyResolve(ByVal aAssemblyString As String) As System.Reflection.Assembly
		ReadOnly Property InvokeId() As String
		ReadOnly Property FunctionId() As String
	End Interface

	' The business layer's side of the GUI
	Public Interface IGUIDataServer
		Enum DT_DeviceState
			Good
			NotGood
			FunctionCheck
			NeedsMaintenanceSoon
			OutOfSpecification
			NoDiagnosis
			NotInitialized
		End Enum

		ReadOnly Property Mirror() As IGUIMirror
		ReadOnly Property DataState() As IGUIDataState
		ReadOnly Property Communicator() As IGUICommunicator
		ReadOnly Property DeviceState() As Integer
		ReadOnly Property IsDeviceDataSource() As Boolean
		ReadOnly Property IsRemote() As Boolean
		Function RegisterGuiObserver(ByVal aContext As IGUIObserver.eControlingContext, ByVal aObserver As IGUIObserver) As Boolean
		Sub DeregisterGuiObserver(ByVal aContext As IGUIObserver.eControlingContext, ByVal aObserver As IGUIObserver)
		Sub OnTerminateGUI(ByVal aIsDeviceDataSource As Boolean, ByVal aInvokeId As String)
		Function CloseActiveXControlRequest(ByVal aInvokeId As String) As Boolean
		Function OpenActiveXControlRequest(ByVal aFunctionId As String, ByVal aNodeId As String) As Boolean
		Sub DoSaveRequest()
		Function GetLanguageText(ByVal aKey As String) As String
	End Interface

	Public Interface IGUIMirror
		ReadOnly Property Environment() As IGUIAppEnvironment
		ReadOnly Property UserRole() As UserRoleStates
		ReadOnly Property UserLevel() As Integer
		Function IsDatasetModifiedByGui(ByVal aInvokeId As String, ByVal aFunctionId As String) As Boolean
		Sub StopRecording(ByVal aInvokeId As String)
		Sub RestoreRecorded(ByVal aInvokeId As String)
		Sub UpdateDataSetModified(ByVal aFunctionId As String)
	End Interface

	Public Interface IGUIDataState
		ReadOnly Property IsForeignLocked() As Boolean
		ReadOnly Property DataSourceState() As DataSourceStates
		ReadOnly Property InstanceDataSetState() As ParameterState
		Function Lock(ByVal aInvokeId As String) As Boolean
		Sub Unlock(ByVal aInvokeId As String)
	End Interface

	Public Interface IGUIAppEnvironment
		ReadOnly Property ApplicationPath() As String
		Sub LogErrorMessage(ByVal aMessage As String)
		Function DisplayMessage(ByVal aText As String, ByVal aCaption As String, ByVal aButtons As MessageBoxButtons, ByVal aIcon As MessageBoxIcon, ByVal aDefaultButton As MessageBoxDefaultButton, ByVal aHelpFilePath As String, ByVal aKeyword As String) As DialogResult
	End Interface

	Public Interface IGUICommunicator
		ReadOnly Property IsFdtCommunication() As Boolean
		ReadOnly Property CommState() As ConnectionStates
		ReadOnly Property CommunicationInProgressState() As CommunicationInProgressStates
	End Interface

	' The control that the frame hosts
	Public Interface IGUIControl
		ReadOnly Property InvokeId() As String
		ReadOnly Property FunctionId() As String
		Property CloseRequestedByActionArea() As Boolean
		Function GetGUIDataSetState() As ParameterState
	End Interface

End Namespace
