#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CDtmGuiTests.vb
'
'=============================================================================

#End Region

#Region " CDtmGuiTests "

' Jobs 1 to 11 of shared/JOBS.md, started as the frame and the business layer start them
Public Class CDtmGuiTests

#Region " Jobs "

	''' <summary>
	''' Runs once with a local and once with a remote data server. With the connection online, Init
	''' must succeed and show Function1 and the DeviceOnlineChanges data source. It must take the
	''' data lock for the invoke id that CTestHost.Init passes ("Invoke1") and register the GUI as
	''' the only GUIControl observer, which Single checks because it throws for none or several.
	''' </summary>
	<Theory(), InlineData(False), InlineData(True)> _
	Public Sub InitOpensTheGui(ByVal aIsRemote As Boolean)
		Using host As New CTestHost
			host.DataServer.IsRemote = aIsRemote
			host.DataServer.CommState = ConnectionStates.Online
			Assert.True(host.Init())
			Assert.Equal("Function: Function1", host.Shown("Function"))
			Assert.Equal("DataSource: DeviceOnlineChanges", host.Shown("DataSource"))
			Assert.Equal("Invoke1", host.DataServer.LockHolder)
			Assert.Same(host.Gui, host.DataServer.Observers(IGUIObserver.eControlingContext.GUIControl).Single)
		End Using
	End Sub

	''' <summary>
	''' AllowFinalPrepareToRelease is sent before ExitGUI. The control ends up with the release
	''' allowed only when the server is local, as the assertion on Not aIsRemote demands.
	''' </summary>
	<Theory(), InlineData(False), InlineData(True)> _
	Public Sub ExitGUIClosesTheGui(ByVal aIsRemote As Boolean)
		Using host As New CTestHost
			host.DataServer.IsRemote = aIsRemote
			host.Init()
			host.Send(GuiManEventType.AllowFinalPrepareToRelease)
			Assert.True(host.Gui.ExitGUI())
			Assert.Equal(Not aIsRemote, host.ActiveX.FinalPrepareToReleaseAllowed)
			' After the exit, a Language event must change nothing, so the Language text stays
			' empty. The same value shows as de-DE in the tests where the GUI is still running.
			host.Send(GuiManEventType.Language, 1031)
			Assert.Equal("", host.Shown("Language"))
		End Using
	End Sub

	''' <summary>
	''' With FDT communication on, Init adds exactly one CommunicationCtl observer. TerminateGUI,
	''' called with the invoke id Init used, must free the lock, empty both observer contexts and
	''' leave OnTerminateGUI(False, Invoke1) as the server's last call.
	''' </summary>
	<Fact()> _
	Public Sub TerminateGUIUnlocksDeregistersAndIgnoresLaterEvents()
		Using host As New CTestHost
			host.DataServer.IsFdtCommunication = True
			host.Init()
			Assert.Equal(1, host.DataServer.Observers(IGUIObserver.eControlingContext.CommunicationCtl).Count)
			host.Gui.TerminateGUI("Invoke1")
			Assert.Null(host.DataServer.LockHolder)
			Assert.Empty(host.DataServer.Observers(IGUIObserver.eControlingContext.CommunicationCtl))
			Assert.Empty(host.DataServer.Observers(IGUIObserver.eControlingContext.GUIControl))
			Assert.Equal("OnTerminateGUI(False, Invoke1)", host.DataServer.Calls.Last)
			' GUIEvent is called on the terminated GUI directly rather than through the server. An
			' empty Language text after the Pump therefore shows that the GUI itself drops events
			' after termination.
			host.Gui.GUIEvent(GuiManEventType.Language, 1031)
			host.Pump()
			Assert.Equal("", host.Shown("Language"))
		End Using
	End Sub

	''' <summary>
	''' All steps share one host. Each Send makes the GUI read a state, from the server or from the
	''' event parameter, and show it in the control named for it. Shown reads that control's Text.
	''' </summary>
	<Fact()> _
	Public Sub StatesAreShown()
		Using host As New CTestHost
			host.Init()
			Dim server As CGUIDataServerStandIn = host.DataServer
			server.CommState = ConnectionStates.Online
			server.CommunicationInProgressState = CommunicationInProgressStates.CommunicationInProgress
			server.IsForeignLocked = True
			server.InstanceDataSetState = MIDETRA.DTM.Model.DataBinding.ParameterState.ValidParameter
			server.DeviceState = IGUIDataServer.DT_DeviceState.NotGood
			server.UserRole = UserRoleStates.Maintenance
			server.UserLevel = 3
			host.Send(GuiManEventType.ConnectionState)
			Assert.Equal("Connection: Online", host.Shown("Connection"))
			host.Send(GuiManEventType.CommunicationInProgress)
			Assert.Equal("CommunicationInProgress: CommunicationInProgress", host.Shown("CommunicationInProgress"))
			' An explicit False parameter shows NoCommunication, although the server's state set
			' above is still CommunicationInProgress.
			host.Send(GuiManEventType.CommunicationInProgress, False)
			Assert.Equal("CommunicationInProgress: NoCommunication", host.Shown("CommunicationInProgress"))
			' Online plus a foreign lock give DeviceOnlineChangesLocked.
			' DataSourceStateFollowsConnectionAndForeignLock checks all four combinations.
			host.Send(GuiManEventType.DataSourceState)
			Assert.Equal("DataSource: DeviceOnlineChangesLocked", host.Shown("DataSource"))
			host.Send(GuiManEventType.InstanceDataSetState)
			Assert.Equal("InstanceDataSet: ValidParameter", host.Shown("InstanceDataSet"))
			host.Send(GuiManEventType.DeviceDiagnosisState)
			Assert.Equal("DeviceDiagnosis: Fault", host.Shown("DeviceDiagnosis"))
			' The array holds role, then level, and is shown as given, not as the server's
			' Maintenance 3. UpdateGUI below brings the server's values back.
			host.Send(GuiManEventType.UserLevel, New Integer() {UserRoleStates.Administrator, 5})
			Assert.Equal("UserLevel: Administrator 5", host.Shown("UserLevel"))
			host.Send(GuiManEventType.CommunicationState)
			Assert.Equal("FdtCommunication: False", host.Shown("FdtCommunication"))

			server.CommState = ConnectionStates.Offline
			' UpdateGUI rereads the server, so both Connection and UserLevel follow the server
			' again: Offline and Maintenance 3.
			host.Send(GuiManEventType.UpdateGUI)
			Assert.Equal("Connection: Offline", host.Shown("Connection"))
			Assert.Equal("UserLevel: Maintenance 3", host.Shown("UserLevel"))
			server.IsForeignLocked = False
			' The paint count is taken just before ValidateGUI. ValidateGUI must reread the data
			' source, now offline and unlocked, and repaint exactly once.
			Dim paints As Integer = host.Paints
			host.Send(GuiManEventType.ValidateGUI)
			Assert.Equal("DataSource: DeviceOfflineChanges", host.Shown("DataSource"))
			Assert.Equal(paints + 1, host.Paints)
		End Using
	End Sub

	''' <summary>
	''' A foreign lock at Init shows Locked and leaves the lock unheld. Once the foreign lock is
	''' gone, Unlock lets the GUI take the lock for Invoke1. HardwareLock shows Locked again, and
	''' TerminateGUI at the end frees the lock.
	''' </summary>
	<Fact()> _
	Public Sub DataIsLockedAndUnlocked()
		Using host As New CTestHost
			host.DataServer.IsForeignLocked = True
			host.Init()
			Assert.Equal("Lock: Locked", host.Shown("Lock"))
			Assert.Null(host.DataServer.LockHolder)
			host.DataServer.IsForeignLocked = False
			host.Send(GuiManEventType.Unlock)
			Assert.Equal("Lock: Unlocked", host.Shown("Lock"))
			Assert.Equal("Invoke1", host.DataServer.LockHolder)
			host.Send(GuiManEventType.HardwareLock)
			Assert.Equal("Lock: Locked", host.Shown("Lock"))
			' With the answer set to Yes, ShowLockMessage must record a LockAfterForeignUnlock
			' message and end Unlocked. UnlockThatCannotLockAgainAsksOnce covers the No answer.
			host.DataServer.MessageAnswer = DialogResult.Yes
			host.Send(GuiManEventType.ShowLockMessage)
			Assert.Contains("DisplayMessage(Dtm.Dialog.LockAfterForeignUnlock)", host.DataServer.Calls)
			Assert.Equal("Lock: Unlocked", host.Shown("Lock"))
			host.Gui.TerminateGUI("Invoke1")
			Assert.Null(host.DataServer.LockHolder)
		End Using
	End Sub

	<Fact()> _
	Public Sub DeviceCommunicationFeedbackIsShown()
		Using host As New CTestHost
			host.Init()
			' The parameter is an id made of invoke id and a suffix, plus two flags. The following
			' Invoke2 event, whose last flag is False, still leaves Continued shown.
			host.Send(GuiManEventType.CyclicRefresh, New Object() {"Invoke1.7", True, True})
			Assert.Equal("CyclicRefresh: Continued", host.Shown("CyclicRefresh"))
			host.Send(GuiManEventType.CyclicRefresh, New Object() {"Invoke2.7", True, False})
			Assert.Equal("CyclicRefresh: Continued", host.Shown("CyclicRefresh"))
			Dim paints As Integer = host.Paints
			' EndCyclicRefresh must cause exactly one repaint, counted by the Paint handler in
			' CTestHost.
			host.Send(GuiManEventType.EndCyclicRefresh)
			Assert.Equal(paints + 1, host.Paints)
			host.Send(GuiManEventType.DoneReadNodeParameter, New Object() {"Invoke1.1", True})
			Assert.Equal("Parameter: Read", host.Shown("Parameter"))
			' A False success flag shows "Node written failed" and must also be traced. Traced is
			' the text collected by the trace listener that CTestHost adds.
			host.Send(GuiManEventType.DoneWriteNodeParameter, New Object() {"Invoke1.2", False})
			Assert.Equal("Parameter: Node written failed", host.Shown("Parameter"))
			Assert.Contains("SetGUIDoneWriteNodeParameter returned False", host.Traced)
			host.Send(GuiManEventType.StartWriteParameter)
			Assert.Equal("Parameter: Writing", host.Shown("Parameter"))
			' A parameter write done for an Invoke2 id with True is still shown as Written.
			host.Send(GuiManEventType.DoneWriteParameter, New Object() {"Invoke2.3", True})
			Assert.Equal("Parameter: Written", host.Shown("Parameter"))
			' The second array item, 42, becomes the progress bar value. The following event,
			' whose parameter is not an array, must neither fail nor change that value.
			host.Send(GuiManEventType.ProcessProgress, New Object() {"Invoke1", 42, False, False})
			host.Send(GuiManEventType.ProcessProgress, "not an array")
			Assert.Equal(42, DirectCast(host.ActiveX.Controls("Progress"), ProgressBar).Value)
		End Using
	End Sub

	<Fact()> _
	Public Sub CommandsFromAnotherThreadRunOnTheControlsThread()
		Using host As New CTestHost
			host.Init()
			' The events are sent from a worker thread. After Join the Language text is still
			' empty, so the GUI only queued them for the control's thread; Pump then lets that
			' thread run them.
			Dim sender As New System.Threading.Thread( _
				Sub()
					host.DataServer.SendGUIEvent(IGUIObserver.eControlingContext.GUIControl, GuiManEventType.Disable)
					host.DataServer.SendGUIEvent(IGUIObserver.eControlingContext.GUIControl, GuiManEventType.Language, 1031)
					' The parameter names function and node separated by a colon. Only the node
					' part, Node7, is shown.
					host.DataServer.SendGUIEvent(IGUIObserver.eControlingContext.GUIControl, GuiManEventType.SelectNode, "Function1:Node7")
					host.DataServer.SendGUIEvent(IGUIObserver.eControlingContext.GUIControl, GuiManEventType.UpdateAll)
					host.DataServer.SendGUIEvent(IGUIObserver.eControlingContext.GUIControl, GuiManEventType.AllowFinalPrepareToRelease)
				End Sub)
			sender.Start()
			sender.Join()
			Assert.Equal("", host.Shown("Language"))
			host.Pump()
			Assert.False(host.ActiveX.Enabled)
			Assert.Equal("Language: de-DE", host.Shown("Language"))
			Assert.Equal("SelectedNode: Node7", host.Shown("SelectedNode"))
			Assert.True(host.ActiveX.FinalPrepareToReleaseAllowed)
			' The server is local here, so the release is allowed, and the last server call is a
			' close request for Invoke1.
			Assert.Equal("CloseActiveXControlRequest(Invoke1)", host.DataServer.Calls.Last)
			' Enable, sent through Send, turns the control back on.
			host.Send(GuiManEventType.Enable)
			Assert.True(host.ActiveX.Enabled)
		End Using
	End Sub

	<Fact()> _
	Public Sub RefreshGUISentCloseTogetherRefreshesOnce()
		Using host As New CTestHost
			host.Init()
			' This first Pump lets the paints caused by Init finish before the count is taken.
			host.Pump()
			Dim paints As Integer = host.Paints
			' Three RefreshGUI events sent without pumping in between must merge into a single
			' paint once the control's thread runs.
			For count As Integer = 1 To 3
				host.DataServer.SendGUIEvent(IGUIObserver.eControlingContext.GUIControl, GuiManEventType.RefreshGUI)
			Next
			host.Pump()
			Assert.Equal(paints + 1, host.Paints)
		End Using
	End Sub

	<Fact()> _
	Public Sub ActionAreaButtonsApplyAndClose()
		Using host As New CTestHost
			host.Init()
			' On an unmodified dataset, OK only asks the frame to close and marks the close as
			' coming from the action area.
			host.Send(GuiManEventType.ActionUpdate, New Object() {Nothing, ActionAreaButton.OK})
			Assert.Equal({"CloseActiveXControlRequest(Invoke1)"}, host.DataServer.Calls)
			Assert.True(host.ActiveX.CloseRequestedByActionArea)
			host.DataServer.Calls.Clear()
			' Yes stops recording, marks the Function1 dataset modified, requests the save and
			' then the close, in that order. Apply saves without closing, so DoSaveRequest is its
			' last call.
			host.Gui.ActionUpdateGUI(ActionAreaButton.Yes)
			Assert.Equal({"StopRecording(Invoke1)", "UpdateDataSetModified(Function1)", "DoSaveRequest()", "CloseActiveXControlRequest(Invoke1)"}, host.DataServer.Calls)
			host.DataServer.Calls.Clear()
			host.Gui.ActionUpdateGUI(ActionAreaButton.Apply)
			Assert.Equal("DoSaveRequest()", host.DataServer.Calls.Last)
		End Using
	End Sub

	<Fact()> _
	Public Sub OpenDTMFunctionNodeSelectsTheNodeOrAsksTheFrame()
		Using host As New CTestHost
			host.Init()
			' The function name is matched to Function1 despite its surrounding spaces, and the
			' node is selected in this GUI. Null names give False. Another function goes to the
			' frame as OpenActiveXControlRequest and still gives True.
			Assert.True(host.Gui.OpenDTMFunctionNode(" Function1 ", "Node3"))
			Assert.Equal("SelectedNode: Node3", host.Shown("SelectedNode"))
			Assert.False(host.Gui.OpenDTMFunctionNode(Nothing, Nothing))
			Assert.True(host.Gui.OpenDTMFunctionNode("Function2", "Node4"))
			Assert.Equal("OpenActiveXControlRequest(Function2, Node4)", host.DataServer.Calls.Last)
			' This starts True, so the assertion can only pass if the call on the other thread
			' returned False. That call must also leave Node3 selected.
			Dim fromOtherThread As Boolean = True
			Dim caller As New System.Threading.Thread(Sub() fromOtherThread = host.Gui.OpenDTMFunctionNode("Function1", "Node5"))
			caller.Start()
			caller.Join()
			Assert.False(fromOtherThread)
			Assert.Equal("SelectedNode: Node3", host.Shown("SelectedNode"))
		End Using
	End Sub

	<Fact()> _
	Public Sub ColleagueUpdateThroughTheMediatorRefreshesTheGui()
		Using host As New CTestHost
			host.Init()
			Dim colleague As MIDETRA.DTM.GUI.Pattern.Mediator.IGUIColleague = New MIDETRA.DTM.GUI.Pattern.Mediator.CGUILessColleague
			' The CGUILessColleague Mediator setter calls AddColleague on host.ActiveX, which
			' becomes its mediator. An UpdateGUI event from that colleague must then repaint the
			' control once.
			colleague.Mediator = host.ActiveX
			host.Pump()
			Dim paints As Integer = host.Paints
			host.ActiveX.UpdateColleagues(colleague, New MIDETRA.DTM.GUI.Pattern.Mediator.CGUIEventData(MIDETRA.DTM.GUI.Pattern.Mediator.CGUIEventData.eEventId.UpdateGUI))
			host.Pump()
			Assert.Equal(paints + 1, host.Paints)
		End Using
	End Sub

	<Fact()> _
	Public Sub IsDatasetDataSourceTellsTheDatasetStates()
		Using host As New CTestHost
			host.Init()
			Dim datasetStates As New List(Of String)
			' Each DataSourceStates value is tried, in the order Enum.GetValues returns them.
			' Exactly the five listed states must count as dataset sources, in that order, and
			' every other value must give False.
			For Each state As DataSourceStates In [Enum].GetValues(GetType(DataSourceStates))
				If host.Gui.IsDatasetDataSource(state) Then
					datasetStates.Add(state.ToString)
				End If
			Next
			Assert.Equal({"DeviceOffline", "DeviceOfflineChanges", "DeviceOfflineChangesLocked", "DatasetOfflineChanges", "DatasetOfflineChangesLocked"}, datasetStates)
		End Using
	End Sub

	<Fact()> _
	Public Sub AssemblyResolveFindsAnAssemblyByName()
		Using host As New CTestHost
			host.Init()
			Dim own As System.Reflection.Assembly = GetType(CDtmGui).Assembly
			' The full name of the assembly holding CDtmGui must resolve to that same loaded
			' assembly. An unknown name gives Nothing rather than an exception.
			Assert.Same(own, host.Gui.AssemblyResolve(own.FullName))
			Assert.Null(host.Gui.AssemblyResolve("No.Such.Assembly, Version=1.0.0.0"))
		End Using
	End Sub

#End Region

#Region " Rules the jobs rest on "

	<Fact()> _
	Public Sub DataSourceStateFollowsConnectionAndForeignLock()
		Using host As New CTestHost
			host.Init()
			For Each online As Boolean In {False, True}
				For Each locked As Boolean In {False, True}
					' UpdateGUI rereads both settings. For example, offline and locked give
					' "DeviceOfflineChanges" & "Locked", which is DeviceOfflineChangesLocked.
					host.DataServer.CommState = If(online, ConnectionStates.Online, ConnectionStates.Offline)
					host.DataServer.IsForeignLocked = locked
					host.Send(GuiManEventType.UpdateGUI)
					Dim expected As String = If(online, "DeviceOnlineChanges", "DeviceOfflineChanges") & If(locked, "Locked", "")
					Assert.Equal("DataSource: " & expected, host.Shown("DataSource"))
				Next
			Next
		End Using
	End Sub

	''' <summary>
	''' The DeviceState getter of this server always throws and its setter drops the value, so every
	''' read of the device state fails from Init on.
	''' </summary>
	Private Class CUnreadableDeviceServer
		Inherits CGUIDataServerStandIn

		Public Overrides Property DeviceState As Integer
			Get
				Throw New InvalidOperationException("no device")
			End Get
			Set(ByVal aValue As Integer)
			End Set
		End Property
	End Class

	<Fact()> _
	Public Sub DeviceStateIsMappedAndAnUnreadableOneShowsNoDevice()
		' NoDiagnosis is shown as NoDevice and NotInitialized as NoDiagnosis. The value 99, which
		' is not named in the mapping, also shows NoDiagnosis.
		Dim mapping As New Dictionary(Of Integer, String) From { _
			{IGUIDataServer.DT_DeviceState.Good, "Good"}, {IGUIDataServer.DT_DeviceState.NotGood, "Fault"}, _
			{IGUIDataServer.DT_DeviceState.FunctionCheck, "Check"}, {IGUIDataServer.DT_DeviceState.NeedsMaintenanceSoon, "Maintenance"}, _
			{IGUIDataServer.DT_DeviceState.OutOfSpecification, "OutOfSpecification"}, {IGUIDataServer.DT_DeviceState.NoDiagnosis, "NoDevice"}, _
			{IGUIDataServer.DT_DeviceState.NotInitialized, "NoDiagnosis"}, {99, "NoDiagnosis"}}
		Using host As New CTestHost
			host.Init()
			For Each deviceState As KeyValuePair(Of Integer, String) In mapping
				host.DataServer.DeviceState = deviceState.Key
				host.Send(GuiManEventType.DeviceDiagnosisState)
				Assert.Equal("DeviceDiagnosis: " & deviceState.Value, host.Shown("DeviceDiagnosis"))
			Next
		End Using
		' With the throwing server, the GUI must still show NoDevice after Init and report the
		' failure through the server's LogErrorMessage.
		Using host As New CTestHost(New CUnreadableDeviceServer)
			host.Init()
			Assert.Equal("DeviceDiagnosis: NoDevice", host.Shown("DeviceDiagnosis"))
			Assert.Contains("LogErrorMessage(Error setting device diagnosis)", host.DataServer.Calls)
		End Using
	End Sub

	''' <summary>
	''' The steps share one host and build on each other. The dataset stays modified from the second
	''' step on, and the instance dataset state is sent before each question so the GUI knows
	''' whether the dataset is valid.
	''' </summary>
	<Fact()> _
	Public Sub ApplyToDataSourceRequestAsksWhereTheDatasetIsModified()
		Using host As New CTestHost
			host.Init()
			Dim server As CGUIDataServerStandIn = host.DataServer
			' Unmodified: nothing asked, nothing applied
			Assert.True(host.Gui.ApplyToDataSourceRequest(ActionAreaButton.OK))
			Assert.Empty(server.Calls)
			' Modified and valid: asked, Yes applies
			server.IsDatasetModified = True
			server.InstanceDataSetState = MIDETRA.DTM.Model.DataBinding.ParameterState.ValidParameter
			host.Send(GuiManEventType.InstanceDataSetState)
			server.MessageAnswer = DialogResult.Yes
			Assert.True(host.Gui.ApplyToDataSourceRequest(ActionAreaButton.OK))
			' The question comes first. Yes then runs the same three calls as the Yes button: stop
			' recording, mark Function1 modified, request the save.
			Assert.Equal({"DisplayMessage(GuiMsgApplyToDataSource)", "StopRecording(Invoke1)", "UpdateDataSetModified(Function1)", "DoSaveRequest()"}, server.Calls)
			' Cancel keeps the GUI open
			server.Calls.Clear()
			server.MessageAnswer = DialogResult.Cancel
			host.Gui.ActionUpdateGUI(ActionAreaButton.OK)
			' Through ActionUpdateGUI, Cancel stops after the question, so no close request
			' follows.
			Assert.Equal({"DisplayMessage(GuiMsgApplyToDataSource)"}, server.Calls)
			' Modified and invalid: asked otherwise, No undoes
			server.InstanceDataSetState = MIDETRA.DTM.Model.DataBinding.ParameterState.None
			host.Send(GuiManEventType.InstanceDataSetState)
			server.Calls.Clear()
			server.MessageAnswer = DialogResult.No
			Assert.True(host.Gui.ApplyToDataSourceRequest(ActionAreaButton.OK))
			' With state None the dataset is invalid, so another message is asked. No restores
			' what was recorded for Invoke1 and still returns True.
			Assert.Equal({"DisplayMessage(GuiMsgApplyInvalidToDataSource)", "RestoreRecorded(Invoke1)"}, server.Calls)
			' Apply on an invalid dataset asks once more; Cancel applies nothing
			server.Calls.Clear()
			server.MessageAnswer = DialogResult.Cancel
			' Apply on an invalid dataset uses a third message and, with Cancel, returns False.
			Assert.False(host.Gui.ApplyToDataSourceRequest(ActionAreaButton.Apply))
			Assert.Equal({"DisplayMessage(GuiMsgInvalidApplyToDataSource)"}, server.Calls)
			' A foreign lock applies nothing and lets the GUI close
			server.Calls.Clear()
			server.IsForeignLocked = True
			' The dataset is still modified, but with the foreign lock no question is asked and
			' True is returned.
			Assert.True(host.Gui.ApplyToDataSourceRequest(ActionAreaButton.Yes))
			Assert.Empty(server.Calls)
		End Using
	End Sub

	<Fact()> _
	Public Sub ExitIsRefusedForAnotherInvokeIdAndDuringCommunication()
		Using host As New CTestHost
			host.Init()
			host.Send(GuiManEventType.GuiExit, "Invoke2")
			' The "TraceError: " prefix comes from the stub tracer. It passes the severity name to
			' Trace.WriteLine as the category, and Trace.WriteLine writes the category before the
			' message.
			Assert.Contains("TraceError: CDtmGui.DoDtmGUISyncEvent GuiManEventType.GuiExit: Not matching InvokeID {Invoke2}", host.Traced)
			host.Send(GuiManEventType.CommunicationInProgress, True)
			' ExitGUI is refused while communication is in progress. The Language event afterwards
			' shows the GUI kept running.
			Assert.False(host.Gui.ExitGUI())
			host.Send(GuiManEventType.Language, 1031)
			Assert.Equal("Language: de-DE", host.Shown("Language"))
		End Using
	End Sub

	<Fact()> _
	Public Sub InitializeGUIFailsWhenTheObserverIsRefused()
		Using host As New CTestHost
			host.Init()
			' Init has already registered the GUI as observer. A second InitializeGUI must return
			' False.
			Assert.False(host.Gui.InitializeGUI())
		End Using
	End Sub

	<Fact()> _
	Public Sub UnlockThatCannotLockAgainAsksOnce()
		Using host As New CTestHost
			host.Init()
			host.DataServer.IsForeignLocked = True
			host.DataServer.MessageAnswer = DialogResult.No
			' The foreign lock is still set and the answer is No. The server must see only the
			' single LockAfterForeignUnlock question, and the GUI still shows Unlocked.
			host.Send(GuiManEventType.Unlock)
			Assert.Equal({"DisplayMessage(Dtm.Dialog.LockAfterForeignUnlock)"}, host.DataServer.Calls)
			Assert.Equal("Lock: Unlocked", host.Shown("Lock"))
		End Using
	End Sub

#End Region

End Class

#End Region
