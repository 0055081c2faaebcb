' Type-library interfaces of seltaZo that the wrappers implement and that were not yet
' declared here: each coclass interface X (inheriting its default interface _X) and the
' default interfaces that had no declaration, with the members the wrappers implement.

Namespace seltaZo

''' <summary>
''' Adds no members, so an EDI_BE105 offers exactly what _EDI_BE105 declares.
''' </summary>
Public Interface EDI_BE105
    Inherits _EDI_BE105
End Interface

''' <summary>
''' One flat address record. Every business field is a String property, followed by an Integer error
''' number with its text and two user-property accessors, and Clear is its only method.
''' </summary>
Public Interface _EDI_BE120
    Sub Clear()
    Property ADR_CODE() As String
    Property ILN() As String
    Property DUNS_CODE() As String
    Property INTERNE_KD_ID() As String
    Property INTERNE_LF_ID() As String
    Property UID_NUMMER() As String
    Property NAME_1() As String
    Property NAME_2() As String
    Property NAME_3() As String
    Property STR_1() As String
    Property STR_2() As String
    Property STR_3() As String
    Property ORT() As String
    Property REGION() As String
    Property PLZ() As String
    Property LAND() As String
    Property ABTEILUNG() As String
    Property BEARBEITER() As String
    Property BEAR_TELEFON() As String
    Property BEAR_FAX() As String
    Property BEAR_EMAIL() As String
    Property BEAR_X400() As String
    Property ZUS_PARTNER_ID() As String
    Property ABLADESTELLE() As String
    Property WERK() As String
    Property KONTO_NR() As String
    Property BLZ() As String
    Property BEARB_FUNKTION() As String
    Property BEARB_TELEX() As String
    Property BANK_NAME() As String
    Property BANK_ORT() As String
    Property KONTOINHABER() As String
    Property PARTY_QUALIF() As String
    Property FISKAL_NUMMER() As String
    Property KHKKonto() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    ''' <summary>
    ''' It takes a name and is typed Object, so each name can hold any kind of value; VB callers
    ''' write it as obj.UserDefinedProperty("x").
    ''' </summary>
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

''' <summary>
''' Like EDI_BE105, it only re-exposes the members of its default interface _EDI_BE120.
''' </summary>
Public Interface EDI_BE120
    Inherits _EDI_BE120
End Interface

''' <summary>
''' This collection shape is shared by all three col interfaces here. Add and the default Item work
''' with typed entries, Remove and Item take Integer positions, Count is a function rather than a
''' property, and NewEnum returns Object.
''' </summary>
Public Interface _EDI_BE120col
    ''' <summary>
    ''' The entry is passed ByRef, so an implementation is able to reassign the caller's variable;
    ''' passing an expression instead of a variable hands over a temporary, and any reassignment is
    ''' lost.
    ''' </summary>
    Sub Add(ByRef IVx As seltaZo.EDI_BE120)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    ''' <summary>
    ''' Because Item is the Default property, col(i) reads the same entry as col.Item(i). It is
    ''' read-only, so entries change only through Remove and Add.
    ''' </summary>
    Default ReadOnly Property Item(ByVal Index As Integer) As seltaZo.EDI_BE120
    ''' <summary>
    ''' rvntParams is ByRef, so the implementation can hand a different array back in the caller's
    ''' variable.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    ''' <summary>
    ''' The interface neither inherits IEnumerable nor declares GetEnumerator, so For Each over a
    ''' variable typed as this interface does not compile; enumeration has to go through the Object
    ''' this returns.
    ''' </summary>
    Function NewEnum() As Object
End Interface

Public Interface EDI_BE120col
    Inherits _EDI_BE120col
End Interface

''' <summary>
''' Position record. Unlike _EDI_BE120 it mixes types, with Short position numbers, Double
''' quantities and amounts, and String codes and texts.
''' </summary>
Public Interface _EDI_BE200
    Sub Clear()
    ''' <summary>
    ''' As a Short, the position number must lie between -32768 and 32767. A value such as 40000
    ''' does not fit and fails when converted.
    ''' </summary>
    Property POS_NR() As Short
    Property U_POS_ANZEIGER() As String
    Property U_POS_NR() As Short
    Property U_POS_ZUORDNUNG() As String
    Property EAN_NR() As String
    Property UPC_NR() As String
    Property BY_ARTIKEL_NR() As String
    Property SU_ARTIKEL_NR() As String
    Property ISBN_NR() As String
    Property ARTIKEL_BEZ_1() As String
    Property ARTIKEL_BEZ_2() As String
    ''' <summary>
    ''' Quantities are Double, so a value such as 0.1 is stored as the nearest binary fraction, and
    ''' a sum over many positions can differ in its last digits from decimal arithmetic.
    ''' </summary>
    Property MENGE_BESTELL() As Double
    Property MENGE_GRATIS() As Double
    Property MENGEN_EINHEIT() As String
    Property MENGEN_ART() As Short
    Property LAGERFAEHIGKEIT() As String
    Property ART_BEZ_TYP() As String
    Property ART_EIGENSCH() As String
    Property MENGE_QUALIF() As String
    Property HANDLUNGSAUF() As String
    Property POS_NR_AUFTRAG() As Short
    Property EINHEIT_TYP() As String
    Property STRUKTUR() As String
    Property MENGE_GELIEF() As Double
    Property LERRGUT() As String
    ''' <summary>
    ''' The amounts are Double as well, so the same binary rounding applies to them as to the
    ''' quantities.
    ''' </summary>
    Property POS_NETTO_BETR() As Double
    Property POS_BRUTTO_BETR() As Double
    Property POS_ZU_AB_GES() As Double
    Property POS_STEUER_BETR() As Double
    Property PFANDARTIKEL() As String
    Property KHKArtikelnummer() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_BE200
    Inherits _EDI_BE200
End Interface

''' <summary>
''' Same collection shape as _EDI_BE120col, typed to EDI_BE200 entries.
''' </summary>
Public Interface _EDI_BE200col
    Sub Add(ByRef IVx As seltaZo.EDI_BE200)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As seltaZo.EDI_BE200
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_BE200col
    Inherits _EDI_BE200col
End Interface

''' <summary>
''' Date record in which DATUM, ZEIT and the period fields are Strings. This interface does no date
''' parsing or format check, so the format rests entirely on implementation and caller.
''' </summary>
Public Interface _EDI_BE205
    Sub Clear()
    ''' <summary>
    ''' This POS_NR is a Short, as in _EDI_BE200, and has the same range.
    ''' </summary>
    Property POS_NR() As Short
    Property DAT_QUALIFIER() As String
    Property DATUM() As String
    Property ZEIT() As String
    Property REF_CODE() As String
    Property REF_NUMMER() As String
    Property BESCHREIBUNG() As String
    Property DAT_TYP_FORMAT() As String
    Property ZEITRAUM_TAG() As String
    Property ZEITRAUM_STD() As String
    Property DATUM_KW_KW() As String
    Property DATUM_KW() As String
    Property DATUM_MO() As String
    Property Fehlernummer() As Integer
    Property FehlerText() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_BE205
    Inherits _EDI_BE205
End Interface

''' <summary>
''' Same collection shape again, typed to EDI_BE205 entries.
''' </summary>
Public Interface _EDI_BE205col
    Sub Add(ByRef IVx As seltaZo.EDI_BE205)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As seltaZo.EDI_BE205
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_BE205col
    Inherits _EDI_BE205col
End Interface

End Namespace
