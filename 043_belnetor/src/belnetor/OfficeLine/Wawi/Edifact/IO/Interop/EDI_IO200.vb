' Exposes one EDI_IO200 record to COM clients by forwarding each property of landeZa.EDI_IO200 to
' the real record in _realObject. The record is either passed in, as EDI_IO200Col.Item does on
' every read, or created by the parameterless constructor. Numeric, text and price values pass
' straight through, with one name mapped to a differently named record member. UserProperties is
' wrapped or unwrapped on each access, and UserDefinedProperty writes go through COMInteropHelper
' first.
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.Edifact.IO.Interop
<System.Runtime.InteropServices.ProgId("landeZa.EDI_IO200")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.Guid("86ef3cac-8021-44a9-bede-944dcaeaeaac")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(landeZa._EDI_IO200))> _
Public Class EDI_IO200
    Implements landeZa.EDI_IO200

    ''' <summary>
    ''' The wrapper's only state; each property reads and writes this record through GetRealObject.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO200

    ''' <summary>
    ''' EDI_IO200Col.Item calls this for each indexed read, wrapping the record it holds.
    ''' </summary>
    Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO200)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Public and parameterless so a COM client can create the object by its ProgId, which starts
    ''' it with an empty record of its own.
    ''' </summary>
    Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO200
    End Sub

    ''' <summary>
    ''' EDI_IO200Col.Add depends on this to turn a COM-supplied wrapper into the record it stores.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO200
        Return _realObject
    End Function

    ''' <summary>
    ''' The record's own Clear decides what is reset; the wrapper adds nothing.
    ''' </summary>
    Public Sub Clear() Implements landeZa.EDI_IO200.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' A 16-bit Short, so settable values run only from -32768 to 32767, while the position and
    ''' variant numbers below are Integer.
    ''' </summary>
    Public Property IO_Belegezaehler() As Short Implements landeZa.EDI_IO200.IO_Belegezaehler
        Get
            Return GetRealObject.IO_Belegezaehler
        End Get
        Set(ByVal Value As Short)
            GetRealObject.IO_Belegezaehler = Value
        End Set
    End Property

    Public Property IO_Positionsnummer() As Integer Implements landeZa.EDI_IO200.IO_Positionsnummer
        Get
            Return GetRealObject.IO_Positionsnummer
        End Get
        Set(ByVal Value As Integer)
            GetRealObject.IO_Positionsnummer = Value
        End Set
    End Property

    ''' <summary>
    ''' The COM name IO_UposNr maps to the record member IO_UposNummer, so renaming either side must
    ''' keep this pairing.
    ''' </summary>
    Public Property IO_UposNr() As Integer Implements landeZa.EDI_IO200.IO_UposNr
        Get
            Return GetRealObject.IO_UposNummer
        End Get
        Set(ByVal Value As Integer)
            GetRealObject.IO_UposNummer = Value
        End Set
    End Property

    ''' <summary>
    ''' The string properties pass text through unchanged, with no trimming or length check here, so
    ''' empty strings and Nothing reach the record as sent.
    ''' </summary>
    Public Property IO_EAN() As String Implements landeZa.EDI_IO200.IO_EAN
        Get
            Return GetRealObject.IO_EAN
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_EAN = Value
        End Set
    End Property

    Public Property IO_UPC() As String Implements landeZa.EDI_IO200.IO_UPC
        Get
            Return GetRealObject.IO_UPC
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_UPC = Value
        End Set
    End Property

    Public Property IO_ArtikelnrKaeufer() As String Implements landeZa.EDI_IO200.IO_ArtikelnrKaeufer
        Get
            Return GetRealObject.IO_ArtikelnrKaeufer
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_ArtikelnrKaeufer = Value
        End Set
    End Property

    Public Property IO_ArtikelnrLieferant() As String Implements landeZa.EDI_IO200.IO_ArtikelnrLieferant
        Get
            Return GetRealObject.IO_ArtikelnrLieferant
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_ArtikelnrLieferant = Value
        End Set
    End Property

    Public Property IO_Artikelbezeichnung1() As String Implements landeZa.EDI_IO200.IO_Artikelbezeichnung1
        Get
            Return GetRealObject.IO_Artikelbezeichnung1
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Artikelbezeichnung1 = Value
        End Set
    End Property

    Public Property IO_Artikelbezeichnung2() As String Implements landeZa.EDI_IO200.IO_Artikelbezeichnung2
        Get
            Return GetRealObject.IO_Artikelbezeichnung2
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Artikelbezeichnung2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Double values are not rounded on the way through, so 0.1 + 0.2 from a client is stored as
    ''' 0.30000000000000004.
    ''' </summary>
    Public Property IO_Bestellmenge() As Double Implements landeZa.EDI_IO200.IO_Bestellmenge
        Get
            Return GetRealObject.IO_Bestellmenge
        End Get
        Set(ByVal Value As Double)
            GetRealObject.IO_Bestellmenge = Value
        End Set
    End Property

    Public Property IO_Mengeneinheit() As String Implements landeZa.EDI_IO200.IO_Mengeneinheit
        Get
            Return GetRealObject.IO_Mengeneinheit
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Mengeneinheit = Value
        End Set
    End Property

    ''' <summary>
    ''' Short, with the same -32768 to 32767 limit as the counter.
    ''' </summary>
    Public Property IO_Mengenart() As Short Implements landeZa.EDI_IO200.IO_Mengenart
        Get
            Return GetRealObject.IO_Mengenart
        End Get
        Set(ByVal Value As Short)
            GetRealObject.IO_Mengenart = Value
        End Set
    End Property

    ''' <summary>
    ''' Each of the four price properties is stored on its own. Setting one price here never
    ''' recalculates the others, even when quantity or price basis changes.
    ''' </summary>
    Public Property IO_BruttoPreisPos() As Double Implements landeZa.EDI_IO200.IO_BruttoPreisPos
        Get
            Return GetRealObject.IO_BruttoPreisPos
        End Get
        Set(ByVal Value As Double)
            GetRealObject.IO_BruttoPreisPos = Value
        End Set
    End Property

    Public Property IO_NettoPreisPos() As Double Implements landeZa.EDI_IO200.IO_NettoPreisPos
        Get
            Return GetRealObject.IO_NettoPreisPos
        End Get
        Set(ByVal Value As Double)
            GetRealObject.IO_NettoPreisPos = Value
        End Set
    End Property

    Public Property IO_NettoPreisStueck() As Double Implements landeZa.EDI_IO200.IO_NettoPreisStueck
        Get
            Return GetRealObject.IO_NettoPreisStueck
        End Get
        Set(ByVal Value As Double)
            GetRealObject.IO_NettoPreisStueck = Value
        End Set
    End Property

    Public Property IO_BruttoPreisStueck() As Double Implements landeZa.EDI_IO200.IO_BruttoPreisStueck
        Get
            Return GetRealObject.IO_BruttoPreisStueck
        End Get
        Set(ByVal Value As Double)
            GetRealObject.IO_BruttoPreisStueck = Value
        End Set
    End Property

    Public Property IO_PreisEinheit() As String Implements landeZa.EDI_IO200.IO_PreisEinheit
        Get
            Return GetRealObject.IO_PreisEinheit
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_PreisEinheit = Value
        End Set
    End Property

    ''' <summary>
    ''' An Integer passed straight to the record, with no check against the price fields.
    ''' </summary>
    Public Property IO_Preisbasis() As Integer Implements landeZa.EDI_IO200.IO_Preisbasis
        Get
            Return GetRealObject.IO_Preisbasis
        End Get
        Set(ByVal Value As Integer)
            GetRealObject.IO_Preisbasis = Value
        End Set
    End Property

    Public Property IO_Artikelvariante() As Integer Implements landeZa.EDI_IO200.IO_Artikelvariante
        Get
            Return GetRealObject.IO_Artikelvariante
        End Get
        Set(ByVal Value As Integer)
            GetRealObject.IO_Artikelvariante = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer error number, stored apart from IO_Fehlertext; setting one leaves the other as it
    ''' was.
    ''' </summary>
    Public Property IO_Fehlernummer() As Integer Implements landeZa.EDI_IO200.IO_Fehlernummer
        Get
            Return GetRealObject.IO_Fehlernummer
        End Get
        Set(ByVal Value As Integer)
            GetRealObject.IO_Fehlernummer = Value
        End Set
    End Property

    Public Property IO_Fehlertext() As String Implements landeZa.EDI_IO200.IO_Fehlertext
        Get
            Return GetRealObject.IO_Fehlertext
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Fehlertext = Value
        End Set
    End Property

    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements landeZa.EDI_IO200.UserProperties
        Get
            ' Returns Nothing when the record has no collection. Otherwise every read creates a
            ' new Interop90 wrapper over the record's collection.
            If GetRealObject.UserProperties Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(GetRealObject.UserProperties)
            End If
        End Get

        Set(ByVal Value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing clears the record's collection. Anything else must be a
            ' Sagede.OfficeLine.Interop90.UserPropertyCollection, because DirectCast throws
            ' InvalidCastException otherwise, and its unwrapped collection is stored.
            If Value Is Nothing Then
                GetRealObject.UserProperties = Nothing
            Else
                GetRealObject.UserProperties = DirectCast(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
            End If
        End Set

    End Property

    Public Property UserDefinedProperty(ByVal name As String) As Object Implements landeZa.EDI_IO200.UserDefinedProperty
        Get
            ' The getter passes name as given, without the HandleString step the setter applies.
            Return GetRealObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' The setter runs name through COMInteropHelper.HandleString before the value is
            ' stored under it.
            COMInteropHelper.HandleString(name)
            GetRealObject.UserDefinedProperty(name) = value
        End Set
    End Property

End Class
End Namespace
