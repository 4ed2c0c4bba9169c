' Stand-in: replaces the framework assembly MIDETRA.DTM.GUI.Pattern.Mediator.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     Mediator.vb
'
'=============================================================================

#End Region

Namespace MIDETRA.DTM.GUI.Pattern.Mediator

	Public Class CGUIEventData
		Public Enum eEventId
			UpdateGUI
		End Enum

		Public Enum eResult
			Processed
			NotProcessed
		End Enum

		Private m_EventId As eEventId

		Public Sub New(ByVal aEventId As eEventId)
			Me.m_EventId = aEventId
		End Sub

		Public ReadOnly Property EventId() As eEventId
			Get
				Return Me.m_EventId
			End Get
		End Property
	End Class

	Public Interface IGUIColleague
		Property Mediator() As IGUIMediator
		Function UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult
	End Interface

	Public Interface IGUIMediator
		Sub AddColleague(ByVal aColleague As IGUIColleague)
		Sub RemoveColleague(ByVal aColleague As IGUIColleague)
		' Tells every colleague but the sender
		Sub UpdateColleagues(ByVal aSender As IGUIColleague, ByVal aEventData As CGUIEventData)
	End Interface

	' A colleague without a GUI of its own
	Public Class CGUILessColleague
		Implements IGUIColleague

		Private m_Mediator As IGUIMediator = Nothing

		' Leaves the old mediator and joins the new one
		Protected Property IGUIColleague_Mediator() As IGUIMediator Implements IGUIColleague.Mediator
			Get
				Return Me.m_Mediator
			End Get
			Set(ByVal aMediator As IGUIMediator)
				If Me.m_Mediator IsNot Nothing Then
					Me.m_Mediator.RemoveColleague(Me)
				End If
				Me.m_Mediator = aMediator
				If aMediator IsNot Nothing Then
					aMediator.AddColleague(Me)
				End If
			End Set
		End Property

		''' <summary>
		''' Handles no event: it answers NotProcessed unless a subclass overrides it.
		''' </summary>
		Protected Overridable Function IGUIColleague_UpdateGUI(ByVal aEventData As CGUIEventData) As CGUIEventData.eResult Implements IGUIColleague.UpdateGUI
			Return CGUIEventData.eResult.NotProcessed
		End Function

	End Class

End Namespace
