' Stand-in: replaces the framework assembly MIDETRA.DTM.Global.Tracing; messages go to
' System.Diagnostics.Trace.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     Tracing.vb
'
'=============================================================================

#End Region

Namespace MIDETRA.DTM.Global.Tracing

	Public Interface ITracer
		Enum RTSeverity
			TraceError
			TraceInformation
			TraceDebug
		End Enum

		Sub ReportMessage(ByVal aMessage As String, ByVal aSeverity As RTSeverity)
	End Interface

	Public Class CMethodTracer
		Implements ITracer

		Public Sub ReportMessage(ByVal aMessage As String, ByVal aSeverity As ITracer.RTSeverity) Implements ITracer.ReportMessage
			System.Diagnostics.Trace.WriteLine(aMessage, aSeverity.ToString)
		End Sub

	End Class

End Namespace
