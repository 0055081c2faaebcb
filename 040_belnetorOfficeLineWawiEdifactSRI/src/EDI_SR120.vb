' Exposes a party record to COM clients by wrapping one inner
' belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120 object and forwarding each property and Clear to
' it, so the wrapper holds no data of its own. A wrapper is either built around an inner object
' that already exists or creates a new one. GetRealObject hands that inner object back to .NET
' code, such as EDI_SR120col.Add, which stores it. The string properties for identifiers, names,
' address, contact, bank and tax fields pass values through unchanged, as do the error number, the
' error text and the document counter. Only the two user-property members translate between COM
' interop types and inner types.
Imports Sagede.OfficeLine.Interop90

Imports abaIEDIFACTSR90

''' <summary>
''' ClassInterfaceType.None stops .NET from generating a class interface, so COM clients reach the
''' members only through the implemented interfaces, with _EDI_SR120 as the default. The Guid fixes
''' the CLSID, and late-bound clients create the object by the ProgId string; changing either breaks
''' existing registrations and callers.
''' </summary>
<System.Runtime.InteropServices.ProgId("abaIEdifactSR90.EDI_SR120"), System.Runtime.InteropServices.ComDefaultInterface(GetType(abaIEDIFACTSR90._EDI_SR120)), System.Runtime.InteropServices.Guid("ffda2d94-2181-4741-af66-fa6a8bba9826"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
 Public Class EDI_SR120
   Implements abaIEDIFACTSR90.EDI_SR120

   ''' <summary>
   ''' This field is the wrapper's only state: the inner object that every member reads from and
   ''' writes to. Only the constructors assign it, so one wrapper stays bound to one inner object
   ''' for its whole life.
   ''' </summary>
   Private _realObject As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120

	''' <summary>
	''' Wraps an inner object that already exists, as EDI_SR120col.Item does for each entry it
	''' returns. The argument is not checked: passing Nothing gives a wrapper whose first member
	''' access throws NullReferenceException.
	''' </summary>
	Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120)
     Me._realObject = realObject
   End Sub

   ''' <summary>
   ''' COM needs a public parameterless constructor to create the class from its ProgId; this one
   ''' pairs the wrapper with a newly created inner object.
   ''' </summary>
   Public Sub New()
     Me._realObject = New belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120()
   End Sub

	''' <summary>
	''' Returns the wrapped inner object itself rather than a wrapper. EDI_SR120col.Add relies on
	''' this to put the inner object into the inner list.
	''' </summary>
	Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120
     Return Me._realObject
   End Function

	''' <summary>
	''' The inner object decides what gets reset, because the wrapper keeps nothing of its own that
	''' would need clearing.
	''' </summary>
	Public Sub Clear() Implements abaIEDIFACTSR90.EDI_SR120.Clear
     Me._realObject.Clear()
   End Sub

	''' <summary>
	''' This and each following data property pass the value straight through in both directions,
	''' with no trimming, length check or conversion. Any limits on length or format must therefore
	''' come from the inner object.
	''' </summary>
	Public Property ADR_CODE() As String Implements abaIEDIFACTSR90.EDI_SR120.ADR_CODE
     Get
       Return Me._realObject.ADR_CODE
     End Get
     Set(ByVal value As String)
       Me._realObject.ADR_CODE = value
     End Set
   End Property

	Public Property ILN() As String Implements abaIEDIFACTSR90.EDI_SR120.ILN
     Get
       Return Me._realObject.ILN
     End Get
     Set(ByVal value As String)
       Me._realObject.ILN = value
     End Set
   End Property

	Public Property DUNS_CODE() As String Implements abaIEDIFACTSR90.EDI_SR120.DUNS_CODE
     Get
       Return Me._realObject.DUNS_CODE
     End Get
     Set(ByVal value As String)
       Me._realObject.DUNS_CODE = value
     End Set
   End Property

	Public Property INTERNE_KD_ID() As String Implements abaIEDIFACTSR90.EDI_SR120.INTERNE_KD_ID
     Get
       Return Me._realObject.INTERNE_KD_ID
     End Get
     Set(ByVal value As String)
       Me._realObject.INTERNE_KD_ID = value
     End Set
   End Property

	Public Property INTERNE_LF_ID() As String Implements abaIEDIFACTSR90.EDI_SR120.INTERNE_LF_ID
     Get
       Return Me._realObject.INTERNE_LF_ID
     End Get
     Set(ByVal value As String)
       Me._realObject.INTERNE_LF_ID = value
     End Set
   End Property

	Public Property UID_NUMMER() As String Implements abaIEDIFACTSR90.EDI_SR120.UID_NUMMER
     Get
       Return Me._realObject.UID_NUMMER
     End Get
     Set(ByVal value As String)
       Me._realObject.UID_NUMMER = value
     End Set
   End Property

	Public Property NAME_1() As String Implements abaIEDIFACTSR90.EDI_SR120.NAME_1
     Get
       Return Me._realObject.NAME_1
     End Get
     Set(ByVal value As String)
       Me._realObject.NAME_1 = value
     End Set
   End Property

	Public Property NAME_2() As String Implements abaIEDIFACTSR90.EDI_SR120.NAME_2
     Get
       Return Me._realObject.NAME_2
     End Get
     Set(ByVal value As String)
       Me._realObject.NAME_2 = value
     End Set
   End Property

	Public Property NAME_3() As String Implements abaIEDIFACTSR90.EDI_SR120.NAME_3
     Get
       Return Me._realObject.NAME_3
     End Get
     Set(ByVal value As String)
       Me._realObject.NAME_3 = value
     End Set
   End Property

	Public Property STR_1() As String Implements abaIEDIFACTSR90.EDI_SR120.STR_1
     Get
       Return Me._realObject.STR_1
     End Get
     Set(ByVal value As String)
       Me._realObject.STR_1 = value
     End Set
   End Property

	Public Property STR_2() As String Implements abaIEDIFACTSR90.EDI_SR120.STR_2
     Get
       Return Me._realObject.STR_2
     End Get
     Set(ByVal value As String)
       Me._realObject.STR_2 = value
     End Set
   End Property

	Public Property STR_3() As String Implements abaIEDIFACTSR90.EDI_SR120.STR_3
     Get
       Return Me._realObject.STR_3
     End Get
     Set(ByVal value As String)
       Me._realObject.STR_3 = value
     End Set
   End Property

	Public Property ORT() As String Implements abaIEDIFACTSR90.EDI_SR120.ORT
     Get
       Return Me._realObject.ORT
     End Get
     Set(ByVal value As String)
       Me._realObject.ORT = value
     End Set
   End Property

	Public Property REGION() As String Implements abaIEDIFACTSR90.EDI_SR120.REGION
     Get
       Return Me._realObject.REGION
     End Get
     Set(ByVal value As String)
       Me._realObject.REGION = value
     End Set
   End Property

	Public Property PLZ() As String Implements abaIEDIFACTSR90.EDI_SR120.PLZ
     Get
       Return Me._realObject.PLZ
     End Get
     Set(ByVal value As String)
       Me._realObject.PLZ = value
     End Set
   End Property

	Public Property LAND() As String Implements abaIEDIFACTSR90.EDI_SR120.LAND
     Get
       Return Me._realObject.LAND
     End Get
     Set(ByVal value As String)
       Me._realObject.LAND = value
     End Set
   End Property

	Public Property ABTEILUNG() As String Implements abaIEDIFACTSR90.EDI_SR120.ABTEILUNG
     Get
       Return Me._realObject.ABTEILUNG
     End Get
     Set(ByVal value As String)
       Me._realObject.ABTEILUNG = value
     End Set
   End Property

	Public Property BEARBEITER() As String Implements abaIEDIFACTSR90.EDI_SR120.BEARBEITER
     Get
       Return Me._realObject.BEARBEITER
     End Get
     Set(ByVal value As String)
       Me._realObject.BEARBEITER = value
     End Set
   End Property

	Public Property BEAR_TELEFON() As String Implements abaIEDIFACTSR90.EDI_SR120.BEAR_TELEFON
     Get
       Return Me._realObject.BEAR_TELEFON
     End Get
     Set(ByVal value As String)
       Me._realObject.BEAR_TELEFON = value
     End Set
   End Property

	Public Property BEAR_FAX() As String Implements abaIEDIFACTSR90.EDI_SR120.BEAR_FAX
     Get
       Return Me._realObject.BEAR_FAX
     End Get
     Set(ByVal value As String)
       Me._realObject.BEAR_FAX = value
     End Set
   End Property

	Public Property BEAR_EMAIL() As String Implements abaIEDIFACTSR90.EDI_SR120.BEAR_EMAIL
     Get
       Return Me._realObject.BEAR_EMAIL
     End Get
     Set(ByVal value As String)
       Me._realObject.BEAR_EMAIL = value
     End Set
   End Property

	Public Property BEAR_X400() As String Implements abaIEDIFACTSR90.EDI_SR120.BEAR_X400
     Get
       Return Me._realObject.BEAR_X400
     End Get
     Set(ByVal value As String)
       Me._realObject.BEAR_X400 = value
     End Set
   End Property

	Public Property ZUS_PARTNER_ID() As String Implements abaIEDIFACTSR90.EDI_SR120.ZUS_PARTNER_ID
     Get
       Return Me._realObject.ZUS_PARTNER_ID
     End Get
     Set(ByVal value As String)
       Me._realObject.ZUS_PARTNER_ID = value
     End Set
   End Property

	Public Property ABLADESTELLE() As String Implements abaIEDIFACTSR90.EDI_SR120.ABLADESTELLE
     Get
       Return Me._realObject.ABLADESTELLE
     End Get
     Set(ByVal value As String)
       Me._realObject.ABLADESTELLE = value
     End Set
   End Property

	Public Property WERK() As String Implements abaIEDIFACTSR90.EDI_SR120.WERK
     Get
       Return Me._realObject.WERK
     End Get
     Set(ByVal value As String)
       Me._realObject.WERK = value
     End Set
   End Property

	Public Property KONTO_NR() As String Implements abaIEDIFACTSR90.EDI_SR120.KONTO_NR
     Get
       Return Me._realObject.KONTO_NR
     End Get
     Set(ByVal value As String)
       Me._realObject.KONTO_NR = value
     End Set
   End Property

	Public Property BLZ() As String Implements abaIEDIFACTSR90.EDI_SR120.BLZ
     Get
       Return Me._realObject.BLZ
     End Get
     Set(ByVal value As String)
       Me._realObject.BLZ = value
     End Set
   End Property

	Public Property BEARB_FUNKTION() As String Implements abaIEDIFACTSR90.EDI_SR120.BEARB_FUNKTION
     Get
       Return Me._realObject.BEARB_FUNKTION
     End Get
     Set(ByVal value As String)
       Me._realObject.BEARB_FUNKTION = value
     End Set
   End Property

	Public Property BEARB_TELEX() As String Implements abaIEDIFACTSR90.EDI_SR120.BEARB_TELEX
     Get
       Return Me._realObject.BEARB_TELEX
     End Get
     Set(ByVal value As String)
       Me._realObject.BEARB_TELEX = value
     End Set
   End Property

	Public Property BANK_NAME() As String Implements abaIEDIFACTSR90.EDI_SR120.BANK_NAME
     Get
       Return Me._realObject.BANK_NAME
     End Get
     Set(ByVal value As String)
       Me._realObject.BANK_NAME = value
     End Set
   End Property

	Public Property BANK_ORT() As String Implements abaIEDIFACTSR90.EDI_SR120.BANK_ORT
     Get
       Return Me._realObject.BANK_ORT
     End Get
     Set(ByVal value As String)
       Me._realObject.BANK_ORT = value
     End Set
   End Property

	Public Property KONTOINHABER() As String Implements abaIEDIFACTSR90.EDI_SR120.KONTOINHABER
     Get
       Return Me._realObject.KONTOINHABER
     End Get
     Set(ByVal value As String)
       Me._realObject.KONTOINHABER = value
     End Set
   End Property

	Public Property PARTY_QUALIF() As String Implements abaIEDIFACTSR90.EDI_SR120.PARTY_QUALIF
     Get
       Return Me._realObject.PARTY_QUALIF
     End Get
     Set(ByVal value As String)
       Me._realObject.PARTY_QUALIF = value
     End Set
   End Property

	Public Property FISKAL_NUMMER() As String Implements abaIEDIFACTSR90.EDI_SR120.FISKAL_NUMMER
     Get
       Return Me._realObject.FISKAL_NUMMER
     End Get
     Set(ByVal value As String)
       Me._realObject.FISKAL_NUMMER = value
     End Set
   End Property

	Public Property KHKKonto() As String Implements abaIEDIFACTSR90.EDI_SR120.KHKKonto
     Get
       Return Me._realObject.KHKKonto
     End Get
     Set(ByVal value As String)
       Me._realObject.KHKKonto = value
     End Set
   End Property

	''' <summary>
	''' Fehlernummer is a 32-bit Integer, which a VB6 client sees as Long. Like FehlerText, it only
	''' relays what the inner object holds; the wrapper itself never sets either one.
	''' </summary>
	Public Property Fehlernummer() As Integer Implements abaIEDIFACTSR90.EDI_SR120.Fehlernummer
     Get
       Return Me._realObject.Fehlernummer
     End Get
     Set(ByVal value As Integer)
       Me._realObject.Fehlernummer = value
     End Set
   End Property

	Public Property FehlerText() As String Implements abaIEDIFACTSR90.EDI_SR120.FehlerText
     Get
       Return Me._realObject.FehlerText
     End Get
     Set(ByVal value As String)
       Me._realObject.FehlerText = value
     End Set
   End Property

	''' <summary>
	''' Short is a 16-bit value, which a VB6 client sees as Integer, so the counter ranges from
	''' -32768 to 32767. A .NET caller assigning 40000 gets an overflow before the value reaches the
	''' inner object.
	''' </summary>
	Public Property Belegezaehler As Short Implements abaIEDIFACTSR90.EDI_SR120.Belegezaehler
		Get
			Return Me._realObject.Belegezaehler
		End Get
		Set(ByVal value As Short)
			Me._realObject.Belegezaehler = value
		End Set
	End Property

	''' <summary>
	''' Each read builds a new Sagede UserPropertyCollection wrapper around the inner collection, so
	''' two reads return two distinct wrapper objects. A missing inner collection comes back as
	''' Nothing rather than as a wrapper around Nothing.
	''' </summary>
	Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements OLSysIInterop90.IUserProperties.UserProperties
     Get
       If Me._realObject.UserProperties Is Nothing Then Return Nothing

       Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(Me._realObject.UserProperties)
     End Get
     Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
       ' Nothing is handled first because the cast and the GetRealObject call below would fail on
       ' it; the inner reference is simply cleared.
       If value Is Nothing Then
         Me._realObject.UserProperties = Nothing
         Exit Property
       End If

       ' The value must be the concrete Sagede.OfficeLine.Interop90.UserPropertyCollection class;
       ' any other implementation of the interface makes CType throw InvalidCastException. The
       ' inner collection is stored, not the wrapper that was passed in.
       Me._realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
     End Set
   End Property

	Public Property UserDefinedProperty(ByVal name As String) As Object Implements OLSysIInterop90.IUserProperties.UserDefinedProperty
     Get
       UserDefinedProperty = Me._realObject.UserDefinedProperty(name)
     End Get
     Set(ByVal value As Object)
       ' Only writes pass the name through COMInteropHelper.HandleString before it reaches the
       ' inner object; reads hand the name over as received.
       Sagede.Core.Tools.COMInteropHelper.HandleString(name)

       Me._realObject.UserDefinedProperty(name) = value
     End Set
   End Property


 End Class
