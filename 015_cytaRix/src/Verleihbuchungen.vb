' Declares COM-imported interfaces through which .NET code calls a rental-booking component. One
' interface runs booking jobs, one looks up a movement type by its short code, and two describe a
' movement type and a single booking record. Nothing is implemented here: each member is forwarded
' to the COM object, so GUIDs, DispIds and declaration order must match the component's type
' library. A booking record carries an Integer job number, the same kind of value the job methods
' return and take.
Imports System.Runtime.InteropServices
Imports OLAbfIBasic90
Imports OLAbfILager90
Imports OLSysIInterop90

''' <summary>
''' With no InterfaceType attribute, a ComImport interface is treated as dual, so early-bound calls
''' use vtable slots in declaration order. Reordering or inserting members shifts every later slot.
''' </summary>
<ComImport, Guid("56CEF9B5-1909-49BD-B655-BEA202D9D90E")>
Public Interface _Verleihbuchungen
	''' <summary>
	''' Returns an Integer, and the process and delete methods take an Integer lJob. The add-in is
	''' marshalled as an IDispatch pointer. Nothing in the interface enforces a call order.
	''' </summary>
	<DispId(1610809344)>
	Function glAbfVerleihbuchungJobInit(ByVal oMan As OLSysIInterop90.Mandant, ByVal nBewegungsart As Short, ByVal dtBewegungsdatum As Date, ByVal sReferenz As String, ByVal sMemo As String, ByVal lJobKomplement As Integer, ByVal lApp As Integer, <MarshalAs(UnmanagedType.IDispatch)> ByVal oAddIn As Object, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Integer
	<DispId(1610809345)>
	Function gbAbfVerleihbuchungJobAddItem(ByVal oMan As OLSysIInterop90.Mandant, ByVal oVerleihbuchung As Verleihbuchung) As Boolean
	<DispId(1610809346)>
	Sub gAbfVerleihbuchungenJobProcess(ByVal oMan As OLSysIInterop90.Mandant, ByVal lJob As Integer, ByVal oMsg As OLAbfIBasic90.AbfMessage)
	<DispId(1610809347)>
	Sub gAbfVerleihbuchungenVerleihProcess(ByVal oMan As OLSysIInterop90.Mandant, ByVal sEmpfaenger As String, ByVal oMsg As OLAbfIBasic90.AbfMessage)
	<DispId(1610809348)>
	Function gbAbfVerleihbuchungJobDelete(ByVal oMan As OLSysIInterop90.Mandant, ByVal lJob As Integer, ByVal bUseOwnTransaction As Boolean, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean
	<DispId(1610809349)>
	Function gbAbfVerleihbuchungJobDeleteItem(ByVal oMan As OLSysIInterop90.Mandant, ByVal oVerleihbuchung As Verleihbuchung, ByVal bRestoreData As Boolean) As Boolean
	''' <summary>
	''' The job list is passed as one String, and its format is not defined by this declaration.
	''' </summary>
	<DispId(1610809350)>
	Function gbAbfVerleihbuchungJobListDelete(ByVal oMan As OLSysIInterop90.Mandant, _
																ByVal sJobList As String) As Boolean
End Interface
<ComImport, Guid("571A3BC2-0ECD-4F6F-B288-5A91188AAA4B")>
Public Interface _Verleihbewegungsarten
	''' <summary>
	''' Looks up one movement type for the given Mandant by its Short code.
	''' </summary>
	<DispId(1610809344)>
	Function goVerleihbewegungsArt(ByVal oMan As OLSysIInterop90.Mandant, ByVal nKennung As Short) As Verleihbewegungsart
End Interface
<ComImport, Guid("7A75B16F-705C-482D-A5EB-1C7613A9B50F")>
Public Interface _Verleihbewegungsart
	<DispId(1745027080)>
	Property Bewegungsart() As String
	<DispId(1745027079)>
	Property Kennung() As Short
	<DispId(1745027078)>
	Property Bezeichnung() As String
	<DispId(1745027077)>
	Property Referenzfeld() As String
	<DispId(1745027076)>
	Property Wirkung() As Short
	<DispId(1745027075)>
	Property Standardtext() As String
	<DispId(1745027074)>
	Property Referenztag() As String
	<DispId(1745027073)>
	Property IstManuell() As Boolean
	<DispId(1745027072)>
	Property Optionen() As Integer
End Interface
<ComImport, Guid("6BAE2E03-1995-436F-9153-01DBAAE88791")>
Public Interface _Verleihbuchung
	<DispId(1073938432)>
	Property oMsg() As AbfMessage
	<DispId(1745027094)>
	Property lJob() As Integer
	<DispId(1745027093)>
	Property nKennung() As Short
	<DispId(1745027092)>
	Property dtBewegungsdatum() As Date
	<DispId(1745027091)>
	Property sReferenz() As String
	<DispId(1745027090)>
	Property sArtikelnummer() As String
	<DispId(1745027089)>
	Property lID() As Integer
	<DispId(1745027088)>
	Property lIDNeu() As Integer
	<DispId(1745027087)>
	Property sEmpfaenger() As String
	''' <summary>
	''' Currency marshalling sends the Decimal as a 64-bit integer scaled by 10,000, so 2.5 crosses
	''' as 25000 and only four decimal places survive.
	''' </summary>
	<DispId(1745027086)>
	Property cMengeBasis() As <MarshalAs(UnmanagedType.Currency)> Decimal
	<DispId(1745027085)>
	Property cBestandBasis() As <MarshalAs(UnmanagedType.Currency)> Decimal
	<DispId(1745027084)>
	Property bSerienNr() As Boolean
	<DispId(1745027083)>
	Property bOnline() As Boolean
	<DispId(1745027082)>
	Property sMeldungen() As String
	<DispId(1745027081)>
	Property CancelOnError() As Boolean
	<DispId(1745027080)>
	Property bUseOwnTransaction() As Boolean
	<DispId(1745027079)>
	Property bIstIntern() As Boolean
	<DispId(1745027078)>
	Property lIDOld() As Integer
	<DispId(1745027077)>
	Property sLieferant() As String
	''' <summary>
	''' Serial numbers, batches and lots each pair a Boolean flag with a collection property, and
	''' nothing here links a flag to its collection.
	''' </summary>
	<DispId(1745027076)>
	Property oSerienNr() As SeriennummernEintraege
	<DispId(1745027075)>
	Property bChargen() As Boolean
	<DispId(1745027074)>
	Property oChargen() As ChargenEintraege
	<DispId(1745027073)>
	Property bPartie() As Boolean
	<DispId(1745027072)>
	Property oPartieCollection() As ChargenEintraege
End Interface
