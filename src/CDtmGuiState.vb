#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     CDtmGuiState.vb
'
'=============================================================================

#End Region

#Region " Imports "

Imports MIDETRA.DTM.GUI.Interface

#End Region

#Region " CDtmGuiState "

' Das GUI merkt sich alle relevanten Controls
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class CDtmGuiState

	Private m_ActiveXInterface As CDtmActiveXInterface
	Private m_IsInitialized As Boolean = False
	' Gibt an, ob dieses GUI die Datenhaltung gesperrt hat
	Private m_HoldsLock As Boolean = False

	Public Sub New(ByVal aActiveXInterface As CDtmActiveXInterface)
		Me.m_ActiveXInterface = aActiveXInterface
	End Sub

	Public ReadOnly Property ActiveXInterface() As CDtmActiveXInterface
		Get
			Return Me.m_ActiveXInterface
		End Get
	End Property

	Public ReadOnly Property GuiControl() As IGUIControl
		Get
			Return Me.m_ActiveXInterface
		End Get
	End Property

	Public Property IsInitialized() As Boolean
		Get
			Return Me.m_IsInitialized
		End Get
		Set(ByVal aValue As Boolean)
			Me.m_IsInitialized = aValue
		End Set
	End Property

	' True while the connection state last shown by the control is Online
	Public ReadOnly Property IsOnline() As Boolean
		Get
			Return Me.m_ActiveXInterface IsNot Nothing AndAlso Me.m_ActiveXInterface.ConnectionState = ConnectionStates.Online
		End Get
	End Property

	Public Function LockData(ByVal aDataState As IGUIDataState) As Boolean
		Me.m_HoldsLock = aDataState.Lock(Me.GuiControl.InvokeId)
		Return Me.m_HoldsLock
	End Function

	' Only a lock that this GUI holds is released
	Public Sub UnlockData(ByVal aDataState As IGUIDataState)
		If Me.m_HoldsLock Then
			aDataState.Unlock(Me.GuiControl.InvokeId)
			Me.m_HoldsLock = False
		End If
	End Sub

End Class

#End Region
