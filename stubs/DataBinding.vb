' Stand-in: replaces the framework assembly MIDETRA.DTM.Model.DataBinding, with the one type that the
' presentation uses.
#Region " Projekt: "

'=============================================================================
'
'
'   Projekt:                  MIDETRA_DTM_Device
'   File:                     DataBinding.vb
'
'=============================================================================

#End Region

Namespace MIDETRA.DTM.Model.DataBinding

	<Flags()> _
	Public Enum ParameterState
		None = 0
		ValidParameter = 1
	End Enum

End Namespace
