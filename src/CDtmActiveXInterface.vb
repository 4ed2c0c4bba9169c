#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CDtmActiveXInterface.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports System.ComponentModel
Imports System.Windows.Forms
Imports MIDETRA.DTM.GUI.Interface
Imports MIDETRA.DTM.GUI.Pattern.Mediator
Imports MIDETRA.DTM.Global.Tracing
Imports MIDETRA.DTM.Model.DataBinding

#End Region

#Region " CDtmActiveXInterface "

' Die ActiveX-Schnittstelle, die der FDT-Rahmen aufnimmt. Sie erzeugt das CDtmGui, zeigt die
' Zustände der DTM an und ist der Mediator des GUI.
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmActiveXInterface
	Inherits UserControl
	Implements IGUIControl, IGUIMediator

#Region " Data declarations "

	''' <summary>
	''' Created by Init. Until then, the DtmGui property returns Nothing.
	''' </summary>
	Private m_DtmGui As CDtmGui = Nothing
	''' <summary>
	''' Set by InitGUIControl. Cleared by ExitGUIControl only when exit is allowed.
	''' </summary>
	Private m_DataServer As IGUIDataServer = Nothing
	''' <summary>
	''' The id given to Init. IsValidCyclicRefreshId accepts a cyclic refresh id only if it starts
	''' with this id.
	''' </summary>
	Private m_InvokeId As String = String.Empty
	Private m_FunctionId As String = String.Empty
	Private m_CloseRequestedByActionArea As Boolean = False
	Private m_FinalPrepareToReleaseAllowed As Boolean = False
	''' <summary>
	''' Holds the state last passed to SetGUIConnenctionState. CDtmGuiState.IsOnline reads it
	''' through ConnectionState.
	''' </summary>
	Private m_ConnectionState As ConnectionStates = ConnectionStates.Offline
	''' <summary>
	''' ExitGUIControl refuses to exit while this is CommunicationInProgress.
	''' </summary>
	Private m_CommunicationInProgressState As CommunicationInProgressStates = CommunicationInProgressStates.NoCommunication
	''' <summary>
	''' Set by SetGUIInstanceDataSetState and returned by GetGUIDataSetState.
	''' </summary>
	Private m_InstanceDataSetState As ParameterState = ParameterState.None
	''' <summary>
	''' Colleagues of the mediator. AddColleague keeps duplicates out.
	''' </summary>
	Private m_Colleagues As New List(Of IGUIColleague)

	' Die Statusanzeige: ein Label je Zustand, von oben nach unten
	Private m_FunctionLabel As Label = Me.AddStatusControl(New Label With {.Name = "Function"})
	''' <summary>
	''' Each label's Name doubles as its caption, so ShowState writes text such as "Connection:
	''' Online".
	''' </summary>
	Private m_ConnectionLabel As Label = Me.AddStatusControl(New Label With {.Name = "Connection"})
	Private m_DataSourceLabel As Label = Me.AddStatusControl(New Label With {.Name = "DataSource"})
	Private m_InstanceDataSetLabel As Label = Me.AddStatusControl(New Label With {.Name = "InstanceDataSet"})
	Private m_DeviceDiagnosisLabel As Label = Me.AddStatusControl(New Label With {.Name = "DeviceDiagnosis"})
	Private m_CommunicationInProgressLabel As Label = Me.AddStatusControl(New Label With {.Name = "CommunicationInProgress"})
	Private m_FdtCommunicationLabel As Label = Me.AddStatusControl(New Label With {.Name = "FdtCommunication"})
	Private m_UserLevelLabel As Label = Me.AddStatusControl(New Label With {.Name = "UserLevel"})
	Private m_LanguageLabel As Label = Me.AddStatusControl(New Label With {.Name = "Language"})
	Private m_LockLabel As Label = Me.AddStatusControl(New Label With {.Name = "Lock"})
	Private m_SelectedNodeLabel As Label = Me.AddStatusControl(New Label With {.Name = "SelectedNode"})
	Private m_CyclicRefreshLabel As Label = Me.AddStatusControl(New Label With {.Name = "CyclicRefresh"})
	Private m_ParameterLabel As Label = Me.AddStatusControl(New Label With {.Name = "Parameter"})
	''' <summary>
	''' The bar keeps the WinForms default range of 0 to 100, which matches the clamp in
	''' SetGUIProcessProgress.
	''' </summary>
	Private m_ProgressBar As ProgressBar = Me.AddStatusControl(New ProgressBar With {.Name = "Progress"})

#End Region

#Region " Code for initialization and Release "

	' Der Start durch den Rahmen
	Public Function Init(ByVal aDataServer As IGUIDataServer, ByVal aInvokeId As String, ByVal aFunctionId As String) As Boolean
		' The ids are stored first, so InvokeId and FunctionId already return them while CDtmGui
		' is built and initialized.
		Me.m_InvokeId = aInvokeId
		Me.m_FunctionId = aFunctionId
		' Each call builds a new CDtmGui with a fresh method tracer and this control, and replaces
		' the reference held before.
		Me.m_DtmGui = New CDtmGui(aDataServer, New CMethodTracer, Me)
		' Init's result is exactly the result of InitializeGUI.
		Return Me.m_DtmGui.InitializeGUI()
	End Function

	Public ReadOnly Property DtmGui() As CDtmGui
		Get
			Return Me.m_DtmGui
		End Get
	End Property

	Public ReadOnly Property SynchronizeInvoke() As ISynchronizeInvoke
		Get
			' The control itself is the ISynchronizeInvoke, so calls marshalled through it run on
			' the thread that owns the control's handle.
			Return Me
		End Get
	End Property

	Public Function InitGUIControl(ByVal aDataServer As IGUIDataServer) As Boolean
		Me.m_DataServer = aDataServer
		' Returns True exactly when a data server was passed. Nothing is stored as well and gives
		' False.
		Return aDataServer IsNot Nothing
	End Function

	Public Sub InitGUIControlCompleted()
		' Shows the function id from Init, for example "Function: Parameterize" for the host
		' form's call.
		Me.ShowState(Me.m_FunctionLabel, Me.m_FunctionId)
	End Sub

	' Während der Kommunikation mit dem Gerät wird nicht beendet
	Public Function ExitGUIControl() As Boolean
		' The state checked is the one last set by SetGUICommunicationInProgressState. While it
		' says communication is in progress, the data server is kept and False is returned.
		If Me.m_CommunicationInProgressState = CommunicationInProgressStates.CommunicationInProgress Then
			Return False
		End If
		Me.m_DataServer = Nothing
		Return True
	End Function

	Public Sub AllowFinalPrepareToRelease(Optional ByVal aAllow As Boolean = True)
		' Calling with no argument allows the release, and passing False withdraws it.
		Me.m_FinalPrepareToReleaseAllowed = aAllow
	End Sub

	Public ReadOnly Property FinalPrepareToReleaseAllowed() As Boolean
		Get
			Return Me.m_FinalPrepareToReleaseAllowed
		End Get
	End Property

#End Region

#Region " Code for GUI calls "

	Public Sub GuiEnable()
		Me.Enabled = True
	End Sub

	Public Sub GuiDisable()
		' Disabling the UserControl also disables every status label and the progress bar inside
		' it.
		Me.Enabled = False
	End Sub

	Public Sub GuiLock()
		' Locking only changes the Lock label's text. The control stays enabled.
		Me.ShowState(Me.m_LockLabel, "Locked")
	End Sub

	Public Sub GuiUnLock()
		Me.ShowState(Me.m_LockLabel, "Unlocked")
	End Sub

	Public Sub ValidateGUIControl()
		' ValidateChildren raises validation on the child controls. Its Boolean result is not
		' passed on.
		Me.ValidateChildren()
	End Sub

	Public Sub DoApplyToDataSource()
		' Applying to the data source uses the same child validation as ValidateGUIControl.
		Me.ValidateChildren()
	End Sub

	Public Sub UpdateGUIControl(ByVal aForce As Boolean)
		' Refresh repaints at once, while Invalidate only marks the control for the next paint
		' cycle.
		If aForce Then
			Me.Refresh()
		Else
			Me.Invalidate()
		End If
	End Sub

	' Der zuletzt angezeigte Verbindungszustand
	Public ReadOnly Property ConnectionState() As ConnectionStates
		Get
			Return Me.m_ConnectionState
		End Get
	End Property

	Public Sub SetGUIConnenctionState(ByVal aConnectionState As ConnectionStates)
		' The state is stored before it is shown, so ConnectionState always matches the label.
		Me.m_ConnectionState = aConnectionState
		Me.ShowState(Me.m_ConnectionLabel, aConnectionState)
	End Sub

	Public Sub SetGUIDataSourceState(ByVal aDataSourceState As DataSourceStates)
		Me.ShowState(Me.m_DataSourceLabel, aDataSourceState)
	End Sub

	Public Sub SetGUIInstanceDataSetState(ByVal aInstanceDataSetState As ParameterState)
		Me.m_InstanceDataSetState = aInstanceDataSetState
		Me.ShowState(Me.m_InstanceDataSetLabel, aInstanceDataSetState)
		' After a new dataset state, the children are validated again.
		Me.ValidateChildren()
	End Sub

	Public Sub SetGUIDeviceDiagnosisState(ByVal aDeviceDiagnosisState As DeviceDiagnosisStates)
		Me.ShowState(Me.m_DeviceDiagnosisLabel, aDeviceDiagnosisState)
	End Sub

	Public Sub SetGUICommunicationInProgressState(ByVal aCommunicationInProgressState As CommunicationInProgressStates)
		Me.m_CommunicationInProgressState = aCommunicationInProgressState
		Me.ShowState(Me.m_CommunicationInProgressLabel, aCommunicationInProgressState)
	End Sub

	Public Sub SetGUICommunication(ByVal aIsFdtCommunication As Boolean)
		Me.ShowState(Me.m_FdtCommunicationLabel, aIsFdtCommunication)
	End Sub

	Public Sub SetGUIUserLevel(ByVal aUserRole As UserRoleStates, ByVal aUserLevel As Integer)
		' For example, role Maintenance with level 3 shows "UserLevel: Maintenance 3".
		Me.ShowState(Me.m_UserLevelLabel, aUserRole.ToString & " " & aUserLevel)
	End Sub

	Public Sub SetLanguage(ByVal aLcid As Integer)
		' The LCID is shown as a culture name, so 1033 gives "en-US". GetCultureInfo throws
		' CultureNotFoundException for an unknown LCID.
		Me.ShowState(Me.m_LanguageLabel, System.Globalization.CultureInfo.GetCultureInfo(aLcid).Name)
	End Sub

	Public Function GetGUIDataSetState() As ParameterState Implements IGUIControl.GetGUIDataSetState
		Return Me.m_InstanceDataSetState
	End Function

	Public Sub SetGUIProcessProgress(ByVal aInvokeId As String, ByVal aPercent As Short, ByVal aIsCyclic As Boolean, ByVal aIsPrivateFunction As Boolean)
		' ProgressBar.Value throws outside 0 to 100, so the percent is clamped first: -5 gives 0
		' and 150 gives 100.
		Me.m_ProgressBar.Value = Math.Max(0, Math.Min(100, CInt(aPercent)))
	End Sub

	Public Function IsValidCyclicRefreshId(ByVal aCyclicRefreshId As String) As Boolean
		' With invoke id "abc", the id "abc-7" is valid and "xabc" is not. A Nothing argument
		' throws.
		Return aCyclicRefreshId.StartsWith(Me.m_InvokeId)
	End Function

	Public Sub GuiCyclicRefresh(ByVal aCyclicRefreshContinued As Boolean, ByVal aCyclicRefreshId As String)
		' The control repaints at once, then the label shows "Continued" or "Ended".
		Me.Refresh()
		Me.ShowState(Me.m_CyclicRefreshLabel, If(aCyclicRefreshContinued, "Continued", "Ended"))
	End Sub

	Public Function SetGUIDoneReadNodeParameter(ByVal aInvokeId As String, ByVal aSuccess As Boolean) As Boolean
		' Each Done method shows its outcome and returns aSuccess unchanged, so a failed read
		' shows "Parameter: Read failed" and gives False.
		Return Me.ShowParameterResult("Read", aSuccess)
	End Function

	Public Function SetGUIDoneWriteNodeParameter(ByVal aInvokeId As String, ByVal aSuccess As Boolean) As Boolean
		Return Me.ShowParameterResult("Node written", aSuccess)
	End Function

	Public Function SetGUIDoneWriteParameter(ByVal aInvokeId As String, ByVal aSuccess As Boolean) As Boolean
		Return Me.ShowParameterResult("Written", aSuccess)
	End Function

	Public Sub SetGUIDoWriteParameter()
		Me.ShowState(Me.m_ParameterLabel, "Writing")
	End Sub

	Public Function SetGUISelectNode(ByVal aNodeId As String) As Boolean
		' An empty or Nothing node id is refused, and the label keeps the node shown before.
		If String.IsNullOrEmpty(aNodeId) Then
			Return False
		End If
		Me.ShowState(Me.m_SelectedNodeLabel, aNodeId)
		Return True
	End Function

#End Region

#Region " IGUIControl "

	Public ReadOnly Property InvokeId() As String Implements IGUIControl.InvokeId
		Get
			Return Me.m_InvokeId
		End Get
	End Property

	Public ReadOnly Property FunctionId() As String Implements IGUIControl.FunctionId
		Get
			Return Me.m_FunctionId
		End Get
	End Property

	Public Property CloseRequestedByActionArea() As Boolean Implements IGUIControl.CloseRequestedByActionArea
		Get
			Return Me.m_CloseRequestedByActionArea
		End Get
		Set(ByVal aValue As Boolean)
			Me.m_CloseRequestedByActionArea = aValue
		End Set
	End Property

#End Region

#Region " IGUIMediator "

	Public Sub AddColleague(ByVal aColleague As IGUIColleague) Implements IGUIMediator.AddColleague
		' Contains compares with Equals, so a colleague added twice is kept once and one
		' RemoveColleague removes it completely.
		If Not Me.m_Colleagues.Contains(aColleague) Then
			Me.m_Colleagues.Add(aColleague)
		End If
	End Sub

	Public Sub RemoveColleague(ByVal aColleague As IGUIColleague) Implements IGUIMediator.RemoveColleague
		' Removing a colleague that is not in the list does nothing.
		Me.m_Colleagues.Remove(aColleague)
	End Sub

	' Jeder Kollege außer dem Sender erhält das Ereignis
	Public Sub UpdateColleagues(ByVal aSender As IGUIColleague, ByVal aEventData As CGUIEventData) Implements IGUIMediator.UpdateColleagues
		' The loop runs over a copy, so UpdateGUI may add or remove colleagues without breaking
		' it. Such changes take effect from the next call. The sender is skipped by reference.
		For Each colleague As IGUIColleague In Me.m_Colleagues.ToArray
			If colleague IsNot aSender Then
				colleague.UpdateGUI(aEventData)
			End If
		Next
	End Sub

#End Region

#Region " Additional private functions "

	' Docked at the top below the controls added before
	Private Function AddStatusControl(Of T As Control)(ByVal aControl As T) As T
		' WinForms docks controls from the back of the z-order to the front. The control brought
		' to front is docked last, so it lands below those added before.
		aControl.Dock = DockStyle.Top
		Me.Controls.Add(aControl)
		aControl.BringToFront()
		' The control is returned typed as T, so the field initializers keep Label or ProgressBar.
		Return aControl
	End Function

	Private Sub ShowState(ByVal aLabel As Label, ByVal aValue As Object)
		' The value is formatted with ToString, so an enum shows its member name, as in
		' "DataSource: DeviceOnline".
		aLabel.Text = String.Format("{0}: {1}", aLabel.Name, aValue)
	End Sub

	Private Function ShowParameterResult(ByVal aAction As String, ByVal aSuccess As Boolean) As Boolean
		' Success shows the action alone, and failure appends " failed", as in "Written failed".
		Me.ShowState(Me.m_ParameterLabel, aAction & If(aSuccess, "", " failed"))
		Return aSuccess
	End Function

#End Region

End Class

#End Region
