' Type-library interfaces of zalbeDex that the wrappers implement and that were not yet
' declared here: each coclass interface X (inheriting its default interface _X) and the
' default interfaces that had no declaration, with the members the wrappers implement.

Namespace zalbeDex

Public Interface EDI_ZA200
    Inherits _EDI_ZA200
    Inherits OLSysIInterop90._Stammdaten
End Interface

Public Interface EDI_ZA200Col
    Inherits _EDI_ZA200Col
End Interface

Public Interface _EDI_ZA250
    Sub Clear()
    Property ZA_Belegezaehler() As Short
    Property ZA_Fehlernummer() As Integer
    Property ZA_Fehlertext() As String
    Property ZA_Grund() As String
    Property ZA_BETRAG() As Double
End Interface

Public Interface EDI_ZA250
    Inherits _EDI_ZA250
    Inherits OLSysIInterop90._Stammdaten
End Interface

Public Interface _EDI_ZA250Col
    Sub Add(ByRef IVx As zalbeDex.EDI_ZA250)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As zalbeDex.EDI_ZA250
    Function NewEnum() As Object
End Interface

Public Interface EDI_ZA250Col
    Inherits _EDI_ZA250Col
End Interface

Public Interface _EDI_ZA300
    Sub Clear()
    Property ZA_Belegezaehler() As Short
    Property ZA_VERSION() As String
    Property ZA_Fehlernummer() As Integer
    Property ZA_Fehlertext() As String
    Property ZA_Zahlbetrag() As Double
    Property ZA_UeberwBetrag() As Double
    Property ZA_BerichtBetrag() As Double
End Interface

Public Interface EDI_ZA300
    Inherits _EDI_ZA300
    Inherits OLSysIInterop90._Stammdaten
End Interface

Public Interface _EDI_ZA300Col
    Sub Add(ByRef IVx As zalbeDex.EDI_ZA300)
    Sub Remove(ByVal index As Integer)
    Function Count() As Integer
    Sub Clear()
    Default ReadOnly Property Item(ByVal Index As Integer) As zalbeDex.EDI_ZA300
    Function NewEnum() As Object
End Interface

Public Interface EDI_ZA300Col
    Inherits _EDI_ZA300Col
End Interface

End Namespace
