' Exposes an underlying EDI_ZA200 record to COM callers through the zalbeDex.EDI_ZA200 interface
' and keeps no data of its own. Clear and every property getter and setter forward directly to the
' one record held in _realObject. COM clients create the class through the parameterless
' constructor. .NET code that already holds a record wraps it with the other constructor and gets
' it back through GetRealObject. EDI_ZA200Col relies on both paths: Item wraps each stored record,
' and Add unwraps its argument. The record's fields come as five numbered groups of amount, date
' and reference members, followed by a memo, user properties and a named user-defined property.
Option Explicit On

Namespace belnetor.OfficeLine.Wawi.Edifact.ZA.Interop

    ''' <summary>
    ''' ClassInterfaceType.None means COM sees no generated class interface, only the implemented
    ''' interfaces, with _EDI_ZA200 as the default. The Guid fixes the CLSID and the ProgId is the
    ''' name used for late-bound creation, so changing either stops existing registered clients from
    ''' finding the class.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("zalbeDex.EDI_ZA200")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(zalbeDex._EDI_ZA200))> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("0ddaefff-c364-44c0-9fe1-efba6e802753")> _
    Public Class EDI_ZA200

        Implements zalbeDex.EDI_ZA200
        ''' <summary>
        ''' The only state is the record that every member reads and writes. It is set once by a
        ''' constructor and never reassigned, so no member checks it for Nothing; constructing with
        ''' Nothing makes every later call fail with NullReferenceException.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200


        ''' <summary>
        ''' Used when .NET code already holds a record; EDI_ZA200Col.Item calls it for each element
        ''' it returns.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' COM activation through the ProgId needs a public parameterless constructor, so this one
        ''' gives the wrapper a newly created record.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200()
        End Sub

        ''' <summary>
        ''' Hands back the wrapped record. EDI_ZA200Col.Add casts its argument to this class and
        ''' then calls this, which is why Add accepts only this wrapper and not some other
        ''' implementation of the interface.
        ''' </summary>
        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200
            Return _realObject
        End Function

        ''' <summary>
        ''' Which fields the record resets is decided in its own clear; VB's case-insensitive names
        ''' let the lower-case call bind to that member.
        ''' </summary>
        Public Sub Clear() Implements zalbeDex.EDI_ZA200.Clear
            _realObject.clear()
        End Sub

        ''' <summary>
        ''' A 16-bit Short, so it holds only -32768 to 32767. Like every ZA_ property below, get and
        ''' set pass the value straight through with no check or conversion.
        ''' </summary>
        Public Property ZA_Belegezaehler() As Short Implements zalbeDex.EDI_ZA200.ZA_Belegezaehler
            Get
                Return _realObject.ZA_Belegezaehler
            End Get
            Set(ByVal value As Short)
                _realObject.ZA_Belegezaehler = value
            End Set
        End Property

        ''' <summary>
        ''' The Integer and String values in this pair are stored as given; nothing here relates one
        ''' to the other.
        ''' </summary>
        Public Property ZA_Fehlernummer() As Integer Implements zalbeDex.EDI_ZA200.ZA_Fehlernummer
            Get
                Return _realObject.ZA_Fehlernummer
            End Get
            Set(ByVal value As Integer)
                _realObject.ZA_Fehlernummer = value
            End Set
        End Property

        Public Property ZA_Fehlertext() As String Implements zalbeDex.EDI_ZA200.ZA_Fehlertext
            Get
                Return _realObject.ZA_Fehlertext
            End Get
            Set(ByVal value As String)
                _realObject.ZA_Fehlertext = value
            End Set
        End Property

        ''' <summary>
        ''' The three strings from here to ZA_DOKNR describe the document as a whole and sit outside
        ''' the numbered groups that follow.
        ''' </summary>
        Public Property ZA_DOKTYP() As String Implements zalbeDex.EDI_ZA200.ZA_DOKTYP
            Get
                Return _realObject.ZA_DOKTYP
            End Get
            Set(ByVal value As String)
                _realObject.ZA_DOKTYP = value
            End Set
        End Property

        Public Property ZA_DOKNAME() As String Implements zalbeDex.EDI_ZA200.ZA_DOKNAME
            Get
                Return _realObject.ZA_DOKNAME
            End Get
            Set(ByVal value As String)
                _realObject.ZA_DOKNAME = value
            End Set
        End Property

        Public Property ZA_DOKNR() As String Implements zalbeDex.EDI_ZA200.ZA_DOKNR
            Get
                Return _realObject.ZA_DOKNR
            End Get
            Set(ByVal value As String)
                _realObject.ZA_DOKNR = value
            End Set
        End Property

        ''' <summary>
        ''' First of five parallel groups, suffixed 1 to 5. Each group has the same six members: the
        ''' KZBETRAG string, the BETRAG Double, and the KZDATUM, DOKDATUM, REFERENZCODE and
        ''' REFERENZNR strings. The interface declares every member separately, so a group is
        ''' reached only through its suffix.
        ''' </summary>
        Public Property ZA_KZBETRAG1() As String Implements zalbeDex.EDI_ZA200.ZA_KZBETRAG1
            Get
                Return _realObject.ZA_KZBETRAG1
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZBETRAG1 = value
            End Set
        End Property

        ''' <summary>
        ''' Amounts are Double, a binary floating type, so a decimal value such as 0.1 is held as
        ''' the nearest binary fraction rather than exactly.
        ''' </summary>
        Public Property ZA_BETRAG1() As Double Implements zalbeDex.EDI_ZA200.ZA_BETRAG1
            Get
                Return _realObject.ZA_BETRAG1
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_BETRAG1 = value
            End Set
        End Property

        ''' <summary>
        ''' Dates travel as plain strings; no format is checked or parsed in this wrapper.
        ''' </summary>
        Public Property ZA_KZDATUM1() As String Implements zalbeDex.EDI_ZA200.ZA_KZDATUM1
            Get
                Return _realObject.ZA_KZDATUM1
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZDATUM1 = value
            End Set
        End Property

        Public Property ZA_DOKDATUM1() As String Implements zalbeDex.EDI_ZA200.ZA_DOKDATUM1
            Get
                Return _realObject.ZA_DOKDATUM1
            End Get
            Set(ByVal value As String)
                _realObject.ZA_DOKDATUM1 = value
            End Set
        End Property

        Public Property ZA_REFERENZCODE1() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZCODE1
            Get
                Return _realObject.ZA_REFERENZCODE1
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZCODE1 = value
            End Set
        End Property

        Public Property ZA_REFERENZNR1() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZNR1
            Get
                Return _realObject.ZA_REFERENZNR1
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZNR1 = value
            End Set
        End Property

        ''' <summary>
        ''' Second group, laid out like group 1. Each member forwards only to the record member with
        ''' suffix 2, so values from different groups never mix.
        ''' </summary>
        Public Property ZA_KZBETRAG2() As String Implements zalbeDex.EDI_ZA200.ZA_KZBETRAG2
            Get
                Return _realObject.ZA_KZBETRAG2
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZBETRAG2 = value
            End Set
        End Property

        Public Property ZA_BETRAG2() As Double Implements zalbeDex.EDI_ZA200.ZA_BETRAG2
            Get
                Return _realObject.ZA_BETRAG2
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_BETRAG2 = value
            End Set
        End Property

        Public Property ZA_KZDATUM2() As String Implements zalbeDex.EDI_ZA200.ZA_KZDATUM2
            Get
                Return _realObject.ZA_KZDATUM2
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZDATUM2 = value
            End Set
        End Property

        Public Property ZA_DOKDATUM2() As String Implements zalbeDex.EDI_ZA200.ZA_DOKDATUM2
            Get
                Return _realObject.ZA_DOKDATUM2
            End Get
            Set(ByVal value As String)
                _realObject.ZA_DOKDATUM2 = value
            End Set
        End Property

        Public Property ZA_REFERENZCODE2() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZCODE2
            Get
                Return _realObject.ZA_REFERENZCODE2
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZCODE2 = value
            End Set
        End Property

        Public Property ZA_REFERENZNR2() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZNR2
            Get
                Return _realObject.ZA_REFERENZNR2
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZNR2 = value
            End Set
        End Property

        ''' <summary>
        ''' Third group, same six-member layout, bound to the record's suffix-3 members.
        ''' </summary>
        Public Property ZA_KZBETRAG3() As String Implements zalbeDex.EDI_ZA200.ZA_KZBETRAG3
            Get
                Return _realObject.ZA_KZBETRAG3
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZBETRAG3 = value
            End Set
        End Property

        Public Property ZA_BETRAG3() As Double Implements zalbeDex.EDI_ZA200.ZA_BETRAG3
            Get
                Return _realObject.ZA_BETRAG3
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_BETRAG3 = value
            End Set
        End Property

        Public Property ZA_KZDATUM3() As String Implements zalbeDex.EDI_ZA200.ZA_KZDATUM3
            Get
                Return _realObject.ZA_KZDATUM3
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZDATUM3 = value
            End Set
        End Property

        Public Property ZA_DOKDATUM3() As String Implements zalbeDex.EDI_ZA200.ZA_DOKDATUM3
            Get
                Return _realObject.ZA_DOKDATUM3
            End Get
            Set(ByVal value As String)
                _realObject.ZA_DOKDATUM3 = value
            End Set
        End Property

        Public Property ZA_REFERENZCODE3() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZCODE3
            Get
                Return _realObject.ZA_REFERENZCODE3
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZCODE3 = value
            End Set
        End Property

        Public Property ZA_REFERENZNR3() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZNR3
            Get
                Return _realObject.ZA_REFERENZNR3
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZNR3 = value
            End Set
        End Property

        ''' <summary>
        ''' Fourth group, same layout, bound to the suffix-4 members.
        ''' </summary>
        Public Property ZA_KZBETRAG4() As String Implements zalbeDex.EDI_ZA200.ZA_KZBETRAG4
            Get
                Return _realObject.ZA_KZBETRAG4
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZBETRAG4 = value
            End Set
        End Property

        Public Property ZA_BETRAG4() As Double Implements zalbeDex.EDI_ZA200.ZA_BETRAG4
            Get
                Return _realObject.ZA_BETRAG4
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_BETRAG4 = value
            End Set
        End Property

        Public Property ZA_KZDATUM4() As String Implements zalbeDex.EDI_ZA200.ZA_KZDATUM4
            Get
                Return _realObject.ZA_KZDATUM4
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZDATUM4 = value
            End Set
        End Property

        Public Property ZA_DOKDATUM4() As String Implements zalbeDex.EDI_ZA200.ZA_DOKDATUM4
            Get
                Return _realObject.ZA_DOKDATUM4
            End Get
            Set(ByVal value As String)
                _realObject.ZA_DOKDATUM4 = value
            End Set
        End Property

        Public Property ZA_REFERENZCODE4() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZCODE4
            Get
                Return _realObject.ZA_REFERENZCODE4
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZCODE4 = value
            End Set
        End Property

        Public Property ZA_REFERENZNR4() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZNR4
            Get
                Return _realObject.ZA_REFERENZNR4
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZNR4 = value
            End Set
        End Property

        ''' <summary>
        ''' Fifth and last group; the interface declares no sixth set.
        ''' </summary>
        Public Property ZA_KZBETRAG5() As String Implements zalbeDex.EDI_ZA200.ZA_KZBETRAG5
            Get
                Return _realObject.ZA_KZBETRAG5
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZBETRAG5 = value
            End Set
        End Property

        Public Property ZA_BETRAG5() As Double Implements zalbeDex.EDI_ZA200.ZA_BETRAG5
            Get
                Return _realObject.ZA_BETRAG5
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_BETRAG5 = value
            End Set
        End Property

        Public Property ZA_KZDATUM5() As String Implements zalbeDex.EDI_ZA200.ZA_KZDATUM5
            Get
                Return _realObject.ZA_KZDATUM5
            End Get
            Set(ByVal value As String)
                _realObject.ZA_KZDATUM5 = value
            End Set
        End Property

        Public Property ZA_DOKDATUM5() As String Implements zalbeDex.EDI_ZA200.ZA_DOKDATUM5
            Get
                Return _realObject.ZA_DOKDATUM5
            End Get
            Set(ByVal value As String)
                _realObject.ZA_DOKDATUM5 = value
            End Set
        End Property

        Public Property ZA_REFERENZCODE5() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZCODE5
            Get
                Return _realObject.ZA_REFERENZCODE5
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZCODE5 = value
            End Set
        End Property

        Public Property ZA_REFERENZNR5() As String Implements zalbeDex.EDI_ZA200.ZA_REFERENZNR5
            Get
                Return _realObject.ZA_REFERENZNR5
            End Get
            Set(ByVal value As String)
                _realObject.ZA_REFERENZNR5 = value
            End Set
        End Property

        ''' <summary>
        ''' Free text outside the numbered groups, forwarded unchanged like the other strings.
        ''' </summary>
        Public Property ZA_Memo() As String Implements zalbeDex.EDI_ZA200.ZA_Memo
            Get
                Return _realObject.ZA_Memo
            End Get
            Set(ByVal value As String)
                _realObject.ZA_Memo = value
            End Set
        End Property

        ''' <summary>
        ''' Implements two interface members at once, the one from _Stammdaten and the one from
        ''' _EDI_ZA200, so a COM client reaches this same getter and setter through either
        ''' interface.
        ''' </summary>
        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements OLSysIInterop90._Stammdaten.UserProperties, zalbeDex._EDI_ZA200.UserProperties
            Get
                ' A missing collection stays missing: Nothing on the record reaches COM as Nothing
                ' rather than as a wrapper around nothing.
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    ' A new wrapper is built on every read, so two reads return two different COM
                    ' objects and should not be compared by identity.
                    Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
                End If
            End Get
            Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
                ' Assigning Nothing clears the record's collection.
                If value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' The value must be the library's own UserPropertyCollection wrapper. CType
                    ' throws InvalidCastException for any other object that implements the
                    ' interface. The record receives the unwrapped collection, the reverse of what
                    ' the getter does.
                    _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' Implements no interface member, and with ClassInterfaceType.None, clients that bind
        ''' through the zalbeDex interfaces do not see it; it is reached through the .NET class
        ''' itself.
        ''' </summary>
        Public Property UserDefinedProperty(ByVal name As String) As Object
            Get
                ' The getter forwards the name unchanged.
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As Object)
                ' Only the setter runs the name through COMInteropHelper.HandleString before the
                ' record uses it; whatever that helper does to the name applies to writes here,
                ' not to reads.
                Sagede.Core.Tools.COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value

            End Set
        End Property
    End Class
End Namespace
