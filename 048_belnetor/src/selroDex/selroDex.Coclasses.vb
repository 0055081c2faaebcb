' Type-library interfaces of selroDex that the wrappers implement and that were not yet
' declared here: each coclass interface X (inheriting its default interface _X) and the
' default interfaces that had no declaration, with the members the wrappers implement.

Namespace selroDex

''' <summary>
''' Default interface of the IV120 record. IV_Fehlernummer is its only Int32 property and the other
''' IV_ properties are strings. UserProperties and UserDefinedProperty give access to the host's
''' user-defined values.
''' </summary>
Public Interface _EDI_IV120
    Sub Clear()
    Property IV_VERSION() As System.String
    Property IV_ADRCode() As System.String
    Property IV_ILN() As System.String
    Property IV_Name1() As System.String
    Property IV_Name2() As System.String
    Property IV_Name3() As System.String
    Property IV_Strasse1() As System.String
    Property IV_Strasse2() As System.String
    Property IV_Strasse3() As System.String
    Property IV_Plz() As System.String
    Property IV_Ort() As System.String
    Property IV_Region() As System.String
    Property IV_Land() As System.String
    Property IV_Abteilung() As System.String
    Property IV_Bearbeiter() As System.String
    Property IV_ZUS_PARTNER_ID() As System.String
    Property IV_INTERNE_KD_ID() As System.String
    Property IV_INTERNE_LF_ID() As System.String
    Property IV_Fehlernummer() As System.Int32
    Property IV_KTO() As System.String
    Property IV_UIDNR() As System.String
    Property IV_Fehlertext() As System.String
    Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    ''' <summary>
    ''' UserDefinedProperty takes a name and returns Object, so a caller has to convert the value to
    ''' the type it expects.
    ''' </summary>
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

''' <summary>
''' EDI_IV120 declares no members of its own, so a caller that holds it reaches every member through
''' the inherited _EDI_IV120.
''' </summary>
Public Interface EDI_IV120
    Inherits _EDI_IV120
End Interface

Public Interface _EDI_IV120col
    ''' <summary>
    ''' Add takes the record ByRef, so an implementation is able to replace the reference that the
    ''' caller passed in.
    ''' </summary>
    Sub Add(ByRef IVx As selroDex.EDI_IV120)
    Sub Remove(ByVal index As Int32)
    Function Count() As Int32
    Sub Clear()
    ''' <summary>
    ''' Item is the Default property, so callers can index the list directly, as in list(0).
    ''' </summary>
    Default ReadOnly Property Item(ByVal Index As Integer) As selroDex.EDI_IV120
    Function vntUniversal(ByVal vlngFunction As Int32, ByRef rvntParams As System.Array) As Object
    Function NewEnum() As Object
End Interface

Public Interface EDI_IV120col
    Inherits _EDI_IV120col
End Interface

''' <summary>
''' These coclass interfaces, unlike EDI_IV120, add a member to the default interface they inherit.
''' Records add UserDefinedProperty and lists add vntUniversal.
''' </summary>
Public Interface EDI_IV200
    Inherits _EDI_IV200
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IV200Col
    Inherits _EDI_IV200Col
    Function vntUniversal(ByVal vlngFunction As Int32, ByRef rvntParams As System.Array) As Object
End Interface

Public Interface EDI_IV225
    Inherits _EDI_IV225
    Property UserDefinedProperty(ByVal name As String) As Object
End Interface

Public Interface EDI_IV225col
    Inherits _EDI_IV225col
    Function vntUniversal(ByVal vlngFunction As Int32, ByRef rvntParams As System.Array) As Object
End Interface

End Namespace
