#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CTestHost.vb
'
'=============================================================================

#End Region

#Region " CTestHost "

' The frame's part in a test: the control shown in a Form, joined to the data-server stand-in
Friend Class CTestHost
	Implements IDisposable

	Public ReadOnly DataServer As CGUIDataServerStandIn
	Public ReadOnly ActiveX As New CDtmActiveXInterface With {.Dock = DockStyle.Fill}
	Public Paints As Integer = 0
	Private m_Form As New Form
	Private m_Trace As New System.IO.StringWriter
	Private m_TraceListener As New TextWriterTraceListener(m_Trace)

	Public Sub New(Optional ByVal aDataServer As CGUIDataServerStandIn = Nothing)
		Me.DataServer = If(aDataServer, New CGUIDataServerStandIn)
		Me.m_Form.Controls.Add(Me.ActiveX)
		AddHandler Me.ActiveX.Paint, Sub(aSender, aArgs) Me.Paints += 1
		Trace.Listeners.Add(Me.m_TraceListener)
		Me.m_Form.Show()
		Me.Pump()
	End Sub

	Public Function Init() As Boolean
		Return Me.ActiveX.Init(Me.DataServer, "Invoke1", "Function1")
	End Function

	Public ReadOnly Property Gui() As CDtmGui
		Get
			Return Me.ActiveX.DtmGui
		End Get
	End Property

	' What the tracer wrote
	Public ReadOnly Property Traced() As String
		Get
			Return Me.m_Trace.ToString
		End Get
	End Property

	' The business layer sends an event; then the control's thread runs what was queued
	Public Sub Send(ByVal aEvent As GuiManEventType, Optional ByVal aEventParameter As Object = Nothing)
		Me.DataServer.SendGUIEvent(IGUIObserver.eControlingContext.GUIControl, aEvent, aEventParameter)
		Me.Pump()
	End Sub

	' What the control shows for a state
	Public Function Shown(ByVal aName As String) As String
		Return Me.ActiveX.Controls(aName).Text
	End Function

	Public Sub Pump()
		Dim endTime As DateTime = DateTime.UtcNow.AddMilliseconds(200)
		Do
			Application.DoEvents()
			System.Threading.Thread.Sleep(5)
		Loop While DateTime.UtcNow < endTime
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Trace.Listeners.Remove(Me.m_TraceListener)
		Me.m_Form.Dispose()
	End Sub

End Class

#End Region
