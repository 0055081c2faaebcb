''' <summary>
''' The enumerations of the recurring documents. The numbers of INTERVALL_INDEX, ZEIT_BEGIN and
''' abaUebernahmeLiefertermin are the values stored in aba{VK|EK}BelegeDatum and in option 250200610.
''' </summary>
Public Class abaEnum

	Public Enum SECURITY_APPS As Short
		SECURITY_APP_WIEDER_BELEGE = 6
	End Enum

	''' <summary>The member names are the customizing hook list names.</summary>
	Public Enum abaDcmListId
		BelnetorWiederBelegeCreateBelegBeforeSaveBeleg = 1
		BelnetorWiederBelegeAfterCreateBeleg = 2
	End Enum

	Public Enum INTERVALL_INDEX
		INT_IND_TAG = 0
		INT_IND_WOCHE = 1
		INT_IND_MONAT = 2
		INT_IND_JAHR = 3
		INT_IND_TAG_JEDE_WOCHE = 4
		INT_IND_TAG_JEDEN_MONAT = 5
		INT_IND_TAG_IN_WOCHE_IM_MONAT = 6
		INT_IND_TAG_NACH_MONAT = 7
		INT_IND_TAG_IN_MONAT_IM_QUARTAL = 8
	End Enum

	Public Enum ZEIT_BEGIN
		ZT_BEG_VERGANGEN = 0
		ZT_BEG_AKTUELL = 1
		ZT_BEG_ANFANG = 2
		ZT_BEG_ENDE = 3
		ZT_BEG_ZUKUNFT = 4
	End Enum

	Public Enum abaUebernahmeLiefertermin
		UebernahmeAusVorbeleg = 0
		DruckdatumIstLieferdatum = 1
		AktuellesBelegdatumIstLieferdatum = 2
		LaufzeitEndeIstLieferdatum = 3
	End Enum

End Class
