' Type-library interfaces of landeZa that the wrappers implement and that were not yet
' declared here: each coclass interface X (inheriting its default interface _X) and the
' default interfaces that had no declaration, with the members the wrappers implement.

Namespace landeZa

''' <summary>
''' Default interface of the IO115 record. It declares only Clear and the two user property members,
''' which is exactly what the wrapper class implements.
''' </summary>
Public Interface _EDI_IO115
    Sub Clear()
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

''' <summary>
''' The coclass interface adds nothing, so a class implementing EDI_IO115 also satisfies _EDI_IO115,
''' and COM clients see one type.
''' </summary>
Public Interface EDI_IO115
    Inherits _EDI_IO115
End Interface

''' <summary>
''' Collection contract shared by the IO collections here: Add, Remove by index, Count as a
''' function, Clear, an indexed Item, vntUniversal and NewEnum.
''' </summary>
Public Interface _EDI_IO115col
    ''' <summary>
    ''' ByRef keeps the COM by-reference calling convention for the record being added.
    ''' </summary>
    Sub Add(ByRef IVx As landeZa.EDI_IO115)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    ''' <summary>
    ''' Default lets callers write col(i) instead of col.Item(i).
    ''' </summary>
    Default ReadOnly Property Item(ByVal Index As Integer) As landeZa.EDI_IO115
    ''' <summary>
    ''' Takes a function code and a by-reference array, so a call can return values through
    ''' rvntParams as well as through its Object result.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    ''' <summary>
    ''' Typed Object, so the enumerator reaches COM as a plain Variant.
    ''' </summary>
    Function NewEnum() As Object
End Interface

Public Interface EDI_IO115col
    Inherits _EDI_IO115col
End Interface

''' <summary>
''' Address record. Every field is a String except the Short IO_Belegezaehler and the Integer
''' IO_Fehlernummer.
''' </summary>
Public Interface _EDI_IO120
    Sub Clear()
    Property IO_Belegezaehler() As Short
    Property IO_Adresscode() As String
    Property IO_ILN() As String
    Property IO_Name1() As String
    Property IO_Name2() As String
    Property IO_Name3() As String
    Property IO_Strasse1() As String
    Property IO_Strasse2() As String
    Property IO_Strasse3() As String
    Property IO_Ort() As String
    Property IO_Plz() As String
    Property IO_Land() As String
    Property IO_Bearbeiter() As String
    Property IO_BerabeiterTel() As String
    Property IO_BearbeiterFax() As String
    Property IO_BearbeiterEmail() As String
    Property IO_Abteilung() As String
    Property IO_KaeuferNR() As String
    Property IO_RGempfNR() As String
    Property IO_LiefNR() As String
    Property IO_WarenempfNR() As String
    Property IO_Referenzzeichen() As String
    Property IO_LieferantenNR() As String
    ''' <summary>
    ''' Each record type carries its own IO_Fehlernummer and IO_Fehlertext pair.
    ''' </summary>
    Property IO_Fehlernummer() As Integer
    Property IO_Fehlertext() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IO120
    Inherits _EDI_IO120
End Interface

Public Interface _EDI_IO120col
    Sub Add(ByRef IVx As landeZa.EDI_IO120)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As landeZa.EDI_IO120
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IO120col
    Inherits _EDI_IO120col
End Interface

''' <summary>
''' Position record. Quantities and prices are Double, so sums and comparisons follow floating-point
''' rounding, unlike the Decimal costs of the cost library.
''' </summary>
Public Interface _EDI_IO200
    Sub Clear()
    Property IO_Belegezaehler() As Short
    Property IO_Positionsnummer() As Integer
    Property IO_UposNr() As Integer
    Property IO_EAN() As String
    Property IO_UPC() As String
    Property IO_ArtikelnrKaeufer() As String
    Property IO_ArtikelnrLieferant() As String
    Property IO_Artikelbezeichnung1() As String
    Property IO_Artikelbezeichnung2() As String
    Property IO_Bestellmenge() As Double
    Property IO_Mengeneinheit() As String
    Property IO_Mengenart() As Short
    Property IO_BruttoPreisPos() As Double
    Property IO_NettoPreisPos() As Double
    Property IO_NettoPreisStueck() As Double
    Property IO_BruttoPreisStueck() As Double
    ''' <summary>
    ''' IO_PreisEinheit is a String, while IO_Preisbasis is an Integer.
    ''' </summary>
    Property IO_PreisEinheit() As String
    Property IO_Preisbasis() As Integer
    Property IO_Artikelvariante() As Integer
    Property IO_Fehlernummer() As Integer
    Property IO_Fehlertext() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IO200
    Inherits _EDI_IO200
End Interface

Public Interface _EDI_IO200Col
    Sub Add(ByRef IVx As landeZa.EDI_IO200)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As landeZa.EDI_IO200
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IO200Col
    Inherits _EDI_IO200Col
End Interface

''' <summary>
''' Text record: five text lines plus an Integer IO_Positionsnummer.
''' </summary>
Public Interface _EDI_IO210
    Sub Clear()
    Property IO_Belegezaehler() As Short
    Property IO_Textcode() As String
    Property IO_Text1() As String
    Property IO_Text2() As String
    Property IO_Text3() As String
    Property IO_Text4() As String
    Property IO_Text5() As String
    Property IO_Positionsnummer() As Integer
    Property IO_Fehlernummer() As Integer
    Property IO_Fehlertext() As String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IO210
    Inherits _EDI_IO210
End Interface

Public Interface _EDI_IO210Col
    Sub Add(ByRef IVx As landeZa.EDI_IO210)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As landeZa.EDI_IO210
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IO210Col
    Inherits _EDI_IO210Col
End Interface

''' <summary>
''' For IO220 and IO300 only the coclass interfaces are declared here. Each adds UserDefinedProperty
''' on top of its default interface.
''' </summary>
Public Interface EDI_IO220
    Inherits _EDI_IO220
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IO220Col
    Inherits _EDI_IO220Col
    ''' <summary>
    ''' Adds vntUniversal with the same signature the other IO collections declare.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object
End Interface

Public Interface EDI_IO300
    Inherits _EDI_IO300
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IO300Col
    Inherits _EDI_IO300Col
    ''' <summary>
    ''' Same addition for the IO300 list.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object
End Interface

End Namespace
