#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CDtmGuiEvents.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports MIDETRA.DTM.GUI.Interface

#End Region

#Region " CDtmGuiEvents "

' Gibt an, welche GUI-Events über die asynchrone Warteschlange laufen müssen
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmGuiEvents

	' RefreshGUI is coalesced in the queue and a remote GUI is constructed through it; the
	' others call back into the frame (see 68035).
	Public Function IsForcedAsyncRequired(ByVal aEvent As IGUIObserver.GuiManEventType) As Boolean
		Select Case aEvent
			Case GuiManEventType.RefreshGUI, GuiManEventType.GuiConstructor, GuiManEventType.ActionUpdate, _
				 GuiManEventType.AllowFinalPrepareToRelease, GuiManEventType.ShowLockMessage
				Return True
			Case Else
				Return False
		End Select
	End Function

End Class

#End Region
