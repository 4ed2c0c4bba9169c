#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CHostForm.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports System.Windows.Forms
Imports MIDETRA.DTM.DeviceDTM.Business
Imports MIDETRA.DTM.DeviceDTM.Presentation

#End Region

#Region " CHostForm "

' The frame's part: hosts the DTM's control with the stand-in for the business layer
Public Class CHostForm
	Inherits Form

	Private m_DataServer As New CGUIDataServerStandIn
	Private m_ActiveX As New CDtmActiveXInterface With {.Dock = DockStyle.Fill}

	Public Sub New()
		Me.Text = "DTM host example"
		Me.Controls.Add(Me.m_ActiveX)
	End Sub

	Protected Overrides Sub OnShown(ByVal e As EventArgs)
		MyBase.OnShown(e)
		' Init runs once the form is first shown. Each run uses a new GUID as the invoke id and
		' the fixed function id "Parameterize".
		Me.m_ActiveX.Init(Me.m_DataServer, Guid.NewGuid.ToString, "Parameterize")
	End Sub

	Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
		' ExitGUI runs before TerminateGUI, which takes the invoke id stored by Init. DtmGui is
		' set only by Init.
		Me.m_ActiveX.DtmGui.ExitGUI()
		Me.m_ActiveX.DtmGui.TerminateGUI(Me.m_ActiveX.InvokeId)
		MyBase.OnFormClosing(e)
	End Sub

	Public Shared Sub Main()
		Application.Run(New CHostForm)
	End Sub

End Class

#End Region
