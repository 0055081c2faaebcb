' Exposes one EDI_IO120 record to COM clients through the landeZa.EDI_IO120 interface, forwarding
' every property read and write to the real record in _realObject. The wrapper keeps no values of
' its own. The record is either handed in, as EDI_IO120col.Item does for each read, or created by
' the parameterless constructor. Scalar and string properties pass straight through.
' UserProperties is wrapped or unwrapped on each access, and UserDefinedProperty runs the name
' through COMInteropHelper before a write.
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.Edifact.IO.Interop
<System.Runtime.InteropServices.ProgId("landeZa.EDI_IO120")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.Guid("89088b4f-6234-4670-8334-622a4660d844")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(landeZa._EDI_IO120))> _
Public Class EDI_IO120
    Implements landeZa.EDI_IO120

    ''' <summary>
    ''' This is the only state the wrapper has; every property goes through GetRealObject to it.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO120

    ''' <summary>
    ''' Used by EDI_IO120col.Item, which builds one of these per indexed read around the stored
    ''' record.
    ''' </summary>
    Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO120)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' COM activation by ProgId needs a public parameterless constructor. This one gives such an
    ''' object an empty record of its own.
    ''' </summary>
    Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO120
    End Sub

    ''' <summary>
    ''' EDI_IO120col.Add calls this to unwrap a COM-supplied item before storing it, and every
    ''' property accessor below reaches the record through it.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO120
        Return _realObject
    End Function

    ''' <summary>
    ''' Delegates to the record's own Clear, so which fields are reset is decided there, not in the
    ''' wrapper.
    ''' </summary>
    Public Sub Clear() Implements landeZa.EDI_IO120.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Held as a 16-bit Short, so only values from -32768 to 32767 can be set; the other
    ''' counter-like fields below use Integer.
    ''' </summary>
    Public Property IO_Belegezaehler() As Short Implements landeZa.EDI_IO120.IO_Belegezaehler
        Get
            Return GetRealObject.IO_Belegezaehler
        End Get
        Set(ByVal Value As Short)
            GetRealObject.IO_Belegezaehler = Value
        End Set
    End Property

    ''' <summary>
    ''' Each string property from here on forwards Get and Set to the same-named record member with
    ''' no trimming, length check or default added, so empty strings and Nothing reach the record
    ''' exactly as the COM client sent them.
    ''' </summary>
    Public Property IO_Adresscode() As String Implements landeZa.EDI_IO120.IO_Adresscode
        Get
            Return GetRealObject.IO_Adresscode
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Adresscode = Value
        End Set
    End Property

    Public Property IO_ILN() As String Implements landeZa.EDI_IO120.IO_ILN
        Get
            Return GetRealObject.IO_ILN
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_ILN = Value
        End Set
    End Property

    Public Property IO_Name1() As String Implements landeZa.EDI_IO120.IO_Name1
        Get
            Return GetRealObject.IO_Name1
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Name1 = Value
        End Set
    End Property

    Public Property IO_Name2() As String Implements landeZa.EDI_IO120.IO_Name2
        Get
            Return GetRealObject.IO_Name2
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Name2 = Value
        End Set
    End Property

    Public Property IO_Name3() As String Implements landeZa.EDI_IO120.IO_Name3
        Get
            Return GetRealObject.IO_Name3
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Name3 = Value
        End Set
    End Property

    Public Property IO_Strasse1() As String Implements landeZa.EDI_IO120.IO_Strasse1
        Get
            Return GetRealObject.IO_Strasse1
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Strasse1 = Value
        End Set
    End Property

    Public Property IO_Strasse2() As String Implements landeZa.EDI_IO120.IO_Strasse2
        Get
            Return GetRealObject.IO_Strasse2
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Strasse2 = Value
        End Set
    End Property

    Public Property IO_Strasse3() As String Implements landeZa.EDI_IO120.IO_Strasse3
        Get
            Return GetRealObject.IO_Strasse3
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Strasse3 = Value
        End Set
    End Property

    Public Property IO_Ort() As String Implements landeZa.EDI_IO120.IO_Ort
        Get
            Return GetRealObject.IO_Ort
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Ort = Value
        End Set
    End Property

    Public Property IO_Plz() As String Implements landeZa.EDI_IO120.IO_Plz
        Get
            Return GetRealObject.IO_Plz
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Plz = Value
        End Set
    End Property

    Public Property IO_Land() As String Implements landeZa.EDI_IO120.IO_Land
        Get
            Return GetRealObject.IO_Land
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Land = Value
        End Set
    End Property

    Public Property IO_Bearbeiter() As String Implements landeZa.EDI_IO120.IO_Bearbeiter
        Get
            Return GetRealObject.IO_Bearbeiter
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Bearbeiter = Value
        End Set
    End Property

    ''' <summary>
    ''' The property name is kept exactly as the interface and the record spell it, because
    ''' Implements and the forwarding call both bind to that name.
    ''' </summary>
    Public Property IO_BerabeiterTel() As String Implements landeZa.EDI_IO120.IO_BerabeiterTel
        Get
            Return GetRealObject.IO_BerabeiterTel
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_BerabeiterTel = Value
        End Set
    End Property

    Public Property IO_BearbeiterFax() As String Implements landeZa.EDI_IO120.IO_BearbeiterFax
        Get
            Return GetRealObject.IO_BearbeiterFax
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_BearbeiterFax = Value
        End Set
    End Property

    Public Property IO_BearbeiterEmail() As String Implements landeZa.EDI_IO120.IO_BearbeiterEmail
        Get
            Return GetRealObject.IO_BearbeiterEmail
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_BearbeiterEmail = Value
        End Set
    End Property

    Public Property IO_Abteilung() As String Implements landeZa.EDI_IO120.IO_Abteilung
        Get
            Return GetRealObject.IO_Abteilung
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Abteilung = Value
        End Set
    End Property

    Public Property IO_KaeuferNR() As String Implements landeZa.EDI_IO120.IO_KaeuferNR
        Get
            Return GetRealObject.IO_KaeuferNR
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_KaeuferNR = Value
        End Set
    End Property

    Public Property IO_RGempfNR() As String Implements landeZa.EDI_IO120.IO_RGempfNR
        Get
            Return GetRealObject.IO_RGempfNR
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_RGempfNR = Value
        End Set
    End Property

    Public Property IO_LiefNR() As String Implements landeZa.EDI_IO120.IO_LiefNR
        Get
            Return GetRealObject.IO_LiefNR
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_LiefNR = Value
        End Set
    End Property

    Public Property IO_WarenempfNR() As String Implements landeZa.EDI_IO120.IO_WarenempfNR
        Get
            Return GetRealObject.IO_WarenempfNR
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_WarenempfNR = Value
        End Set
    End Property

    Public Property IO_Referenzzeichen() As String Implements landeZa.EDI_IO120.IO_Referenzzeichen
        Get
            Return GetRealObject.IO_Referenzzeichen
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Referenzzeichen = Value
        End Set
    End Property

    Public Property IO_LieferantenNR() As String Implements landeZa.EDI_IO120.IO_LieferantenNR
        Get
            Return GetRealObject.IO_LieferantenNR
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_LieferantenNR = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer, unlike the Short counter, so any value up to 2147483647 passes through.
    ''' </summary>
    Public Property IO_Fehlernummer() As Integer Implements landeZa.EDI_IO120.IO_Fehlernummer
        Get
            Return GetRealObject.IO_Fehlernummer
        End Get
        Set(ByVal Value As Integer)
            GetRealObject.IO_Fehlernummer = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored separately from IO_Fehlernummer; setting one here does not touch the other.
    ''' </summary>
    Public Property IO_Fehlertext() As String Implements landeZa.EDI_IO120.IO_Fehlertext
        Get
            Return GetRealObject.IO_Fehlertext
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Fehlertext = Value
        End Set
    End Property

    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements landeZa.EDI_IO120.UserProperties
        Get
            ' No record collection means Nothing for the COM client. Otherwise each read returns a
            ' new Interop90 wrapper around the same record collection, so writes through it reach
            ' the record.
            If GetRealObject.UserProperties Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(GetRealObject.UserProperties)
            End If
        End Get

        Set(ByVal Value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing clears the record's collection. Any other value must be a
            ' Sagede.OfficeLine.Interop90.UserPropertyCollection, because DirectCast throws
            ' InvalidCastException for other implementations, and its unwrapped real collection is
            ' what gets stored.
            If Value Is Nothing Then
                GetRealObject.UserProperties = Nothing
            Else
                GetRealObject.UserProperties = DirectCast(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
            End If
        End Set

    End Property

    Public Property UserDefinedProperty(ByVal name As String) As Object Implements landeZa.EDI_IO120.UserDefinedProperty
        Get
            ' Reads pass name to the record unchanged, without the HandleString step the setter
            ' applies.
            Return GetRealObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' The name goes through COMInteropHelper.HandleString before the write, so any
            ' handling it applies to a string coming from COM happens ahead of the store.
            COMInteropHelper.HandleString(name)
            GetRealObject.UserDefinedProperty(name) = value
        End Set
    End Property

End Class
End Namespace
