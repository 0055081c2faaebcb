' Type-library interfaces of selreLio that the wrappers implement and that were not yet
' declared here: each coclass interface X (inheriting its default interface _X) and the
' default interfaces that had no declaration, with the members the wrappers implement.

Namespace selreLio

''' <summary>
''' The record interfaces declared in full here (_EDI_IL120, _EDI_IL140, _EDI_IL190, _EDI_IL200,
''' _EDI_IL210 and _EDI_IL220) share one shape: Clear, a Short IL_Belegezaehler, a String
''' IL_VERSION, the record's own fields, an Integer IL_Fehlernummer with IL_Fehlertext, and the
''' UserProperties and UserDefinedProperty pair. A wrapper implementing one of them must supply
''' every one of these members.
''' </summary>
Public Interface _EDI_IL120
    Sub Clear()
    Property IL_Belegezaehler() As Short
    ''' <summary>
    ''' [String] is the escaped keyword form and names the same System.String type as the plain
    ''' String used from _EDI_IL190 on, so an implementation may use either spelling.
    ''' </summary>
    Property IL_VERSION() As [String]
    Property IL_Adresscode() As [String]
    Property IL_ILN() As [String]
    Property IL_Name1() As [String]
    Property IL_Name2() As [String]
    Property IL_Name3() As [String]
    Property IL_Strasse1() As [String]
    Property IL_Strasse2() As [String]
    Property IL_Strasse3() As [String]
    Property IL_Ort() As [String]
    Property IL_Plz() As [String]
    Property IL_Land() As [String]
    Property IL_UmsatzsteuerID() As [String]
    Property IL_Steuernummer() As [String]
    Property IL_InterneID() As [String]
    Property IL_ExterneID() As [String]
    Property IL_Abteilung() As [String]
    Property IL_Bearbeiter() As [String]
    Property IL_Telefon() As [String]
    ''' <summary>
    ''' The error number is an Integer while the record counter is a Short; implementations must use
    ''' these exact types or their Implements clauses will not match.
    ''' </summary>
    Property IL_Fehlernummer() As Integer
    Property IL_KTO() As [String]
    Property IL_Fehlertext() As [String]
    Property IL_BerabeiterTel() As [String]
    Property IL_BearbeiterFax() As [String]
    Property IL_BearbeiterEmail() As [String]
    ''' <summary>
    ''' UserProperties is typed with the OLSysIInterop90 collection, not a selreLio type, and is
    ''' read-write, so an implementation needs both a getter and a setter.
    ''' </summary>
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    ''' <summary>
    ''' Indexed by a name and typed Object, so callers get late-bound values they must cast; being
    ''' read-write, it also needs both accessors.
    ''' </summary>
    Property UserDefinedProperty(ByVal name As String) As System.Object
End Interface

''' <summary>
''' Adds no members, so implementing EDI_IL120 means implementing exactly the _EDI_IL120 members; a
''' value typed EDI_IL120 can be used wherever _EDI_IL120 is expected, but not the other way round.
''' </summary>
Public Interface EDI_IL120
    Inherits _EDI_IL120
End Interface

''' <summary>
''' The collection interfaces declared in full here share one shape: Add, Remove by position, Count,
''' Clear, a default Item, vntUniversal and NewEnum. Only the element type differs.
''' </summary>
Public Interface _EDI_IL120col
    ''' <summary>
    ''' The element is passed ByRef, so an implementation receives the caller's variable and could
    ''' replace the reference in it; if the caller passes an expression, VB copies it to a hidden
    ''' temporary and any replacement is lost.
    ''' </summary>
    Sub Add(ByRef IVx As selreLio.EDI_IL120)
    Sub Remove(ByVal index As Integer)
    ''' <summary>
    ''' Count is declared as a Function, so an implementation must satisfy it with a Function, not
    ''' with a ReadOnly Property.
    ''' </summary>
    Function Count() As Integer
    Sub Clear()
    ''' <summary>
    ''' Being Default, col(i) is shorthand for col.Item(i).
    ''' </summary>
    Default ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL120
    ''' <summary>
    ''' Takes a numeric function selector and an argument array passed ByRef, so an implementation
    ''' can hand results back through rvntParams as well as through the Object result.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    ''' <summary>
    ''' The enumerator comes back as a plain Object, so a caller must cast it to an enumerator type
    ''' before using it.
    ''' </summary>
    Function NewEnum() As Object
End Interface

Public Interface EDI_IL120col
    Inherits _EDI_IL120col
End Interface

Public Interface _EDI_IL140
    Sub Clear()
    Property IL_Belegezaehler() As Short
    Property IL_VERSION() As [String]
    Property IL_Transportart() As [String]
    Property IL_Frachtfuehrer() As [String]
    Property IL_Fehlernummer() As Integer
    Property IL_Fehlertext() As [String]
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As System.Object
End Interface

Public Interface EDI_IL140
    Inherits _EDI_IL140
End Interface

Public Interface _EDI_IL140col
    Sub Add(ByRef IVx As selreLio.EDI_IL140)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL140
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IL140col
    Inherits _EDI_IL140col
End Interface

''' <summary>
''' EDI_IL145 takes its other members from _EDI_IL145 and declares UserDefinedProperty itself. An
''' implementation therefore binds this member with Implements EDI_IL145.UserDefinedProperty rather
''' than through _EDI_IL145.
''' </summary>
Public Interface EDI_IL145
    Inherits _EDI_IL145
    Property UserDefinedProperty(ByVal name As String) As System.Object
End Interface

''' <summary>
''' Like EDI_IL145, this coclass interface declares vntUniversal itself, on top of the inherited
''' _EDI_IL145col members, with the same selector and ByRef argument array as the fully declared
''' collections.
''' </summary>
Public Interface EDI_IL145col
    Inherits _EDI_IL145col
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
End Interface

''' <summary>
''' Same arrangement as EDI_IL145, applied to the _EDI_IL150 record.
''' </summary>
Public Interface EDI_IL150
    Inherits _EDI_IL150
    Property UserDefinedProperty(ByVal name As String) As System.Object
End Interface

''' <summary>
''' Same arrangement as EDI_IL145col, applied to _EDI_IL150col.
''' </summary>
Public Interface EDI_IL150col
    Inherits _EDI_IL150col
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
End Interface

''' <summary>
''' Adds the hierarchy links IL_HierarchieID and IL_HierarchieStammID, which _EDI_IL200, _EDI_IL210
''' and _EDI_IL220 also carry.
''' </summary>
Public Interface _EDI_IL190
    Sub Clear()
    Property IL_Belegezaehler() As Short
    Property IL_VERSION() As String
    Property IL_HierarchieID() As String
    Property IL_HierarchieStammID() As String
    ''' <summary>
    ''' These counts and amounts are Strings, with only IL_Mengenart a Short, so numeric values are
    ''' formatted by whoever writes them and parsed by whoever reads them.
    ''' </summary>
    Property IL_AnzahlPackstuecke() As String
    Property IL_VerpackungsartBezeichnung() As String
    Property IL_Mengebestellt() As String
    Property IL_MengeproVerpackung() As String
    Property IL_AnzahlVerbraucherHandelseinheit() As String
    Property IL_Mengeneinheit() As String
    Property IL_Mengenart() As Short
    Property IL_Seriennummer() As String
    Property IL_SSCCCode() As String
    Property IL_Fehlernummer() As Integer
    Property IL_Fehlertext() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IL190
    Inherits _EDI_IL190
End Interface

Public Interface _EDI_IL190col
    Sub Add(ByRef IVx As selreLio.EDI_IL190)
    ''' <summary>
    ''' Int32 is the same type as Integer, so this signature matches the Integer-based collection
    ''' interfaces.
    ''' </summary>
    Sub Remove(ByVal index As Int32)
    Function Count() As Int32
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Int32) As selreLio.EDI_IL190
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IL190col
    Inherits _EDI_IL190col
End Interface

Public Interface _EDI_IL200
    Sub Clear()
    Property IL_Belegezaehler() As Short
    Property IL_HierarchieID() As String
    Property IL_HierarchieStammID() As String
    Property IL_VERSION() As String
    Property IL_Positionsnummer() As Integer
    Property IL_PosNrAuftrag() As Integer
    Property IL_EAN() As String
    Property IL_UPC() As String
    Property IL_ArtikelnummerKunde() As String
    Property IL_ArtikelnummerLieferant() As String
    Property IL_Artikelbezeichnung1() As String
    Property IL_Artikelbezeichnung2() As String
    ''' <summary>
    ''' Quantity and price are Double here, while IL_MengeJeGebinde stays a String, so one record
    ''' mixes numeric and text amounts.
    ''' </summary>
    Property IL_Menge() As Double
    Property IL_Mengeneinheit() As String
    Property IL_Mengenart() As Short
    Property IL_MengeJeGebinde() As String
    Property IL_Verkaufspreis() As Double
    Property IL_Artikelvarinate() As Integer
    Property IL_Fehlernummer() As Integer
    Property IL_Fehlertext() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IL200
    Inherits _EDI_IL200
End Interface

''' <summary>
''' Spelled with a capital Col, unlike _EDI_IL120col; VB names are case-insensitive, so the spelling
''' alone never distinguishes two interfaces.
''' </summary>
Public Interface _EDI_IL200Col
    Sub Add(ByRef IVx As selreLio.EDI_IL200)
    Sub Remove(ByVal index As Int32)
    Function Count() As Int32
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Int32) As selreLio.EDI_IL200
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IL200Col
    Inherits _EDI_IL200Col
End Interface

Public Interface _EDI_IL210
    Sub Clear()
    Property IL_Belegezaehler() As Short
    Property IL_HierarchieID() As String
    Property IL_HierarchieStammID() As String
    Property IL_VERSION() As String
    ''' <summary>
    ''' The date is held as a String, not a Date, so its format is whatever the writer puts in.
    ''' </summary>
    Property IL_Datum() As String
    Property IL_ReferenzCode() As String
    Property IL_Referenznummer() As String
    Property IL_Fehlernummer() As Integer
    Property IL_Fehlertext() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IL210
    Inherits _EDI_IL210
End Interface

Public Interface _EDI_IL210Col
    Sub Add(ByRef IVx As selreLio.EDI_IL210)
    Sub Remove(ByVal index As Int32)
    Function Count() As Int32
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Int32) As selreLio.EDI_IL210
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IL210Col
    Inherits _EDI_IL210Col
End Interface

Public Interface _EDI_IL220
    Sub Clear()
    Property IL_Belegezaehler() As Short
    Property IL_HierarchieID() As String
    Property IL_HierarchieStammID() As String
    Property IL_VERSION() As String
    ''' <summary>
    ''' Five separate free-text lines; nothing in the interface limits their length.
    ''' </summary>
    Property IL_Text1() As String
    Property IL_Text2() As String
    Property IL_Text3() As String
    Property IL_Text4() As String
    Property IL_Text5() As String
    Property IL_Fehlernummer() As Integer
    Property IL_Fehlertext() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IL220
    Inherits _EDI_IL220
End Interface

Public Interface _EDI_IL220Col
    Sub Add(ByRef IVx As selreLio.EDI_IL220)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL220
    ''' <summary>
    ''' Array here is System.Array, the same type the other collections spell in full.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IL220Col
    Inherits _EDI_IL220Col
End Interface

''' <summary>
''' Same arrangement as EDI_IL145, applied to the _EDI_IL240 record.
''' </summary>
Public Interface EDI_IL240
    Inherits _EDI_IL240
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IL240Col
    Inherits _EDI_IL240Col
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object
End Interface

''' <summary>
''' Same arrangement as EDI_IL145, applied to the _EDI_IL300 record, with EDI_IL300Col likewise
''' adding vntUniversal.
''' </summary>
Public Interface EDI_IL300
    Inherits _EDI_IL300
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IL300Col
    Inherits _EDI_IL300Col
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object
End Interface

End Namespace
