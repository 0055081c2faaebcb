' Exposes a position-line record to COM by wrapping one inner
' belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200 object and forwarding each property and Clear to
' it, with no data kept in the wrapper. A wrapper is either built around an existing inner object,
' as EDI_SR200col.Item does, or creates a new one. GetRealObject returns that inner object so
' EDI_SR200col.Add can store it. Position numbers are Short, quantities and amounts are Double,
' and article identifiers and descriptions are String; each of these passes through unconverted.
' Only the user-property members translate between COM interop types and inner types.
Imports Sagede.OfficeLine.Interop90

Imports abaIEDIFACTSR90

''' <summary>
''' With ClassInterfaceType.None, COM sees the members only through the implemented interfaces, and
''' _EDI_SR200 is the default interface. Late-bound clients depend on the Guid and ProgId values, so
''' changing them breaks existing registrations.
''' </summary>
<System.Runtime.InteropServices.ProgId("abaIEdifactSR90.EDI_SR200"), System.Runtime.InteropServices.ComDefaultInterface(GetType(abaIEDIFACTSR90._EDI_SR200)), System.Runtime.InteropServices.Guid("d03f3ead-d48f-4f92-969b-1f0ae0809839"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
 Public Class EDI_SR200
   Implements abaIEDIFACTSR90.EDI_SR200

   ''' <summary>
   ''' This field holds the wrapper's only state; it is set once in a constructor and never
   ''' reassigned.
   ''' </summary>
   Private _realObject As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200

   ''' <summary>
   ''' The argument is not validated, so a wrapper built around Nothing throws
   ''' NullReferenceException on its first property access.
   ''' </summary>
   Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200)
     Me._realObject = realObject
   End Sub

   ''' <summary>
   ''' COM creation through the ProgId needs this parameterless form; it pairs the wrapper with a
   ''' newly created inner object.
   ''' </summary>
   Public Sub New()
     Me._realObject = New belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200()
   End Sub

   ''' <summary>
   ''' The inner object itself is returned, not a wrapper, which lets EDI_SR200col.Add unwrap a
   ''' COM-side item before storing it.
   ''' </summary>
   Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200
     Return Me._realObject
   End Function

   ''' <summary>
   ''' The wrapper has no fields besides the inner reference, so resetting is entirely up to the
   ''' inner object.
   ''' </summary>
   Public Sub Clear() Implements abaIEDIFACTSR90.EDI_SR200.Clear
     Me._realObject.Clear()
   End Sub

   ''' <summary>
   ''' Position numbers are Short, so they range from -32768 to 32767 and appear to VB6 clients as
   ''' Integer. A .NET caller assigning 40000 overflows before the inner object sees the value.
   ''' </summary>
   Public Property POS_NR() As Short Implements abaIEDIFACTSR90.EDI_SR200.POS_NR
     Get
       Return Me._realObject.POS_NR
     End Get
     Set(ByVal value As Short)
       Me._realObject.POS_NR = value
     End Set
   End Property

   Public Property U_POS_ANZEIGER() As String Implements abaIEDIFACTSR90.EDI_SR200.U_POS_ANZEIGER
     Get
       Return Me._realObject.U_POS_ANZEIGER
     End Get
     Set(ByVal value As String)
       Me._realObject.U_POS_ANZEIGER = value
     End Set
   End Property

   Public Property U_POS_NR() As Short Implements abaIEDIFACTSR90.EDI_SR200.U_POS_NR
     Get
       Return Me._realObject.U_POS_NR
     End Get
     Set(ByVal value As Short)
       Me._realObject.U_POS_NR = value
     End Set
   End Property

   Public Property U_POS_ZUORDNUNG() As String Implements abaIEDIFACTSR90.EDI_SR200.U_POS_ZUORDNUNG
     Get
       Return Me._realObject.U_POS_ZUORDNUNG
     End Get
     Set(ByVal value As String)
       Me._realObject.U_POS_ZUORDNUNG = value
     End Set
   End Property

   Public Property EAN_NR() As String Implements abaIEDIFACTSR90.EDI_SR200.EAN_NR
     Get
       Return Me._realObject.EAN_NR
     End Get
     Set(ByVal value As String)
       Me._realObject.EAN_NR = value
     End Set
   End Property

   Public Property UPC_NR() As String Implements abaIEDIFACTSR90.EDI_SR200.UPC_NR
     Get
       Return Me._realObject.UPC_NR
     End Get
     Set(ByVal value As String)
       Me._realObject.UPC_NR = value
     End Set
   End Property

   Public Property BY_ARTIKEL_NR() As String Implements abaIEDIFACTSR90.EDI_SR200.BY_ARTIKEL_NR
     Get
       Return Me._realObject.BY_ARTIKEL_NR
     End Get
     Set(ByVal value As String)
       Me._realObject.BY_ARTIKEL_NR = value
     End Set
   End Property

   Public Property SU_ARTIKEL_NR() As String Implements abaIEDIFACTSR90.EDI_SR200.SU_ARTIKEL_NR
     Get
       Return Me._realObject.SU_ARTIKEL_NR
     End Get
     Set(ByVal value As String)
       Me._realObject.SU_ARTIKEL_NR = value
     End Set
   End Property

   Public Property ISBN_NR() As String Implements abaIEDIFACTSR90.EDI_SR200.ISBN_NR
     Get
       Return Me._realObject.ISBN_NR
     End Get
     Set(ByVal value As String)
       Me._realObject.ISBN_NR = value
     End Set
   End Property

   Public Property ARTIKEL_BEZ_1() As String Implements abaIEDIFACTSR90.EDI_SR200.ARTIKEL_BEZ_1
     Get
       Return Me._realObject.ARTIKEL_BEZ_1
     End Get
     Set(ByVal value As String)
       Me._realObject.ARTIKEL_BEZ_1 = value
     End Set
   End Property

   Public Property ARTIKEL_BEZ_2() As String Implements abaIEDIFACTSR90.EDI_SR200.ARTIKEL_BEZ_2
     Get
       Return Me._realObject.ARTIKEL_BEZ_2
     End Get
     Set(ByVal value As String)
       Me._realObject.ARTIKEL_BEZ_2 = value
     End Set
   End Property

   ''' <summary>
   ''' Quantities are Double and pass through without rounding, so 2.5 ordered stays 2.5. Any
   ''' whole-unit or precision rule has to live in the inner object or its callers.
   ''' </summary>
   Public Property MENGE_BESTELL() As Double Implements abaIEDIFACTSR90.EDI_SR200.MENGE_BESTELL
     Get
       Return Me._realObject.MENGE_BESTELL
     End Get
     Set(ByVal value As Double)
       Me._realObject.MENGE_BESTELL = value
     End Set
   End Property

   Public Property MENGE_GRATIS() As Double Implements abaIEDIFACTSR90.EDI_SR200.MENGE_GRATIS
     Get
       Return Me._realObject.MENGE_GRATIS
     End Get
     Set(ByVal value As Double)
       Me._realObject.MENGE_GRATIS = value
     End Set
   End Property

   Public Property MENGEN_EINHEIT() As String Implements abaIEDIFACTSR90.EDI_SR200.MENGEN_EINHEIT
     Get
       Return Me._realObject.MENGEN_EINHEIT
     End Get
     Set(ByVal value As String)
       Me._realObject.MENGEN_EINHEIT = value
     End Set
   End Property

   ''' <summary>
   ''' MENGEN_ART is numeric (Short), unlike the neighbouring unit and qualifier fields, which are
   ''' strings; a COM client must pass a whole number within the Short range here.
   ''' </summary>
   Public Property MENGEN_ART() As Short Implements abaIEDIFACTSR90.EDI_SR200.MENGEN_ART
     Get
       Return Me._realObject.MENGEN_ART
     End Get
     Set(ByVal value As Short)
       Me._realObject.MENGEN_ART = value
     End Set
   End Property

   Public Property LAGERFAEHIGKEIT() As String Implements abaIEDIFACTSR90.EDI_SR200.LAGERFAEHIGKEIT
     Get
       Return Me._realObject.LAGERFAEHIGKEIT
     End Get
     Set(ByVal value As String)
       Me._realObject.LAGERFAEHIGKEIT = value
     End Set
   End Property

   Public Property ART_BEZ_TYP() As String Implements abaIEDIFACTSR90.EDI_SR200.ART_BEZ_TYP
     Get
       Return Me._realObject.ART_BEZ_TYP
     End Get
     Set(ByVal value As String)
       Me._realObject.ART_BEZ_TYP = value
     End Set
   End Property

   Public Property ART_EIGENSCH() As String Implements abaIEDIFACTSR90.EDI_SR200.ART_EIGENSCH
     Get
       Return Me._realObject.ART_EIGENSCH
     End Get
     Set(ByVal value As String)
       Me._realObject.ART_EIGENSCH = value
     End Set
   End Property

   Public Property MENGE_QUALIF() As String Implements abaIEDIFACTSR90.EDI_SR200.MENGE_QUALIF
     Get
       Return Me._realObject.MENGE_QUALIF
     End Get
     Set(ByVal value As String)
       Me._realObject.MENGE_QUALIF = value
     End Set
   End Property

   Public Property HANDLUNGSAUF() As String Implements abaIEDIFACTSR90.EDI_SR200.HANDLUNGSAUF
     Get
       Return Me._realObject.HANDLUNGSAUF
     End Get
     Set(ByVal value As String)
       Me._realObject.HANDLUNGSAUF = value
     End Set
   End Property

   Public Property POS_NR_AUFTRAG() As Short Implements abaIEDIFACTSR90.EDI_SR200.POS_NR_AUFTRAG
     Get
       Return Me._realObject.POS_NR_AUFTRAG
     End Get
     Set(ByVal value As Short)
       Me._realObject.POS_NR_AUFTRAG = value
     End Set
   End Property

   Public Property EINHEIT_TYP() As String Implements abaIEDIFACTSR90.EDI_SR200.EINHEIT_TYP
     Get
       Return Me._realObject.EINHEIT_TYP
     End Get
     Set(ByVal value As String)
       Me._realObject.EINHEIT_TYP = value
     End Set
   End Property

   Public Property STRUKTUR() As String Implements abaIEDIFACTSR90.EDI_SR200.STRUKTUR
     Get
       Return Me._realObject.STRUKTUR
     End Get
     Set(ByVal value As String)
       Me._realObject.STRUKTUR = value
     End Set
   End Property

   Public Property MENGE_GELIEF() As Double Implements abaIEDIFACTSR90.EDI_SR200.MENGE_GELIEF
     Get
       Return Me._realObject.MENGE_GELIEF
     End Get
     Set(ByVal value As Double)
       Me._realObject.MENGE_GELIEF = value
     End Set
   End Property

   Public Property LERRGUT() As String Implements abaIEDIFACTSR90.EDI_SR200.LERRGUT
     Get
       Return Me._realObject.LERRGUT
     End Get
     Set(ByVal value As String)
       Me._realObject.LERRGUT = value
     End Set
   End Property

   ''' <summary>
   ''' The net, gross, surcharge/discount and tax amounts are separate Doubles with no cross-check
   ''' in the wrapper. Setting net to 10 and gross to 12 stores both exactly as given, without
   ''' recomputing either one.
   ''' </summary>
   Public Property POS_NETTO_BETR() As Double Implements abaIEDIFACTSR90.EDI_SR200.POS_NETTO_BETR
     Get
       Return Me._realObject.POS_NETTO_BETR
     End Get
     Set(ByVal value As Double)
       Me._realObject.POS_NETTO_BETR = value
     End Set
   End Property

   Public Property POS_BRUTTO_BETR() As Double Implements abaIEDIFACTSR90.EDI_SR200.POS_BRUTTO_BETR
     Get
       Return Me._realObject.POS_BRUTTO_BETR
     End Get
     Set(ByVal value As Double)
       Me._realObject.POS_BRUTTO_BETR = value
     End Set
   End Property

   Public Property POS_ZU_AB_GES() As Double Implements abaIEDIFACTSR90.EDI_SR200.POS_ZU_AB_GES
     Get
       Return Me._realObject.POS_ZU_AB_GES
     End Get
     Set(ByVal value As Double)
       Me._realObject.POS_ZU_AB_GES = value
     End Set
   End Property

   Public Property POS_STEUER_BETR() As Double Implements abaIEDIFACTSR90.EDI_SR200.POS_STEUER_BETR
     Get
       Return Me._realObject.POS_STEUER_BETR
     End Get
     Set(ByVal value As Double)
       Me._realObject.POS_STEUER_BETR = value
     End Set
   End Property

   Public Property PFANDARTIKEL() As String Implements abaIEDIFACTSR90.EDI_SR200.PFANDARTIKEL
     Get
       Return Me._realObject.PFANDARTIKEL
     End Get
     Set(ByVal value As String)
       Me._realObject.PFANDARTIKEL = value
     End Set
   End Property

   Public Property KHKArtikelnummer() As String Implements abaIEDIFACTSR90.EDI_SR200.KHKArtikelnummer
     Get
       Return Me._realObject.KHKArtikelnummer
     End Get
     Set(ByVal value As String)
       Me._realObject.KHKArtikelnummer = value
     End Set
   End Property

   ''' <summary>
   ''' Fehlernummer is 32-bit and appears as Long to VB6 clients. The wrapper only relays it and
   ''' FehlerText and never sets either itself.
   ''' </summary>
   Public Property Fehlernummer() As Integer Implements abaIEDIFACTSR90.EDI_SR200.Fehlernummer
     Get
       Return Me._realObject.Fehlernummer
     End Get
     Set(ByVal value As Integer)
       Me._realObject.Fehlernummer = value
     End Set
   End Property

   Public Property FehlerText() As String Implements abaIEDIFACTSR90.EDI_SR200.FehlerText
     Get
       Return Me._realObject.FehlerText
     End Get
     Set(ByVal value As String)
       Me._realObject.FehlerText = value
     End Set
   End Property

	''' <summary>
	''' Like the position numbers, the counter is 16-bit and is limited to -32768 through 32767.
	''' </summary>
	Public Property Belegezaehler As Short Implements abaIEDIFACTSR90.EDI_SR200.Belegezaehler
		Get
			Return Me._realObject.Belegezaehler
		End Get
		Set(ByVal value As Short)
			Me._realObject.Belegezaehler = value
		End Set
	End Property

	''' <summary>
	''' Each read returns a new Sagede UserPropertyCollection wrapper around the inner collection,
	''' or Nothing when the inner collection is missing.
	''' </summary>
	Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements OLSysIInterop90.IUserProperties.UserProperties
     Get
       If Me._realObject.UserProperties Is Nothing Then Return Nothing

       Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(Me._realObject.UserProperties)
     End Get
     Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
       ' Nothing is handled before the cast below, which could not unwrap it; the inner reference
       ' is simply cleared.
       If value Is Nothing Then
         Me._realObject.UserProperties = Nothing
         Exit Property
       End If

       ' Only the concrete Sagede.OfficeLine.Interop90.UserPropertyCollection class is accepted;
       ' another implementation of the interface throws InvalidCastException. The unwrapped inner
       ' collection is what gets stored.
       Me._realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
     End Set
   End Property

	Public Property UserDefinedProperty(ByVal name As String) As Object Implements OLSysIInterop90.IUserProperties.UserDefinedProperty
     Get
       UserDefinedProperty = Me._realObject.UserDefinedProperty(name)
     End Get
     Set(ByVal value As Object)
       ' Writes pass the name through COMInteropHelper.HandleString before the inner object sees
       ' it, while reads forward the name unchanged.
       Sagede.Core.Tools.COMInteropHelper.HandleString(name)

       Me._realObject.UserDefinedProperty(name) = value
     End Set
   End Property


 End Class
