' Derives a DCM definition list name from the enum member's name.
Imports Sagede.Shared

Public Class WiederBelegeDcmHelper
	Shared Function GetDefinitionListname(dcmListId As abaEnum.abaDcmListId) As String

		Return dcmListId.ToString

	End Function

End Class
