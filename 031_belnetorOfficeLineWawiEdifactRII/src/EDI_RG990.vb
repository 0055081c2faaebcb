' Exposes an EDI record to COM clients by wrapping an inner
' belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG990 object and forwarding each member to it. All data
' lives in that inner object, so the wrapper holds nothing but the reference, and two wrappers
' built around the same inner object see each other's changes. Either constructor must run before
' any member is used: one wraps an existing object and the other creates a fresh one. Most
' properties pass values straight through. UserProperties converts between the COM collection
' interface and the concrete Interop90 wrapper, and the UserDefinedProperty setter sends the name
' through COMInteropHelper before forwarding it.
Imports System.Runtime.InteropServices

Imports belnetor.OfficeLine.Wawi.Edifact.RI
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Interop90
Imports OLSysIInterop90
Imports Sagede.Core.Tools


''' <summary>
''' ComDefaultInterface makes quavaVio._EDI_RG990 the interface COM clients bind to by default.
''' ClassInterfaceType.None stops an automatic class interface from being generated, so COM can
''' reach only members that implement an interface. Guid and ProgId fix the CLSID and the registered
''' name used to create the class by name.
''' </summary>
<ComDefaultInterface(GetType(quavaVio._EDI_RG990))>
<Guid("b9f07211-b672-4665-b0fb-77adfeaa16bc")>
<ProgId("quavaVio.EDI_RG990")>
<ClassInterface(ClassInterfaceType.None)>
Public Class EDI_RG990
    Implements quavaVio.EDI_RG990


#Region "Class members"
    ''' <summary>
    ''' This reference is the only field, and every property reads and writes through it. Neither
    ''' constructor checks it for Nothing, so if it is Nothing, every member access afterwards
    ''' throws a NullReferenceException.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG990
#End Region


#Region "Sub New"
    ''' <summary>
    ''' Used when .NET code already holds an inner object and needs a COM view of it. The wrapper
    ''' shares that instance rather than copying its values into itself.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG990)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' COM activation by ProgId needs a public parameterless constructor. This one also ensures the
    ''' wrapper never starts without an inner object.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG990()
    End Sub
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' This method has no Implements clause, so it does not implement a quavaVio._EDI_RG990 member
    ''' and COM clients cannot call it through that interface. It gives .NET callers, including code
    ''' that unwraps this class, direct access to the inner object.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG990
        Return _realObject
    End Function

    ''' <summary>
    ''' The reset is done entirely by the inner object's Clear. This wrapper has no state of its own
    ''' to reset.
    ''' </summary>
    Public Sub Clear() Implements quavaVio._EDI_RG990.Clear
        _realObject.Clear()
    End Sub
#End Region


#Region "Properties"

    ''' <summary>
    ''' The string properties below forward values exactly as the caller gives them. No trimming,
    ''' length check, format check or conversion happens here, so any rules on these values are
    ''' enforced by the inner object or not at all.
    ''' </summary>
    Public Property ArtderRechnungsliste() As String Implements quavaVio._EDI_RG990.ArtderRechnungsliste
        Get
            Return _realObject.ArtderRechnungsliste
        End Get
        Set(ByVal value As String)
            _realObject.ArtderRechnungsliste = value
        End Set
    End Property

    ''' <summary>
    ''' Getter and setter touch only the inner object, so a value set through this wrapper can be
    ''' read back through GetRealObject().Rechnungslistennummer and the other way round.
    ''' </summary>
    Public Property Rechnungslistennummer() As String Implements quavaVio._EDI_RG990.Rechnungslistennummer
        Get
            Return _realObject.Rechnungslistennummer
        End Get
        Set(ByVal value As String)
            _realObject.Rechnungslistennummer = value
        End Set
    End Property

    Public Property Rechnungslistendatum() As String Implements quavaVio._EDI_RG990.Rechnungslistendatum
        Get
            Return _realObject.Rechnungslistendatum
        End Get
        Set(ByVal value As String)
            _realObject.Rechnungslistendatum = value
        End Set
    End Property

    Public Property AbkommenNummer() As String Implements quavaVio._EDI_RG990.AbkommenNummer
        Get
            Return _realObject.AbkommenNummer
        End Get
        Set(ByVal value As String)
            _realObject.AbkommenNummer = value
        End Set
    End Property

    ''' <summary>
    ''' The four string properties from here on are independent pass-throughs. Setting one does not
    ''' affect the others in this wrapper.
    ''' </summary>
    Public Property ILNdesLieferanten() As String Implements quavaVio._EDI_RG990.ILNdesLieferanten
        Get
            Return _realObject.ILNdesLieferanten
        End Get
        Set(ByVal value As String)
            _realObject.ILNdesLieferanten = value
        End Set
    End Property

    Public Property ILNdesRechnungslistenEmpfaengers() As String Implements quavaVio._EDI_RG990.ILNdesRechnungslistenEmpfaengers
        Get
            Return _realObject.ILNdesRechnungslistenEmpfaengers
        End Get
        Set(ByVal value As String)
            _realObject.ILNdesRechnungslistenEmpfaengers = value
        End Set
    End Property

    Public Property ILNdesZahlungsempfaengers() As String Implements quavaVio._EDI_RG990.ILNdesZahlungsempfaengers
        Get
            Return _realObject.ILNdesZahlungsempfaengers
        End Get
        Set(ByVal value As String)
            _realObject.ILNdesZahlungsempfaengers = value
        End Set
    End Property

    Public Property ILNdesZahlungsleistenden() As String Implements quavaVio._EDI_RG990.ILNdesZahlungsleistenden
        Get
            Return _realObject.ILNdesZahlungsleistenden
        End Get
        Set(ByVal value As String)
            _realObject.ILNdesZahlungsleistenden = value
        End Set
    End Property

    ''' <summary>
    ''' The Double properties come in three numbered groups, 1 to 3, each with the same four values.
    ''' The wrapper computes nothing and checks no relationship between the values in a group, so
    ''' callers or the inner object must keep them consistent.
    ''' </summary>
    Public Property MwStSatz1() As Double Implements quavaVio._EDI_RG990.MwStSatz1
        Get
            Return _realObject.MwStSatz1
        End Get
        Set(ByVal value As Double)
            _realObject.MwStSatz1 = value
        End Set
    End Property

    Public Property MwStpflichtigerBetragMwStSatz1() As Double Implements quavaVio._EDI_RG990.MwStpflichtigerBetragMwStSatz1
        Get
            Return _realObject.MwStpflichtigerBetragMwStSatz1
        End Get
        Set(ByVal value As Double)
            _realObject.MwStpflichtigerBetragMwStSatz1 = value
        End Set
    End Property

    Public Property MwStBetragMwStSatz1() As Double Implements quavaVio._EDI_RG990.MwStBetragMwStSatz1
        Get
            Return _realObject.MwStBetragMwStSatz1
        End Get
        Set(ByVal value As Double)
            _realObject.MwStBetragMwStSatz1 = value
        End Set
    End Property

    Public Property RechnungslistenendbetragMwStSatz1() As Double Implements quavaVio._EDI_RG990.RechnungslistenendbetragMwStSatz1
        Get
            Return _realObject.RechnungslistenendbetragMwStSatz1
        End Get
        Set(ByVal value As Double)
            _realObject.RechnungslistenendbetragMwStSatz1 = value
        End Set
    End Property

    ''' <summary>
    ''' Group 2 mirrors group 1 member for member. Setting a value here changes nothing in group 1
    ''' or group 3.
    ''' </summary>
    Public Property MwStSatz2() As Double Implements quavaVio._EDI_RG990.MwStSatz2
        Get
            Return _realObject.MwStSatz2
        End Get
        Set(ByVal value As Double)
            _realObject.MwStSatz2 = value
        End Set
    End Property

    Public Property MwStpflichtigerBetragMwStSatz2() As Double Implements quavaVio._EDI_RG990.MwStpflichtigerBetragMwStSatz2
        Get
            Return _realObject.MwStpflichtigerBetragMwStSatz2
        End Get
        Set(ByVal value As Double)
            _realObject.MwStpflichtigerBetragMwStSatz2 = value
        End Set
    End Property

    Public Property MwStBetragMwStSatz2() As Double Implements quavaVio._EDI_RG990.MwStBetragMwStSatz2
        Get
            Return _realObject.MwStBetragMwStSatz2
        End Get
        Set(ByVal value As Double)
            _realObject.MwStBetragMwStSatz2 = value
        End Set
    End Property

    Public Property RechnungslistenendbetragMwStSatz2() As Double Implements quavaVio._EDI_RG990.RechnungslistenendbetragMwStSatz2
        Get
            Return _realObject.RechnungslistenendbetragMwStSatz2
        End Get
        Set(ByVal value As Double)
            _realObject.RechnungslistenendbetragMwStSatz2 = value
        End Set
    End Property

    ''' <summary>
    ''' Group 3 is the last numbered group the interface exposes.
    ''' </summary>
    Public Property MwStSatz3() As Double Implements quavaVio._EDI_RG990.MwStSatz3
        Get
            Return _realObject.MwStSatz3
        End Get
        Set(ByVal value As Double)
            _realObject.MwStSatz3 = value
        End Set
    End Property

    Public Property MwStpflichtigerBetragMwStSatz3() As Double Implements quavaVio._EDI_RG990.MwStpflichtigerBetragMwStSatz3
        Get
            Return _realObject.MwStpflichtigerBetragMwStSatz3
        End Get
        Set(ByVal value As Double)
            _realObject.MwStpflichtigerBetragMwStSatz3 = value
        End Set
    End Property

    Public Property MwStBetragMwStSatz3() As Double Implements quavaVio._EDI_RG990.MwStBetragMwStSatz3
        Get
            Return _realObject.MwStBetragMwStSatz3
        End Get
        Set(ByVal value As Double)
            _realObject.MwStBetragMwStSatz3 = value
        End Set
    End Property

    Public Property RechnungslistenendbetragMwStSatz3() As Double Implements quavaVio._EDI_RG990.RechnungslistenendbetragMwStSatz3
        Get
            Return _realObject.RechnungslistenendbetragMwStSatz3
        End Get
        Set(ByVal value As Double)
            _realObject.RechnungslistenendbetragMwStSatz3 = value
        End Set
    End Property

    ''' <summary>
    ''' The four totals that follow are stored separately from the numbered groups. Changing a group
    ''' value through this wrapper does not recalculate any of them, and setting a total does not
    ''' change the group values.
    ''' </summary>
    Public Property gesamterZahlungsbetrag() As Double Implements quavaVio._EDI_RG990.gesamterZahlungsbetrag
        Get
            Return _realObject.gesamterZahlungsbetrag
        End Get
        Set(ByVal value As Double)
            _realObject.gesamterZahlungsbetrag = value
        End Set
    End Property

    Public Property gesamterMwStBetrag() As Double Implements quavaVio._EDI_RG990.gesamterMwStBetrag
        Get
            Return _realObject.gesamterMwStBetrag
        End Get
        Set(ByVal value As Double)
            _realObject.gesamterMwStBetrag = value
        End Set
    End Property

    Public Property gesamtersteuerpflichtigerBetrag() As Double Implements quavaVio._EDI_RG990.gesamtersteuerpflichtigerBetrag
        Get
            Return _realObject.gesamtersteuerpflichtigerBetrag
        End Get
        Set(ByVal value As Double)
            _realObject.gesamtersteuerpflichtigerBetrag = value
        End Set
    End Property

    Public Property Rechnungslistenendbetrag() As Double Implements quavaVio._EDI_RG990.Rechnungslistenendbetrag
        Get
            Return _realObject.Rechnungslistenendbetrag
        End Get
        Set(ByVal value As Double)
            _realObject.Rechnungslistenendbetrag = value
        End Set
    End Property

    ''' <summary>
    ''' Waehrung and the string properties after it are plain pass-throughs, like the earlier string
    ''' properties.
    ''' </summary>
    Public Property Waehrung() As String Implements quavaVio._EDI_RG990.Waehrung
        Get
            Return _realObject.Waehrung
        End Get
        Set(ByVal value As String)
            _realObject.Waehrung = value
        End Set
    End Property

    Public Property APILieferant() As String Implements quavaVio._EDI_RG990.APILieferant
        Get
            Return _realObject.APILieferant
        End Get
        Set(ByVal value As String)
            _realObject.APILieferant = value
        End Set
    End Property

    Public Property Faelligkeitsdatum() As String Implements quavaVio._EDI_RG990.Faelligkeitsdatum
        Get
            Return _realObject.Faelligkeitsdatum
        End Get
        Set(ByVal value As String)
            _realObject.Faelligkeitsdatum = value
        End Set
    End Property

    Public Property Konditionsdatum() As String Implements quavaVio._EDI_RG990.Konditionsdatum
        Get
            Return _realObject.Konditionsdatum
        End Get
        Set(ByVal value As String)
            _realObject.Konditionsdatum = value
        End Set
    End Property

    Public Property Valutadatum() As String Implements quavaVio._EDI_RG990.Valutadatum
        Get
            Return _realObject.Valutadatum
        End Get
        Set(ByVal value As String)
            _realObject.Valutadatum = value
        End Set
    End Property

    ''' <summary>
    ''' Fehlernummer and FehlerText both have setters, so a COM client can overwrite them as well as
    ''' read them.
    ''' </summary>
    Public Property Fehlernummer() As Integer Implements quavaVio._EDI_RG990.Fehlernummer
        Get
            Return _realObject.Fehlernummer
        End Get
        Set(ByVal value As Integer)
            _realObject.Fehlernummer = value
        End Set
    End Property

    Public Property FehlerText() As String Implements quavaVio._EDI_RG990.FehlerText
        Get
            Return _realObject.FehlerText
        End Get
        Set(ByVal value As String)
            _realObject.FehlerText = value
        End Set
    End Property

    ''' <summary>
    ''' When the inner object has no collection, the getter returns Nothing rather than an empty
    ''' wrapper. Otherwise it builds a new Interop90 wrapper on every read, so two reads give two
    ''' different wrapper objects, and callers should not compare them by identity.
    ''' </summary>
    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements quavaVio._EDI_RG990.UserProperties
        Get
            If _realObject.UserProperties Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing clears the inner collection. Any other value is cast to the concrete
            ' Sagede.OfficeLine.Interop90.UserPropertyCollection class, which throws
            ' InvalidCastException if another class implements the interface, and is then
            ' unwrapped with GetRealObject so the inner object stores the underlying collection.
            ' The line continuation keeps the single-line If across both lines.
            If value Is Nothing Then _realObject.UserProperties = Nothing Else _
                _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
        End Set
    End Property

    ''' <summary>
    ''' This is a parameterized property keyed by name, and the value is forwarded as an untyped
    ''' Object with no conversion. The two paths treat name differently: the getter forwards it as
    ''' received, while the setter first passes it to COMInteropHelper.HandleString.
    ''' </summary>
    Public Overloads Property UserDefinedProperty(ByVal name As String) As Object Implements quavaVio._EDI_RG990.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' This call happens only on the write path, before the inner object receives the name
            ' and value.
            COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property

#End Region


End Class
