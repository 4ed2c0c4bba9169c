#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CDtmGui.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Interface.Remoting
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.Remoting
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.DataBinding
Imports MIDETRA.DTM.Model.PrivateFunctions

#End Region

#Region " CDtmGui "

' Dieses GUI stellt die eigentliche GUI für die Präsentation dar. 
' Die ActiveX-Schnittstelle liegt davor und ruft diese Klasse auf. Bei der Instanzierung
' muss ein CDtmActiveXInterface-Objekt übergeben werden. 
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmGui
	Inherits CGUILessColleague
	Implements IGUIObserver

#Region " Data declarations "

	' DataSource ist zu den letzten Daten synchron
	'   PRO: Standard verfügbar
	'   CON: Es gehen keine Daten verloren
	Public Enum DataSourceMode
		GuiApplicationDependent = 0
		DataLoadedDependent
	End Enum


	' Das GUI merkt sich alle relevanten Controls
	Private m_GuiControlState As CDtmGuiState
	Private m_DtmGuiEvents As CDtmGuiEvents

	Private m_Tracer As CMethodTracer

	Private m_DataServer As IGUIDataServer
	Private m_Mirror As IGUIMirror
	Private m_DataState As IGUIDataState

	Private Delegate Function GUISyncEventDelegate(ByVal aEvent As IGUIObserver.GuiManEventType, ByVal aEventParameter As Object) As Object

	' Datenquelle ist abhängig von der GUI-Applikation
	Private m_DataSourceMode As DataSourceMode = DataSourceMode.GuiApplicationDependent

	' Gibt an, ob die FDT und diese DTM ein synchronisiertes Objektmodell haben
	' Im Moment sind FDT und DTM immer dann synchron, wenn die FDT die 
	' DTM aufgerufen hat (Maskenaufruf aus der FDT)
	Private m_SynchronizedApplication As Boolean = False

	' Interface zur Synchronisation von GUI-Events 
	Private m_AsyncCallQueue As CDelegateAsyncCallQueue = Nothing
	Private m_SyncCallQueue As CDelegateSyncCallQueue = Nothing

	Private m_TriggerUpdateID As String = Guid.NewGuid.ToString

#End Region

#Region " Code for initialization and Release "

	Public Sub New(ByVal aDataServer As IGUIDataServer, ByVal aTracer As CMethodTracer, ByVal actX As CDtmActiveXInterface)
		Me.m_Tracer = aTracer
		Me.m_DataServer = aDataServer
		' Mirror and DataState are read once here, so later changes to those properties on the
		' data server are not picked up.
		Me.m_Mirror = aDataServer.Mirror
		Me.m_DataState = aDataServer.DataState
		Me.m_GuiControlState = New CDtmGuiState(actX)
		Me.m_DtmGuiEvents = New CDtmGuiEvents()

		' Both queues marshal to the thread behind actx.SynchronizeInvoke, which is the thread
		' the control was created on.
		Me.m_AsyncCallQueue = New CDelegateAsyncCallQueue(actX.SynchronizeInvoke)
		Me.m_SyncCallQueue = New CDelegateSyncCallQueue(actX.SynchronizeInvoke)
		Me.IGUIColleague_Mediator = actX
	End Sub

#End Region

#Region " Additional private functions "

	' Gibt an, ob die Datenquelle online ist
	Private Function IsOnline() As Boolean
		Return Me.m_GuiControlState.IsOnline
	End Function


	' Ermittelt den GUIDataSource
	Private Function FDTToGUIDataSourceState() As DataSourceStates
		' A synchronised application always reports dataset states. Otherwise the online flag
		' chooses between device-online and device-offline states, and a foreign lock selects
		' the Locked variant.
		If Me.m_SynchronizedApplication Then
			If Me.m_DataState.IsForeignLocked Then
				Return DataSourceStates.DatasetOfflineChangesLocked
			End If
			Return DataSourceStates.DatasetOfflineChanges

		Else
			' Es ist Online
			If Me.IsOnline Then
				' Is online now
				If Me.m_DataState.IsForeignLocked Then
					Return DataSourceStates.DeviceOnlineChangesLocked
				Else
					Return DataSourceStates.DeviceOnlineChanges
				End If

			Else
				' Is offline
				If Me.m_DataState.IsForeignLocked Then
					Return DataSourceStates.DeviceOfflineChangesLocked
				Else
					Return DataSourceStates.DeviceOfflineChanges
				End If
			End If

		End If
	End Function


	' Die DataSourceState des GUIs an die der Umgebung anpassen
	Private Function GetDataSourceState() As DataSourceStates
		Select Case Me.m_DataSourceMode
			Case DataSourceMode.GuiApplicationDependent
				' Datenquelle ist abhängig vom aktuellen Zustand des GUI
				Return FDTToGUIDataSourceState()
			Case Else
				' Datenquelle ist online, wenn gerade Daten aus dem Gerät geladen
				' wurden
				Return Me.m_DataState.DataSourceState
		End Select
	End Function


	' Deviceda herrschenden Zustand in GUIzustand umsetzen
	Private Function ToGUIDeviceState(ByVal aDeviceState As Integer) As DeviceDiagnosisStates
		' Device states that are not listed map to NoDiagnosis.
		Dim state As DeviceDiagnosisStates = DeviceDiagnosisStates.NoDiagnosis
		Select Case aDeviceState
			Case IGUIDataServer.DT_DeviceState.Good
				state = DeviceDiagnosisStates.Good
			Case IGUIDataServer.DT_DeviceState.NotGood
				state = DeviceDiagnosisStates.Fault
			Case IGUIDataServer.DT_DeviceState.FunctionCheck
				state = DeviceDiagnosisStates.Check
			Case IGUIDataServer.DT_DeviceState.NeedsMaintenanceSoon
				state = DeviceDiagnosisStates.Maintenance
			Case IGUIDataServer.DT_DeviceState.OutOfSpecification
				state = DeviceDiagnosisStates.OutOfSpecification
			Case IGUIDataServer.DT_DeviceState.NoDiagnosis
				state = DeviceDiagnosisStates.NoDevice
			Case IGUIDataServer.DT_DeviceState.NotInitialized
				state = DeviceDiagnosisStates.NoDiagnosis
		End Select
		Return state
	End Function


	' Den Zustand der Diagnose des Gerätes lesen
	Private Function GetDeviceDiagnosisState() As DeviceDiagnosisStates
		Dim deviceDiagState As DeviceDiagnosisStates = DeviceDiagnosisStates.NoDevice
		Try
			' Der Zustand der Diagnoseanzeige wird noch durch das GUI aufbereitet
			deviceDiagState = ToGUIDeviceState(Me.m_DataServer.DeviceState)

		Catch e As System.Exception
			' Device-Exception abfangen
			Me.m_Mirror.Environment.LogErrorMessage("Error setting device diagnosis")
		End Try
		' If the device state cannot be read, the error is logged and NoDevice is returned.
		Return deviceDiagState
	End Function

	' aDataSource ist ein Pointer zur Datenquelle
	Private Function IsDeviceDataSource() As Boolean
		Select Case Me.m_DataSourceMode
			Case DataSourceMode.GuiApplicationDependent
				Return Me.IsOnline
			Case Else
				Return Me.m_DataServer.IsDeviceDataSource
		End Select
	End Function


	' Ein Aufruf des terminate wird an die Hauptapplikation übergeben
	' Der Befehl "terminate" hat nur die Funktion, das GUI zu entsperren
	Public Sub TerminateGUI(ByVal aInvokeId As String)
		Dim guiSyncEventQueue As CDelegateSyncCallQueue = Me.m_SyncCallQueue
		Dim guiEventQueue As CDelegateAsyncCallQueue = Me.m_AsyncCallQueue

		' The queues are detached before anything else is released, so that events arriving
		' during teardown hit the Nothing checks in DtmGUIEvent and DtmSyncGUIEvent instead of
		' reaching a control that is being torn down.
		Me.m_SyncCallQueue = Nothing
		Me.m_AsyncCallQueue = Nothing

		If guiSyncEventQueue IsNot Nothing Then
			guiSyncEventQueue.Clear()
		End If
		If guiEventQueue IsNot Nothing Then
			guiEventQueue.Clear()
		End If

		' Captured before unlocking and deregistering, because OnTerminateGUI at the end needs
		' the value as it was while the GUI was still attached.
		Dim isDeviceSource As Boolean = Me.IsDeviceDataSource

		' Unlock the GUI 
		Me.m_GuiControlState.UnlockData(Me.m_DataState)


		' Mediator löschen
		IGUIColleague_Mediator = Nothing

		' Mirrors InitializeGUI, which registers the CommunicationCtl observer only under FDT
		' communication.
		If Me.m_DataServer.Communicator.IsFdtCommunication Then
			' Only if FDT behavior
			Me.m_DataServer.DeregisterGuiObserver(IGUIObserver.eControlingContext.CommunicationCtl, Me)
		End If


		Me.m_DataServer.DeregisterGuiObserver(IGUIObserver.eControlingContext.GUIControl, Me)


		' Ressourcen freigeben
		Me.Release()

		' Persistieren und Kommandooperationen löschen
		Me.m_DataServer.OnTerminateGUI(isDeviceSource, aInvokeId)
	End Sub

	Private Sub CloseRequest(ByVal aCloseRequestedByActionArea As Boolean)
		Dim guiControl As IGUIControl = Me.m_GuiControlState.GuiControl
		' Without a control there is nothing to close.
		If guiControl Is Nothing Then
			Return
		End If
		guiControl.CloseRequestedByActionArea = aCloseRequestedByActionArea
		' MS06-055, Funktioniert nicht mehr,
		' Routinen, welche Aktionsbereiche modifizieren sind in der GuiControl realisiert
		If Not (Me.m_DataServer.CloseActiveXControlRequest(guiControl.InvokeId)) Then
			' MalFDT5: FDT Fehler: Schliessen hat immer FALSE zurückgegeben, auf ein Tracemeldung heruntergestuft
			Me.m_Tracer.ReportMessage("CDtmGui.CloseRequest: FDT frame refused close request.", ITracer.RTSeverity.TraceDebug)
		End If
	End Sub

	Private Function OpenRequest(ByVal aFunctionId As String, ByVal aNodeId As String) As Boolean
		' Nothing becomes an empty string, and both ids are trimmed before they are compared.
		If (aFunctionId Is Nothing) Then
			aFunctionId = String.Empty
		Else
			aFunctionId = aFunctionId.Trim
		End If
		If (aNodeId Is Nothing) Then
			aNodeId = String.Empty
		Else
			aNodeId = aNodeId.Trim
		End If

		' MalFDT5: Kalsse verwendet, um bei OpenRequest der FDT, eine neue Instanz eine Funktion aufzurufen
		If aFunctionId.Length = 0 OrElse aFunctionId.Equals(Me.m_GuiControlState.GuiControl.FunctionId) Then
			Dim actx As CDtmActiveXInterface = Me.m_GuiControlState.ActiveXInterface
			If actx Is Nothing Then
				Me.m_Tracer.ReportMessage("CDtmGui.OpenRequest: Request refused, because guiControl does not exist!", ITracer.RTSeverity.TraceDebug)
				Return False
			End If
			' MalFDT5 M_4/7 
			' Hänger, da SetGUISelectNode auf einem falschen Thread, aufgerufen wird
			' Daher erstmal mit if abschiessen
			If actx.InvokeRequired Then
				Me.m_Tracer.ReportMessage("CDtmGui.OpenRequest: Request refused (InvokeRequired), because the caller is on a different thread than the one the control was created on!", ITracer.RTSeverity.TraceDebug)
				Return False
			End If
			' MalFDT5 / M_4/7-0

			'MS06-031, der Rückgabewert von SetGUISelectNode kann true und false sein
			' die eigene Vorgehensweise (geht immer) funktioniert nicht zuverlässig
			'MS07-008
			Return actx.SetGUISelectNode(aNodeId)

		Else
			' MalFDT5 / M_4/7
			Return Me.m_DataServer.OpenActiveXControlRequest(aFunctionId, aNodeId)
		End If
	End Function

	Private Sub DoApplyToDataSource()
		' With a device data source nothing is applied here. Otherwise the order matters: the
		' control applies its edits, recording stops, the modified flag is updated, the data
		' is saved, and finally the GUI is revalidated.
		If Me.IsDeviceDataSource Then

			' MalFDT5
			' Das intern angelegte Modell, mit einem anderen zyklisch Refreshen
			' letzlich das eigene Modell überschreiben,
			' Beim Geräte-DTM kommt soetwas nicht vor, da beide Modelle die 
			' selberen sind. 
			' Der Code ist daher hier obsolet
		Else
			Dim actx As CDtmActiveXInterface = Me.m_GuiControlState.ActiveXInterface
			If actx IsNot Nothing Then
				actx.DoApplyToDataSource()
			End If

			Dim guiControl As IGUIControl = Me.m_GuiControlState.GuiControl
			If guiControl IsNot Nothing Then
				Me.m_Mirror.StopRecording(guiControl.InvokeId)

				' MalFDT5
				' Aufaggt setzen, nach Festschreiben
				Me.m_Mirror.UpdateDataSetModified(guiControl.FunctionId)
			End If

			' MalFDT5
			' Aufruf der Persisten, wie er bei einem PC-Aufruf nötig ist 
			' SaveRequest erledigt eigentlich das alles, bzw die gesammte Daten-
			' haltung, so das alles in Ordnung ist.
			Me.m_DataServer.DoSaveRequest()

			' Aufaggt vom GUI aktualisieren
			DtmGUIEvent(IGUIObserver.GuiManEventType.ValidateGUI, Nothing)
		End If
	End Sub

	Private Sub UndoChanges()
		Dim guiControl As IGUIControl = Me.m_GuiControlState.GuiControl
		If guiControl IsNot Nothing Then
			' Values recorded for this invoke id are restored before the GUI is revalidated,
			' so the revalidation shows the restored data.
			Me.m_Mirror.RestoreRecorded(guiControl.InvokeId)
		End If

		' MalFDT5? 
		' Aufaggt vom GUI aktualisieren
		DtmGUIEvent(IGUIObserver.GuiManEventType.ValidateGUI)
	End Sub

	Private Function CommunicationIsInProgress() As Boolean
		If (Me.m_DataServer Is Nothing) Then
			Return False
		End If

		Dim communicator As IGUICommunicator = Me.m_DataServer.Communicator
		If (communicator Is Nothing) Then
			Return False
		End If

		If (communicator.CommState = ConnectionStates.Online) Then
			If (communicator.CommunicationInProgressState = CommunicationInProgressStates.CommunicationInProgress) Then
				Return True
			End If
		End If

		Return False
	End Function
#End Region

#Region " Code for GUI manager calls "

	' Ermittlung der Parameter des CyclicRefresh-Events
	Private Shared Function GetCyclicRefreshParameters(ByVal aEventParameter As Object, ByRef aCyclicRefreshId As String, ByRef aSuccess As Boolean, ByRef aCyclicRefreshContinued As Boolean) As Boolean
		Try
			' Any cast or index failure returns False. The ByRef outputs may then be partly
			' assigned.
			Dim parameters() As Object = CType(aEventParameter, Object())
			aCyclicRefreshId = CStr(parameters(0))
			aSuccess = CBool(parameters(1))
			aCyclicRefreshContinued = CBool(parameters(2))
			Return True
		Catch e As System.Exception
			Return False
		End Try
	End Function

	' Ermittlung der Parameter der Done-Events
	Private Shared Function GetDoneParameters(ByVal aEventParameter As Object, ByRef aInvokeId As String, ByRef aSuccess As Boolean) As Boolean
		Try
			Dim parameters() As Object = CType(aEventParameter, Object())
			aInvokeId = CStr(parameters(0))
			aSuccess = CBool(parameters(1))
			Return True
		Catch e As System.Exception
			Return False
		End Try
	End Function


	' Ermittlung der Parameter des ProcessProgressEvents auf Fehler
	Private Shared Function GetProcessProgressParameters(ByVal aEventParameter As Object, ByRef aInvokeId As String, ByRef aProcent As Short, ByRef aIsCyclic As Boolean, ByRef aIsPrivateFunc As Boolean) As Boolean
		Try
			Dim parameters() As Object = CType(aEventParameter, Object())
			aInvokeId = CStr(parameters(0))
			aProcent = CShort(parameters(1))
			aIsCyclic = CBool(parameters(2))
			aIsPrivateFunc = CBool(parameters(3))
			Return True
		Catch e As System.Exception
			Return False
		End Try
	End Function


	'MalFDT5
	' Nur das nötigste übernehmen 
	Protected Overrides Function IGUIColleague_UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
		' Only UpdateGUI triggers a refresh. Every other event is still reported as Processed.
		If (aEventData.EventId <> CGUIEventData.eEventId.UpdateGUI) Then
			Return CGUIEventData.eResult.Processed
		End If
		Me.DtmGUIEvent(IGUIObserver.GuiManEventType.RefreshGUI, Nothing)
		Return CGUIEventData.eResult.Processed
	End Function

	' Die einzelnen Aufrufe von GUI-Manager sind für eine asynchronen Aufruf als asynchronen Aufruf einer 
	' Threadlosen Objektinstanz ausgeführt. Über einen synchronen Baustein werden die Aufrufe abgehandelt, 
	' wenn sie nicht bereit aus einem synchronisierten Thread kommen. 
	' Wenn zwei Threads gleichzeitig arbeiten, wobei einer dem anderen zuvorkommt, hat man das Problem, 
	' dass der eine auf den GUI-Manager zugreift, obwohl er ihn selbst gerade freigibt. 
	' Um das zu vermeiden, wird ein Flush auf die Eventmittlung vorgenthalten. 
	Protected Function DoDtmGUISyncEvent(ByVal aEvent As IGUIObserver.GuiManEventType, Optional ByVal aEventParameter As Object = Nothing) As Object
		Dim actx As CDtmActiveXInterface = Me.m_GuiControlState.ActiveXInterface
		Dim guiControl As IGUIControl = Me.m_GuiControlState.GuiControl

		' GuiConstructor and GuiExit are handled whatever the initialisation state. All other
		' events return Nothing below unless the control is initialised.
		Select Case aEvent
			Case GuiManEventType.GuiConstructor
				Me.m_GuiControlState.IsInitialized = actx.InitGUIControl(Me.m_DataServer)
				Return Me.m_GuiControlState.IsInitialized

			Case GuiManEventType.GuiExit
				' A GuiExit that carries an invoke id only closes the control with that id; a
				' mismatch returns False and leaves the control open. A GuiExit with no
				' parameter always tries to exit.
				If aEventParameter IsNot Nothing Then
					If guiControl.InvokeId <> aEventParameter.ToString Then
						Me.m_Tracer.ReportMessage("CDtmGui.DoDtmGUISyncEvent GuiManEventType.GuiExit: Not matching InvokeID {" & aEventParameter.ToString & "}", ITracer.RTSeverity.TraceError)
						Return False
					End If
				End If

				If actx.ExitGUIControl Then
					' IsInitialized is cleared only when ExitGUIControl succeeds. A failed
					' exit leaves the control accepting events.
					Me.m_GuiControlState.IsInitialized = False
					Return True
				Else
					Return False
				End If

			Case Else

		End Select

		If Not Me.m_GuiControlState.IsInitialized Then
			Return Nothing
		End If

		Select Case aEvent
			Case GuiManEventType.InitGUI
				' Aufforderung der DataMgt zur Initialisierung der ActX-Einstellungen
				' aus der Data-Mgt
				actx.InitGUIControlCompleted()

			Case GuiManEventType.Enable
				' Aufforderung zur Freigabe des GUI
				actx.GuiEnable()

			Case GuiManEventType.Disable
				actx.GuiDisable()

			Case GuiManEventType.Lock, GuiManEventType.HardwareLock
				' Sperrt die Datenhaltung
				actx.GuiLock()

			Case GuiManEventType.ShowLockMessage
				' Eine Nachfrage zum Sperren der Datenhaltung der Umgebung
				Dim message As String = Me.m_DataServer.GetLanguageText("Dtm.Dialog.LockAfterForeignUnlock")
				Dim env As IGUIAppEnvironment = Me.m_Mirror.Environment
				Dim result As DialogResult = env.DisplayMessage(message, String.Empty, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, Nothing, Nothing)
				If result = DialogResult.Yes Then
					Me.DtmGUIEvent(IGUIObserver.GuiManEventType.Unlock, Nothing)
				End If

			Case GuiManEventType.Unlock
				' Entsperrt die Datenhaltung

				' Aufforderung zur Freigabe des GUI
				actx.GuiUnLock()

				' MalFDt5 / M_4/2
				If Not Me.m_GuiControlState.LockData(Me.m_DataState) Then
					Me.DtmGUIEvent(GuiManEventType.ShowLockMessage, Nothing)
				End If


			Case GuiManEventType.ValidateGUI
				' The static states are pushed synchronously. The following refresh goes
				' through DtmGUIEvent, where a RefreshGUI that is already queued absorbs it.
				Me.UpdateGUIStates()
				Me.DtmGUIEvent(GuiManEventType.RefreshGUI, Nothing)

			Case GuiManEventType.AllowFinalPrepareToRelease
				actx.AllowFinalPrepareToRelease()
				Me.m_DataServer.CloseActiveXControlRequest(guiControl.InvokeId)

			Case GuiManEventType.UpdateAll
				actx.ValidateGUIControl()

			Case GuiManEventType.DoRecord
				' Die propritäre Magaersetzung macht das beim Anlegen

			Case GuiManEventType.CyclicRefresh
				Dim cyclicRefreshID As String = String.Empty
				Dim success As Boolean = False
				Dim cyclicRefreshContinued As Boolean = False
				' The parameter must be Object() {id As String, success As Boolean, continued
				' As Boolean}. If it cannot be read, the event is dropped without a trace.
				If GetCyclicRefreshParameters(aEventParameter, cyclicRefreshID, success, cyclicRefreshContinued) Then
					' Bestätigung eines Lesezugriffes abgeschlossen - Daten liegen vor
					If actx.IsValidCyclicRefreshId(cyclicRefreshID) Then
						'--- Handle the triggered read and activate cyclic read if continued.
						actx.GuiCyclicRefresh(cyclicRefreshContinued, cyclicRefreshID)
					End If
				End If

			Case GuiManEventType.EndCyclicRefresh
				actx.UpdateGUIControl(True)

			Case GuiManEventType.StartReadNodeParameter

			Case GuiManEventType.DoneReadNodeParameter
				Dim invokeId As String = String.Empty
				Dim success As Boolean = False
				If GetDoneParameters(aEventParameter, invokeId, success) Then
					' Bestätigung eines Lesezugriffes abgeschlossen - Daten liegen vor

					' MalFDT5_Device:
					' Probleme mit dem Prüfen des Parametersetnamens. Alle Parameter
					' werden als Device angesehen, deshalb braucht der Test und das 
					' Parameterset hier nicht mehr übergeben werden
					If invokeId.StartsWith(guiControl.InvokeId) Then
						If Not actx.SetGUIDoneReadNodeParameter(invokeId, success) Then
							Me.m_Tracer.ReportMessage("CDtmGui.DtmGUISyncEvent; Case IGUIObserver.GuiManEventType.DoneReadNodeParameter: SetGUIDoneReadNodeParameter returned False ", ITracer.RTSeverity.TraceError)
						End If
					End If
				End If

			Case GuiManEventType.StartWriteNodeParameter

			Case GuiManEventType.DoneWriteNodeParameter
				Dim invokeId As String = String.Empty
				Dim success As Boolean = False
				If GetDoneParameters(aEventParameter, invokeId, success) Then
					' Bestätigung eines Lesezugriffes abgeschlossen - Daten liegen vor

					' MalFDT5_Device:
					' Probleme mit dem Prüfen des Parametersetnamens. Alle Parameter
					' werden als Device angesehen, deshalb braucht der Test und das 
					' Parameterset hier nicht mehr übergeben werden
					If invokeId.StartsWith(guiControl.InvokeId) Then
						If Not actx.SetGUIDoneWriteNodeParameter(invokeId, success) Then
							Me.m_Tracer.ReportMessage("CDtmGui.DtmGUISyncEvent; Case IGUIObserver.GuiManEventType.DoneWriteNodeParameter: SetGUIDoneWriteNodeParameter returned False ", ITracer.RTSeverity.TraceError)
						End If
					End If
				End If

			Case GuiManEventType.StartWriteParameter
				actx.SetGUIDoWriteParameter()

			Case GuiManEventType.DoneWriteParameter
				Dim invokeId As String = String.Empty
				Dim success As Boolean = False
				If GetDoneParameters(aEventParameter, invokeId, success) Then
					' invokeId bezieht sich auf aufProzessAbbruch
					If (invokeId.StartsWith(guiControl.InvokeId)) Then
						If (Not actx.SetGUIDoneWriteParameter(invokeId, success)) Then
							Me.m_Tracer.ReportMessage("CDtmGui.DtmGUISyncEvent; Case IGUIObserver.GuiManEventType.DoneWriteParameter: SetGUIDoneWriteParameter returned False ", ITracer.RTSeverity.TraceError)
						End If
					Else
						actx.SetGUIDoneWriteParameter(String.Empty, success)
					End If
				End If

			Case GuiManEventType.CommunicationInProgress
				Dim inProgress As Boolean = False
				' A Boolean parameter overrides the state. Without one, the state is read from
				' the communicator, and it is False when the server or communicator is missing
				' or the connection is not Online.
				If aEventParameter IsNot Nothing AndAlso TypeOf aEventParameter Is Boolean Then
					inProgress = CBool(aEventParameter)
				Else
					inProgress = Me.CommunicationIsInProgress
				End If

				If inProgress Then
					' Kommunikation zum Gerät ist aktiv
					actx.SetGUICommunicationInProgressState(CommunicationInProgressStates.CommunicationInProgress)

				Else
					' Kommunikation zum Gerät ist inaktiv
					actx.SetGUICommunicationInProgressState(CommunicationInProgressStates.NoCommunication)

				End If

			Case GuiManEventType.CommunicationState
				Dim IsFdtCommMode As Boolean = Me.m_DataServer.Communicator.IsFdtCommunication
				actx.SetGUICommunication(IsFdtCommMode)
				' MalFDT5: Nur für FDT und DTM wenn in communicationDep betrieben wird
				' das Lese/Schreiben asynchron von FDT rückgemeldet wird
				If Not aEventParameter Is Nothing AndAlso TypeOf aEventParameter Is Boolean Then
					'MalFDT5_Device - nur temporär
					If IsFdtCommMode Then
						Me.m_DataServer.RegisterGuiObserver(IGUIObserver.eControlingContext.CommunicationCtl, Me)
					Else
						Me.m_DataServer.DeregisterGuiObserver(IGUIObserver.eControlingContext.CommunicationCtl, Me)
					End If
				End If
				' Outside FDT communication, the progress indicator is forced to
				' NoCommunication whatever it showed before.
				If Not IsFdtCommMode Then
					actx.SetGUICommunicationInProgressState(CommunicationInProgressStates.NoCommunication)
				End If

			Case GuiManEventType.ConnectionState
				Dim commState As ConnectionStates = m_DataServer.Communicator.CommState
				actx.SetGUIConnenctionState(commState)

			Case GuiManEventType.DataSourceState
				Dim newDataSourceState As DataSourceStates = GetDataSourceState()
				actx.SetGUIDataSourceState(newDataSourceState)

			Case GuiManEventType.InstanceDataSetState
				' Diese Funktion löst ein Validate aus
				actx.SetGUIInstanceDataSetState(Me.m_DataState.InstanceDataSetState)

			Case GuiManEventType.DeviceDiagnosisState
				Dim deviceDiagState As DeviceDiagnosisStates = Me.GetDeviceDiagnosisState
				actx.SetGUIDeviceDiagnosisState(deviceDiagState)

			Case GuiManEventType.UserLevel
				If actx Is Nothing Then
					Return Nothing
				End If
				' The parameter must be Integer() {role, level}, as built in UpdateGUIStates.
				Dim parameter As Integer() = CType(aEventParameter, Integer())
				Dim role As UserRoleStates = CType(parameter(0), UserRoleStates)
				Dim level As Integer = parameter(1)
				actx.SetGUIUserLevel(role, level)

			Case GuiManEventType.ProcessProgress
				'MalFDT5 / M_4/9 - Handler ProcessProgress
				' Initialisierung notwendig, da später nach false abgefragt wird,
				' um zu sehen, ob die benötigten Parameter gelesen werden konnten
				Dim invokeId As String = String.Empty
				Dim procent As Short = -1
				Dim isCyclic As Boolean = False
				Dim isPrivateFR As Boolean = False

				' The -1 start value is never forwarded, because SetGUIProcessProgress is only
				' called after all four values have been read. The parameter must be Object()
				' {invokeId, percent, isCyclic, isPrivateFunc}.
				If GetProcessProgressParameters(aEventParameter, invokeId, procent, isCyclic, isPrivateFR) Then
					actx.SetGUIProcessProgress(invokeId, procent, isCyclic, isPrivateFR)
				End If
			Case GuiManEventType.Language
				actx.SetLanguage(CType(aEventParameter, Integer))
			Case GuiManEventType.ActionUpdate
				' The parameter must be an Object array with the button at index 1. Index 0 is
				' not used here.
				Dim auParams() As Object = CType(aEventParameter, Object())
				Dim auActionButton As ActionAreaButton = CType(auParams(1), ActionAreaButton)
				ActionUpdateGUI(auActionButton)

			Case GuiManEventType.RefreshGUI
				actx.UpdateGUIControl(True)

			Case GuiManEventType.UpdateGUI
				Me.UpdateGUIStates()

			Case GuiManEventType.SelectNode
				If (TypeOf aEventParameter Is String) Then
					Dim parameter As String = CStr(aEventParameter)
					' FunctionId:NodeId
					Dim functionNodeId() As String = parameter.Split(":"c)
					If (functionNodeId.Length >= 2) Then
						If (guiControl.FunctionId = functionNodeId(0)) Then
							If (functionNodeId(1) <> "") Then
								actx.SetGUISelectNode(functionNodeId(1))
							End If
						End If
					End If
				End If

		End Select
		Return Nothing

	End Function

	Private Sub PreDtmGUIEvent(ByVal aEvent As IGUIObserver.GuiManEventType, Optional ByVal aEventParameter As Object = Nothing)
	End Sub

	Private Sub DtmGUIEvent(ByVal aEvent As IGUIObserver.GuiManEventType, Optional ByVal aEventParameter As Object = Nothing)
		' A Static local in an instance method lives once per instance, so every call reuses
		' the same delegate object. EventIsQueued relies on that to recognise a RefreshGUI
		' that is already waiting in the queue.
		Static asyncGUIEventDelegate As GUISyncEventDelegate = AddressOf Me.DoDtmGUISyncEvent

		Dim guiControlAsyncEventQueue As CDelegateAsyncCallQueue = Me.m_AsyncCallQueue
		' The queue is Nothing once TerminateGUI has run, and from then on every event is
		' ignored.
		If guiControlAsyncEventQueue Is Nothing Then
			Return
		End If

		' The flag is set before the gate below so that the constructor event itself can pass.
		' DoDtmGUISyncEvent then overwrites it with the real result of InitGUIControl.
		If (aEvent = GuiManEventType.GuiConstructor) Then
			Me.m_GuiControlState.IsInitialized = True
		End If

		' Until the control is initialised, only GuiConstructor and GuiExit get through; every
		' other event is silently dropped.
		If ((Me.m_GuiControlState.IsInitialized = False) AndAlso (aEvent <> GuiManEventType.GuiExit)) Then
			Return
		End If

		Me.PreDtmGUIEvent(aEvent, aEventParameter)

		' Some events may not be queued and have to be forced to use the async queue instead.
		' Otherwise, the FDT EAI will crash. See 68035 for the call stack and further explanations.
		' In some cases we try to avoid, that multiple RefreshGUI events are queued, for example
		' if the NodeSelection is changed by DoubleClick. We don't want to refresh the GUI twice
		If ((m_DtmGuiEvents.IsForcedAsyncRequired(aEvent)) OrElse _
			 (guiControlAsyncEventQueue.MarshalRequired)) Then

			Dim eventParameter() As Object = New Object() {aEvent, aEventParameter}
			' RefreshGUI is coalesced. If an identical {RefreshGUI, parameter} entry is
			' already queued, this one is dropped. Otherwise it is queued with a latency of 50
			' so that refreshes arriving close together can merge into one.
			If aEvent = IGUIObserver.GuiManEventType.RefreshGUI Then
				If guiControlAsyncEventQueue.EventIsQueued(asyncGUIEventDelegate, eventParameter) Then
					Return
				Else
					guiControlAsyncEventQueue.QueueLatency = 50
				End If
			End If

			guiControlAsyncEventQueue.QueueSubDelegate(asyncGUIEventDelegate, eventParameter)
			' The latency is set back to 0 after every enqueue, so only the RefreshGUI entry
			' gets the delay and later events are queued without it.
			guiControlAsyncEventQueue.QueueLatency = 0

		Else
			' Earlier queued events are flushed before the direct call, so they are not
			' overtaken by this one and the GUI sees events in the order they were raised.
			guiControlAsyncEventQueue.Flush()
			Me.DoDtmGUISyncEvent(aEvent, aEventParameter)

		End If

	End Sub


	Private Function DtmSyncGUIEvent(ByVal aEvent As IGUIObserver.GuiManEventType, ByVal aEventParameter As Object) As Object
		Static syncGUIEventDelegate As GUISyncEventDelegate = AddressOf Me.DoDtmGUISyncEvent

		Dim syncEventcalls As CDelegateSyncCallQueue = Me.m_SyncCallQueue
		Dim asyncEventcalls As CDelegateAsyncCallQueue = Me.m_AsyncCallQueue
		' After TerminateGUI both queues are Nothing and Nothing is returned. InitializeGUI
		' and ExitGUI treat a Nothing result as failure.
		If syncEventcalls Is Nothing OrElse asyncEventcalls Is Nothing Then
			Return Nothing
		End If

		' Some events may not be queued and have to be forced to use the async queue instead.
		' Otherwise, the FDT EAI will crash. See 68035 for the call stack and further explanations.
		If ((m_DtmGuiEvents.IsForcedAsyncRequired(aEvent)) OrElse _
		 (syncEventcalls.MarshalRequired)) Then
			' First, flush the GUI event queue to avoid concurrent access.
			asyncEventcalls.FlushSynchronized()
			Return syncEventcalls.InvokeSynchronizeThread(syncGUIEventDelegate, New Object() {aEvent, aEventParameter})

		Else
			asyncEventcalls.Flush()
			Return Me.DoDtmGUISyncEvent(aEvent, aEventParameter)

		End If

	End Function


	Public Function InitializeGUI() As Boolean
		' A remote GUI is constructed through the queue and its result is not awaited. A local
		' GUI is constructed synchronously, and a Nothing or False result aborts
		' initialisation.
		If (Me.m_DataServer.IsRemote) Then
			' The renote application may receive the render event
			Me.m_Tracer.ReportMessage("CDtmGui.InitializeGUI: IsRemote=True", ITracer.RTSeverity.TraceInformation)
			Me.DtmGUIEvent(IGUIObserver.GuiManEventType.GuiConstructor)
		Else
			' The local GUI must be initialized synchroneously
			Me.m_Tracer.ReportMessage("CDtmGui.InitializeGUI: IsRemote=False", ITracer.RTSeverity.TraceInformation)

			Dim result As Object
			result = Me.DtmSyncGUIEvent(IGUIObserver.GuiManEventType.GuiConstructor, Nothing)
			If result Is Nothing Then
				Return False
			End If

			Dim isInitSuccess As Boolean = DirectCast(result, Boolean)
			If Not isInitSuccess Then
				Return False
			End If
		End If

		' MalFDT5 / M_4/2
		If Not (Me.m_GuiControlState.LockData(Me.m_DataState)) Then
			Me.DtmGUIEvent(IGUIObserver.GuiManEventType.Lock, Nothing)
		End If


		'MalFDT5 Zwischenlösung
		Me.DtmGUIEvent(GuiManEventType.UpdateGUI, Nothing)

		'============
		' Das aSender-Objekt muss als IGUIColleague verkapselt sein.
		' der Ergibnisrückgabewert zeigt den Status des Aufrufs an.
		' Bei korrekter Initialisierung ist der Rückgabewert True
		' ============
		If (Me.m_DataServer.Communicator.IsFdtCommunication) Then
			' GUI-Colleague beim GUI-Mediator registrieren
			Me.m_DataServer.RegisterGuiObserver(IGUIObserver.eControlingContext.CommunicationCtl, Me)
		End If

		' InitGUI is sent only after the GUIControl observer registration succeeds. If
		' registration fails, False is returned and InitGUI is never sent.
		If Not Me.m_DataServer.RegisterGuiObserver(IGUIObserver.eControlingContext.GUIControl, Me) Then
			Return False
		Else
			Me.DtmGUIEvent(IGUIObserver.GuiManEventType.InitGUI, Nothing)
			Return True
		End If

	End Function


	Public Function ExitGUI() As Boolean
		' Disallow FinalPrepareToRelease adds - if the close request is generated by the
		' action area buttons, because in the FDT environment, the AllowFinalPrepareToRelease
		' is called at a later time. During this delay (and, because the AllowFinalPrepare...
		' function is not called from the ControlFrame) other FDT functions could be called,
		' what would result in illegal operations.
		' Additionally, allowing the FinalPrepare, releases the barrier for GUI updates - which
		' is needed by operations from ContolFrame only.
		' Of course, in the MIDETRA DTM runtime, the close functions will be called by the control
		' frame.

		If (Me.m_DataServer.IsRemote) Then
			'Disallow the final prepare on closing - until FDT allows it explicitly
			Dim actx As CDtmActiveXInterface = Me.m_GuiControlState.ActiveXInterface
			If (actx IsNot Nothing) Then
				actx.AllowFinalPrepareToRelease(False)
			End If

			Me.DtmGUIEvent(IGUIObserver.GuiManEventType.GuiExit, Me.m_GuiControlState.GuiControl.InvokeId)

			'MalFDT5 / M_4/5
			Return True
		Else
			Dim result = Me.DtmSyncGUIEvent(GuiManEventType.GuiExit, Me.m_GuiControlState.GuiControl.InvokeId)
			If (result Is Nothing) Then
				Return False
			End If
			Return DirectCast(result, Boolean)
		End If
	End Function


	' Setzt alle statischen Informationen in das GUI
	Public Sub UpdateGUIStates()
		' Init the Connectionstate on going online
		Me.DoDtmGUISyncEvent(GuiManEventType.ConnectionState)
		' These calls go straight to DoDtmGUISyncEvent, bypassing the call queues and the gate
		' in DtmGUIEvent. Each call still returns Nothing if the control is not initialised.
		Me.DoDtmGUISyncEvent(GuiManEventType.CommunicationInProgress)

		Me.DoDtmGUISyncEvent(GuiManEventType.DataSourceState)
		Me.DoDtmGUISyncEvent(GuiManEventType.InstanceDataSetState)
		Me.DoDtmGUISyncEvent(GuiManEventType.CommunicationState)
		Me.DoDtmGUISyncEvent(GuiManEventType.DeviceDiagnosisState)

		Dim role As UserRoleStates = Me.m_Mirror.UserRole
		Dim level As Integer = Me.m_Mirror.UserLevel

		Me.DoDtmGUISyncEvent(GuiManEventType.UserLevel, New Integer() {CInt(role), level})
	End Sub


	''' <summary>
	''' Offline and the online states return False. Offline device states and dataset states
	''' return True, and any other state returns False.
	''' </summary>
	Public Function IsDatasetDataSource(ByVal aDataSourceState As DataSourceStates) As Boolean
		Select Case aDataSourceState
			Case DataSourceStates.Offline
				Return False
			Case DataSourceStates.DeviceOnline
				Return False
			Case DataSourceStates.DeviceOnlineChanges
				Return False
			Case DataSourceStates.DeviceOnlineChangesLocked
				Return False
			Case DataSourceStates.DeviceOffline
				Return True
			Case DataSourceStates.DeviceOfflineChanges
				Return True
			Case DataSourceStates.DeviceOfflineChangesLocked
				Return True
			Case DataSourceStates.DatasetOfflineChanges
				Return True
			Case DataSourceStates.DatasetOfflineChangesLocked
				Return True
			Case Else
				Return False
		End Select
	End Function


	Public Sub ActionUpdateGUI(ByVal aActionAreaButton As ActionAreaButton)
		Me.m_Tracer.ReportMessage("CDtmDataModel.ActionUpdateGUI", ITracer.RTSeverity.TraceInformation)

		Select Case aActionAreaButton
			' OK, None and Yes apply the changes and then close with the action-area flag set.
			' Apply applies without closing, and all other buttons are ignored.
			Case ActionAreaButton.OK, ActionAreaButton.None, ActionAreaButton.Yes
				' MalFDT5_Device: 
				' Wurde ein OK durchgeführt, wird gleich noch ein closeRequest
				' der FDT übergeben, der den Schließvorgang einleitet...

				'MSR FDT1=208
				'Doch empfehlenswerte Abbruchstrategie:
				'OK --> Benutzer wollte die neue Parametrierung des Geräts.

				If Me.ApplyToDataSourceRequest(aActionAreaButton) Then
					Me.CloseRequest(True)

				End If

			Case ActionAreaButton.Apply
				Me.ApplyToDataSourceRequest(aActionAreaButton)

			Case Else
		End Select

	End Sub


	Public Function OpenDTMFunctionNode(ByVal aFunctionId As String, ByVal aNodeId As String) As Boolean
		Return OpenRequest(aFunctionId, aNodeId)
	End Function


	Public Function ApplyToDataSourceRequest(ByVal aActionAreaButton As ActionAreaButton) As Boolean
		Dim guiControl As IGUIControl = Me.m_GuiControlState.GuiControl
		' Bei Apply Aufruf durch FDT, kann die DTM nochnicht antworten
		' Die asynchrone Weiterverarbeitung kommt jetzt nicht mehr nach der 
		' unten gerufenen Funktion, weil das Element gelöscht wird
		' Daher muss hier ein Check vorgenommen werden
		If guiControl Is Nothing Then
			Return True
		End If

		'MalFDT5 Zweck der folgenden Zeile?
		DtmGUIEvent(IGUIObserver.GuiManEventType.UpdateAll, Nothing)
		' While another party holds the lock, nothing is applied, but True is returned so that
		' closing can continue.
		If Me.m_DataState.IsForeignLocked Then
			Return True
		End If

		Dim env As IGUIAppEnvironment = Me.m_Mirror.Environment

		Dim paramstate As ParameterState = guiControl.GetGUIDataSetState
		' The dataset is valid only if the ValidParameter bit is set in the parameter state.
		Dim datasetHasValidParameter As Boolean = ((paramstate And ParameterState.ValidParameter) > 0)
		Dim datasetModifiedByGui As Boolean = Me.m_Mirror.IsDatasetModifiedByGui(guiControl.InvokeId, guiControl.FunctionId)

		Dim dialogAnswer As DialogResult = DialogResult.None
		Select Case aActionAreaButton
			' Yes and Apply skip the question and leave the answer at None. The block below
			' then asks for confirmation only for a modified, invalid dataset; in every other
			' case the answer becomes Yes and the data is applied.
			Case ActionAreaButton.Yes, ActionAreaButton.Apply
			Case Else
				If Not datasetModifiedByGui Then
					dialogAnswer = DialogResult.Ignore
				ElseIf IsDeviceDataSource() Then
					'MalFDT5_Device
					' Das Modelle sind beide im DTM, deshalb nie nachfragen
					' da kein Kontoksverlust
					dialogAnswer = DialogResult.Ignore
				ElseIf datasetHasValidParameter Then
					' MSR 514
					dialogAnswer = env.DisplayMessage(Me.m_DataServer.GetLanguageText("GuiMsgApplyToDataSource"), _
							Nothing, _
							MessageBoxButtons.YesNoCancel, _
							MessageBoxIcon.Warning, _
							MessageBoxDefaultButton.Button1, _
							Nothing, _
							Nothing)

				Else
					' For an invalid dataset the default button is No, so confirming with
					' Enter does not apply it.
					dialogAnswer = env.DisplayMessage(Me.m_DataServer.GetLanguageText("GuiMsgApplyInvalidToDataSource"), Nothing, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, Nothing, Nothing)
				End If
		End Select

		If (dialogAnswer = DialogResult.None) Then
			' MSR 540

			If (datasetModifiedByGui And (Not datasetHasValidParameter)) Then
				' However, modified dataset is invalid or CCtl is UserInteractive:
				dialogAnswer = env.DisplayMessage(Me.m_DataServer.GetLanguageText("GuiMsgInvalidApplyToDataSource"), Nothing, MessageBoxButtons.OKCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, Nothing, Nothing)
			Else
				' No modification:
				dialogAnswer = DialogResult.Yes
			End If
		End If


		' Ignore, OK, Yes and No all return True. Cancel, or any other answer, returns False,
		' which keeps the window open because ActionUpdateGUI closes only on True.
		Select Case dialogAnswer
			Case DialogResult.Ignore
				Return True
			Case DialogResult.OK, DialogResult.Yes
				'MalFDT5 Zwischenlösung

				Me.DoApplyToDataSource()
				Return True
			Case DialogResult.No
				Me.UndoChanges()
				Return True
			Case Else
				Return False
		End Select

	End Function

	Public Function GUIEvent(ByVal aEvent As IGUIObserver.GuiManEventType, Optional ByVal aEventParameter As Object = Nothing) As Boolean Implements IGUIObserver.GUIEvent
		' Always returns True, even when the event is dropped by the gate or the queue.
		DtmGUIEvent(aEvent, aEventParameter)
		Return True
	End Function

	' MalFDT5
	' Funktion wird beim Starten der DTM vor dem Initialisieren des 
	' neuen Managers vom GUI-Daemon geholt um die Assemblies anch 
	' der Deserialisierung auch auf der Client-Seite auflösen zu 
	' können
	Public Function AssemblyResolve(ByVal astrAssemblyString As String) As System.Reflection.Assembly Implements IGUIObserver.AssemblyResolve
		Return CRemoteLoader.AssemblyResolve(Me.m_Mirror.Environment.ApplicationPath, astrAssemblyString)
	End Function

#End Region

	Public Function Release() As Integer
		Return 0
	End Function

	Public ReadOnly Property InvokeId() As String Implements IGUIObserver.InvokeId
		Get
			Return Me.m_GuiControlState.GuiControl.InvokeId
		End Get
	End Property

	Public ReadOnly Property FunctionId() As String Implements IGUIObserver.FunctionId
		Get
			Return Me.m_GuiControlState.GuiControl.FunctionId
		End Get
	End Property

End Class

#End Region
