' Type-library interfaces of abaIEdifactRI90 that the wrappers implement and that were not yet
' declared here: each coclass interface X (inheriting its default interface _X) and the
' default interfaces that had no declaration, with the members the wrappers implement.

Namespace Global.abaIEdifactRI90

''' <summary>
''' Declares the COM-style record and collection interfaces of abaIEdifactRI90 as pairs: each
''' default interface _X lists the members, and the interface X inherits it unchanged. Every record
''' interface has Clear, an error number and text, a UserProperties collection and a
''' UserDefinedProperty looked up by name, plus its own typed fields. Each collection interface has
''' the same shape: Add, Remove and Item by Integer index, Count, Clear, vntUniversal and NewEnum,
''' with Item typed to the X interface of its record. Implementers bind to X, and callers can hold
''' either name with the same members.
''' </summary>
Public Interface _EDI_RG120
    Sub Clear()
    Property Waehrung() As String
    Property MwStSatz() As Double
    Property Zahlungsziel() As String
    Property Valutadatum() As String
    Property Faelligkeitsdatum() As String
    Property Lieferbedingungen() As String
    Property Valutatage() As Integer
    Property SkontoDatum() As String
    Property SkontoTage() As Integer
    Property Konditionssperre() As String
    Property Kennzeichensteuerbefreit() As String
    Property Skontosatz() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

''' <summary>
''' Adds no members, so any object typed as EDI_RG120 exposes exactly the _EDI_RG120 set; a member
''' added here instead of to _EDI_RG120 would be missing from references typed by the default
''' interface.
''' </summary>
Public Interface EDI_RG120
    Inherits _EDI_RG120
End Interface

''' <summary>
''' Record with a TextCode and five text slots, Text1 to Text5. Text beyond five lines has no field
''' here and would need another record in the EDI_RG130col collection.
''' </summary>
Public Interface _EDI_RG130
    Sub Clear()
    Property TextCode() As String
    Property Text1() As String
    Property Text2() As String
    Property Text3() As String
    Property Text4() As String
    Property Text5() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    ''' <summary>
    ''' The property takes a name parameter and is typed Object, so the type and the case of an
    ''' unknown name depend only on the implementing class.
    ''' </summary>
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_RG130
    Inherits _EDI_RG130
End Interface

''' <summary>
''' Collection of EDI_RG130 records. The base of the Integer index used by Remove and Item is set by
''' the implementation, not by this declaration.
''' </summary>
Public Interface _EDI_RG130col
    ''' <summary>
    ''' IVx is passed ByRef, so by VB rules an implementation may replace the caller's reference
    ''' during Add; callers should not assume their variable still points to the same object
    ''' afterwards.
    ''' </summary>
    Sub Add(ByRef IVx As abaIEdifactRI90.EDI_RG130)
    Sub Remove(ByVal index As Integer)
    ''' <summary>
    ''' Count is a Function rather than a property, so VB callers can write it with or without
    ''' parentheses, but late-bound clients see it as a method.
    ''' </summary>
    Function Count() As Integer
    Sub Clear()
    ''' <summary>
    ''' Default makes col(i) shorthand for col.Item(i). It is ReadOnly, so an entry can only be
    ''' replaced by Remove followed by Add.
    ''' </summary>
    Default ReadOnly Property Item(ByVal Index As Integer) As abaIEdifactRI90.EDI_RG130
    ''' <summary>
    ''' The Integer selects an operation and the ByRef Array carries its arguments. Because the
    ''' array is ByRef, the implementation may hand back a different array through rvntParams.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object
    ''' <summary>
    ''' Typed Object, so callers must cast the result to whatever enumerator the implementation
    ''' returns.
    ''' </summary>
    Function NewEnum() As Object
End Interface

Public Interface EDI_RG130col
    Inherits _EDI_RG130col
End Interface

''' <summary>
''' Condition record with an amount, a percentage, a base amount and a quantity with unit and
''' quantity kind. _EDI_RG210 repeats every member in the same order and adds only PosNR.
''' </summary>
Public Interface _EDI_RG140
    Sub Clear()
    Property Key() As String
    Property Code() As String
    Property Kalkulatiosstufe() As Integer
    Property Prozentsatz() As Double
    Property Betrag() As Double
    Property Beschreibung() As String
    Property Menge() As Double
    Property Mengeneinheit() As String
    ''' <summary>
    ''' Mengenart is a Short, while the matching Menge is a Double. Implementations must keep these
    ''' widths to match the interface.
    ''' </summary>
    Property Mengenart() As Short
    Property Basisbetrag() As Double
    Property ediRate() As Double
    Property MengeneinheitRate() As String
    Property MwStSatz() As Double
    Property Konditionsart() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_RG140
    Inherits _EDI_RG140
End Interface

Public Interface _EDI_RG140col
    Sub Add(ByRef IVx As abaIEdifactRI90.EDI_RG140)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As abaIEdifactRI90.EDI_RG140
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_RG140col
    Inherits _EDI_RG140col
End Interface

''' <summary>
''' Line-item record with position and sub-position numbers, article identifiers, quantities, unit
''' prices and line totals. Prices and amounts are Double, Preisbasis is an Integer, and the
''' Kennzeichen flags are Strings.
''' </summary>
Public Interface _EDI_RG200
    Sub Clear()
    Property Positionsnummer() As Integer
    Property Unterpositionsnummer() As Integer
    Property EAN_Fakturiereinheit() As String
    Property UPC_Fakturiereinheit() As String
    Property ArtikelnummerdesKunden() As String
    Property ArtikelnummerdesLieferanten() As String
    Property ProduktWarengruppe() As String
    Property Artikelbezeichnung1() As String
    Property Artikelbezeichnung2() As String
    Property Artikelgroesse() As String
    Property Artikelfarbe() As String
    Property Artikelsorte() As String
    Property ArtikelHandelsklasse() As String
    Property BerechneteMenge() As Double
    Property Mengeneinheit() As String
    Property Mengenart() As Short
    Property gelieferteMenge() As Double
    Property GratisMenge() As Double
    Property MengejeGebinde() As Double
    Property Waehrung() As String
    Property MWStSatzdesArtikels() As Double
    Property NettoStueckpreis() As Double
    Property BruttoStueckpreis() As Double
    Property VerkaufspreisjeEinheit() As Double
    Property AktionspreisjeEinheit() As Double
    Property KatalogListenpreisjeEinheit() As Double
    Property Preisbasis() As Integer
    Property NettoWarenwert() As Double
    Property BruttoWarenwert() As Double
    Property Verkaufswert() As Double
    Property Schwundbetrag() As Double
    Property SummeArtikelzuUndAbschlaege() As Double
    Property GesamtsteuerbetragjePosition() As Double
    Property KennzeichenLeergut() As String
    Property AnzahlVerpackungen() As Integer
    Property KennzeichenGebinde() As String
    Property KennzeichenFakturiereinheit() As String
    Property NummerderAktionsvariante() As String
    Property Zolltarifnummer() As String
    Property SerienNummer() As String
    Property ChargenNummer() As String
    Property KHKArtikelnummer() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_RG200
    Inherits _EDI_RG200
End Interface

Public Interface _EDI_RG200col
    ''' <summary>
    ''' Global-qualified names here resolve to the same types as the unqualified ones in
    ''' _EDI_RG130col and _EDI_RG140col, because the namespace is Global.abaIEdifactRI90. Likewise,
    ''' System.Array is the same type as Array.
    ''' </summary>
    Sub Add(ByRef IVx As Global.abaIEdifactRI90.EDI_RG200)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As Global.abaIEdifactRI90.EDI_RG200
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_RG200col
    Inherits _EDI_RG200col
End Interface

''' <summary>
''' Same members as _EDI_RG140 plus PosNR. The two are separate interfaces with no inheritance
''' between them, so code cannot treat one as the other without a conversion.
''' </summary>
Public Interface _EDI_RG210
    Sub Clear()
    Property Key() As String
    Property Code() As String
    Property Kalkulatiosstufe() As Integer
    Property Prozentsatz() As Double
    Property Betrag() As Double
    Property Beschreibung() As String
    Property Menge() As Double
    Property Mengeneinheit() As String
    Property Mengenart() As Short
    Property Basisbetrag() As Double
    Property ediRate() As Double
    Property MengeneinheitRate() As String
    Property MwStSatz() As Double
    Property Konditionsart() As String
    ''' <summary>
    ''' PosNR is an Integer like Positionsnummer in _EDI_RG200, which lets a condition be matched to
    ''' a line item by value.
    ''' </summary>
    Property PosNR() As Integer
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_RG210
    Inherits _EDI_RG210
End Interface

Public Interface _EDI_RG210col
    Sub Add(ByRef IVx As Global.abaIEdifactRI90.EDI_RG210)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As Global.abaIEdifactRI90.EDI_RG210
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_RG210col
    Inherits _EDI_RG210col
End Interface

''' <summary>
''' Carries the five text slots of _EDI_RG130 without TextCode, adding PosNR instead.
''' </summary>
Public Interface _EDI_RG220
    Sub Clear()
    Property Text1() As String
    Property Text2() As String
    Property Text3() As String
    Property Text4() As String
    Property Text5() As String
    Property PosNR() As Integer
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_RG220
    Inherits _EDI_RG220
End Interface

Public Interface _EDI_RG220col
    Sub Add(ByRef IVx As Global.abaIEdifactRI90.EDI_RG220)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As Global.abaIEdifactRI90.EDI_RG220
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_RG220col
    Inherits _EDI_RG220col
End Interface

''' <summary>
''' Totals record with one quantity, gross and net amounts, and a position count. No collection
''' interface is declared for it.
''' </summary>
Public Interface _EDI_RG300
    Sub Clear()
    Property Gesamtmenge() As Double
    Property GesamtbetragBrutto() As Double
    Property GesamtbetragNetto() As Double
    Property AnzahlPositionen() As Integer
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_RG300
    Inherits _EDI_RG300
End Interface

''' <summary>
''' Holds three fixed slots of six fields each, suffixed 1 to 3, one per tax rate, followed by
''' overall totals. A fourth rate has no field and would need new members on the interface and on
''' every implementation.
''' </summary>
Public Interface _EDI_RG400
    Sub Clear()
    Property AnzahlPositionen() As Integer
    Property MwStSatz1() As Double
    Property WarenbetragMwStSatz1() As Double
    Property BetragZuAbschlaegeMwStSatz1() As Double
    Property SteuerpflichtigerBetragMwStSatz1() As Double
    Property MwStBetrag1() As Double
    Property GesamtverkaufswertMwStSatz1() As Double
    Property MwStSatz2() As Double
    Property WarenbetragMwStSatz2() As Double
    Property BetragZuAbschlaegeMwStSatz2() As Double
    Property SteuerpflichtigerBetragMwStSatz2() As Double
    Property MwStBetrag2() As Double
    Property GesamtverkaufswertMwStSatz2() As Double
    Property MwStSatz3() As Double
    Property WarenbetragMwStSatz3() As Double
    Property BetragZuAbschlaegeMwStSatz3() As Double
    Property SteuerpflichtigerBetragMwStSatz3() As Double
    Property MwStBetrag3() As Double
    Property GesamtverkaufswertMwStSatz3() As Double
    Property Gesamtverkaufswert() As Double
    Property gesamterMwStBetrag() As Double
    Property GesamtbetragderZuAbschlaege() As Double
    Property gesamtersteuerpflichtigerBetrag() As Double
    Property SkontofaehigerBetrag() As Double
    Property Rechnungsendwert() As Double
    Property gesamterLeergutbetrag() As Double
    Property Waehrung() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_RG400
    Inherits _EDI_RG400
End Interface

End Namespace
