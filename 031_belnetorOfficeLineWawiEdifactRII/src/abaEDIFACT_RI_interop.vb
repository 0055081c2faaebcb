' Exposes several EDIFACT record types to COM clients as thin wrapper classes, each holding one
' inner object from the RI namespace and passing plain property reads and writes, and Clear,
' straight to it. A wrapper is either built around an existing inner object or creates its own
' through the parameterless constructor. The col classes hold an inner list. They unwrap added
' items through GetRealObject and wrap a stored item in a fresh wrapper on each Item access. User
' property collections cross the boundary the same way: unwrapped on write and rewrapped on read,
' with Nothing passed through in both directions.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools

#Region "EDI_RG120"

''' <summary>
''' COM clients bind to this ProgId and Guid, so changing either breaks clients registered against
''' them. ClassInterfaceType.None stops .NET from generating a class interface, so only the
''' implemented abaIEdifactRI90 interface is visible, with _EDI_RG120 as the default.
''' </summary>
<Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG120"),
 Runtime.InteropServices.ComDefaultInterface(GetType(abaIEdifactRI90._EDI_RG120)),
 Runtime.InteropServices.Guid("045bd94b-f5ef-47e3-af00-f2b474677c07"),
 Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG120 : Implements abaIEdifactRI90.EDI_RG120

#Region "RealObject"
    ''' <summary>
    ''' Every member of this class reads or writes through this inner object. Only the two
    ''' constructors assign it, so a wrapper stays tied to one inner object for its whole lifetime.
    ''' </summary>
    Private _realObject As RI.EDI_RG120

    ''' <summary>
    ''' Stores the given inner object as the target of all later calls. The collection Item
    ''' properties use this constructor to hand out wrappers over entries that are already stored.
    ''' </summary>
    Public Sub New(ByVal realObject As RI.EDI_RG120)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Das Genter Realobjekt Object
    ''' </summary>
    Public Function GetRealObject() As Edifact.RI.EDI_RG120
        ' Hands out the inner object so other wrappers can unwrap this one. The collection Add
        ' methods call it after casting to the concrete wrapper class.
        GetRealObject = _realObject
    End Function

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' COM activation through the ProgId needs a public parameterless constructor. This path
        ' gives the wrapper a fresh inner object of its own instead of sharing one.
        Me._realObject = New RI.EDI_RG120
    End Sub
#End Region

    ''' <summary>
    ''' Clear is forwarded unchanged, so the inner object decides what gets reset. The wrapper
    ''' itself holds nothing but the reference, so it has no state of its own to clear.
    ''' </summary>
    Public Sub Clear() Implements abaIEdifactRI90.EDI_RG120.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Each property from here on is a direct pass-through: the getter returns the inner value and
    ''' the setter stores the argument as given. Any defaulting, trimming or range rule therefore
    ''' lives in the inner object and not in this layer.
    ''' </summary>
    Public Property Waehrung As String Implements abaIEdifactRI90.EDI_RG120.Waehrung
        Get
            Return _realObject.Waehrung
        End Get
        Set(value As String)
            _realObject.Waehrung = value
        End Set
    End Property

    ''' <summary>
    ''' The Double goes through this layer without rounding. A negative or zero rate is not rejected
    ''' here.
    ''' </summary>
    Public Property MwStSatz As Double Implements abaIEdifactRI90.EDI_RG120.MwStSatz
        Get
            Return _realObject.MwStSatz
        End Get
        Set(value As Double)
            _realObject.MwStSatz = value
        End Set
    End Property

    ''' <summary>
    ''' This and the other date-like members below are Strings, not Date. The wrapper does no
    ''' parsing, so the text format is whatever the caller and the inner object agree on.
    ''' </summary>
    Public Property Zahlungsziel As String Implements abaIEdifactRI90.EDI_RG120.Zahlungsziel
        Get
            Return _realObject.Zahlungsziel
        End Get
        Set(value As String)
            _realObject.Zahlungsziel = value
        End Set
    End Property

    Public Property Valutadatum As String Implements abaIEdifactRI90.EDI_RG120.Valutadatum
        Get
            Return _realObject.Valutadatum
        End Get
        Set(value As String)
            _realObject.Valutadatum = value
        End Set
    End Property

    Public Property Faelligkeitsdatum As String Implements abaIEdifactRI90.EDI_RG120.Faelligkeitsdatum
        Get
            Return _realObject.Faelligkeitsdatum
        End Get
        Set(value As String)
            _realObject.Faelligkeitsdatum = value
        End Set
    End Property

    Public Property Lieferbedingungen As String Implements abaIEdifactRI90.EDI_RG120.Lieferbedingungen
        Get
            Return _realObject.Lieferbedingungen
        End Get
        Set(value As String)
            _realObject.Lieferbedingungen = value
        End Set
    End Property

    ''' <summary>
    ''' Valutatage and SkontoTage are 32-bit Integers, which is what a VB6 Long maps to on the COM
    ''' side. Zero and negative counts pass through unchecked.
    ''' </summary>
    Public Property Valutatage As Integer Implements abaIEdifactRI90.EDI_RG120.Valutatage
        Get
            Return _realObject.Valutatage
        End Get
        Set(value As Integer)
            _realObject.Valutatage = value
        End Set
    End Property

    Public Property SkontoDatum As String Implements abaIEdifactRI90.EDI_RG120.SkontoDatum
        Get
            Return _realObject.SkontoDatum
        End Get
        Set(value As String)
            _realObject.SkontoDatum = value
        End Set
    End Property

    Public Property SkontoTage As Integer Implements abaIEdifactRI90.EDI_RG120.SkontoTage
        Get
            Return _realObject.SkontoTage
        End Get
        Set(value As Integer)
            _realObject.SkontoTage = value
        End Set
    End Property

    Public Property Konditionssperre As String Implements abaIEdifactRI90.EDI_RG120.Konditionssperre
        Get
            Return _realObject.Konditionssperre
        End Get
        Set(value As String)
            _realObject.Konditionssperre = value
        End Set
    End Property

    Public Property Kennzeichensteuerbefreit As String Implements abaIEdifactRI90.EDI_RG120.Kennzeichensteuerbefreit
        Get
            Return _realObject.Kennzeichensteuerbefreit
        End Get
        Set(value As String)
            _realObject.Kennzeichensteuerbefreit = value
        End Set
    End Property

    ''' <summary>
    ''' Skontosatz is typed String here, while MwStSatz is a Double. Code that moves rates between
    ''' the two has to convert explicitly.
    ''' </summary>
    Public Property Skontosatz As String Implements abaIEdifactRI90.EDI_RG120.Skontosatz
        Get
            Return _realObject.Skontosatz
        End Get
        Set(value As String)
            _realObject.Skontosatz = value
        End Set
    End Property

    ''' <summary>
    ''' Fehlernummer and FehlerText can be written from outside as well as read, so a caller can
    ''' overwrite a stored result. The wrapper does not keep the number and the text in step with
    ''' each other.
    ''' </summary>
    Public Property Fehlernummer As Integer Implements abaIEdifactRI90.EDI_RG120.Fehlernummer
        Get
            Return _realObject.Fehlernummer
        End Get
        Set(value As Integer)
            _realObject.Fehlernummer = value
        End Set
    End Property

    ''' <summary>
    ''' Maps onto the inner Fehlertext. VB names are case-insensitive, so the different capitals
    ''' refer to the same member.
    ''' </summary>
    Public Property FehlerText As String Implements abaIEdifactRI90.EDI_RG120.FehlerText
        Get
            Return _realObject.Fehlertext
        End Get
        Set(value As String)
            _realObject.Fehlertext = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when the inner object has no user property collection. Otherwise it builds a
    ''' new UserPropertyCollection wrapper on every read, so two reads give two distinct objects and
    ''' an Is comparison between them is False.
    ''' </summary>
    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements abaIEdifactRI90.EDI_RG120.UserProperties
        Get
            If _realObject.UserProperties Is Nothing Then
                Return Nothing
            Else
                Return New UserPropertyCollection(_realObject.UserProperties)
            End If
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing clears the inner reference. Any other value must be the concrete
            ' UserPropertyCollection class, because CType to it throws InvalidCastException for
            ' any other implementation of the interface.
            If value Is Nothing Then
                _realObject.UserProperties = Nothing
            Else
                _realObject.UserProperties = CType(value, UserPropertyCollection).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' Die Property zum Lesen und setzen freier Felder
    ''' </summary>
    ''' <param name="name">Der Name des freien Feldes</param>
    ''' <value>Der Wert des Feldes</value>
    Public Overloads Property [UserDefinedProperty](ByVal name As String) As Object Implements abaIEdifactRI90.EDI_RG120.UserDefinedProperty
        Get
            ' The lookup by name goes straight to the inner object, which decides what an unknown
            ' name yields.
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' The setter passes name through COMInteropHelper.HandleString before the write. The
            ' getter above hands name on without that call.
            COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property

End Class

#End Region

#Region "EDI_RG130"
''' <summary>
''' Klasse zur Verarbeitung von eines Headertextes innerhalb eine EDI-Nachricht
''' </summary>
<Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG130"),
 Runtime.InteropServices.ComDefaultInterface(GetType(abaIEdifactRI90._EDI_RG130)),
 Runtime.InteropServices.Guid("83d81982-f338-4a5f-bec4-50a884700ec4"),
 Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG130
    Implements abaIEdifactRI90.EDI_RG130

#Region "RealObject"
    ''' <summary>
    ''' Same single-reference pattern as EDI_RG120: only the constructors assign this field, and
    ''' every member below works through it.
    ''' </summary>
    Private _realObject As RI.EDI_RG130

    ''' <summary>
    ''' Wraps an existing inner object. The Item property of EDI_RG130col uses this to expose a
    ''' stored entry.
    ''' </summary>
    Public Sub New(ByVal realObject As RI.EDI_RG130)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Das Gente Realobjekt Objekt
    ''' </summary>
    Public Function GetRealObject() As Edifact.RI.EDI_RG130
        ' Used by EDI_RG130col.Add to unwrap a wrapper before the inner object is stored in the
        ' list.
        GetRealObject = _realObject
    End Function

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' The parameterless path, needed for COM creation, gives the wrapper its own new inner
        ' object.
        Me._realObject = New RI.EDI_RG130
    End Sub
#End Region
    ''' <summary>
    ''' Reset is left entirely to the inner object; the wrapper keeps no copies of any value.
    ''' </summary>
    Public Sub Clear() Implements abaIEdifactRI90.EDI_RG130.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Property zum Lesen und Setzen des Textcodes
    ''' </summary>
    Public Property TextCode As String Implements abaIEdifactRI90.EDI_RG130.TextCode
        Get
            ' Plain pass-through. The code is not checked against any list of allowed values in
            ' this layer.
            Return _realObject.TextCode
        End Get
        Set(value As String)
            _realObject.TextCode = value
        End Set
    End Property

    ''' <summary>
    ''' Property zum Lesen und Setzen der Text 1
    ''' </summary>
    Public Property Text1() As String Implements abaIEdifactRI90.EDI_RG130.Text1
        Get
            ' Text1 to Text5 are five separate string slots, each forwarded one to one. The
            ' wrapper sets no length limit and does not move text between slots when one is empty.
            Return _realObject.Text1
        End Get
        Set(value As String)
            _realObject.Text1 = value
        End Set
    End Property

    ''' <summary>
    ''' Property zum Lesen und Setzen der Text 2
    ''' </summary>
    Public Property Text2() As String Implements abaIEdifactRI90.EDI_RG130.Text2
        Get
            Return _realObject.Text2
        End Get
        Set(value As String)
            _realObject.Text2 = value
        End Set
    End Property

    ''' <summary>
    ''' Property zum Lesen und Setzen der Text 3
    ''' </summary>
    Public Property Text3() As String Implements abaIEdifactRI90.EDI_RG130.Text3
        Get
            Return _realObject.Text3
        End Get
        Set(value As String)
            _realObject.Text3 = value
        End Set
    End Property

    ''' <summary>
    ''' Property zum Lesen und Setzen der Text 4
    ''' </summary>
    Public Property Text4() As String Implements abaIEdifactRI90.EDI_RG130.Text4
        Get
            Return _realObject.Text4
        End Get
        Set(value As String)
            _realObject.Text4 = value
        End Set
    End Property

    ''' <summary>
    ''' Property zum Lesen und Setzen der Text 5
    ''' </summary>
    Public Property Text5() As String Implements abaIEdifactRI90.EDI_RG130.Text5
        Get
            Return _realObject.Text5
        End Get
        Set(value As String)
            _realObject.Text5 = value
        End Set
    End Property

    ''' <summary>
    ''' In der Property Fehlernummer wird das Ergebnis der Konvertierung abgelegt
    ''' </summary>
    Public Property Fehlernummer As Integer Implements abaIEdifactRI90.EDI_RG130.Fehlernummer
        Get
            ' A value set from outside overwrites whatever the inner object stored there.
            Return _realObject.Fehlernummer
        End Get
        Set(value As Integer)
            _realObject.Fehlernummer = value
        End Set
    End Property

    ''' <summary>
    ''' In der Property Fehlertext wird die genaue Beschreibung der Fehlernummer abgelegt
    ''' </summary>
    Public Property FehlerText As String Implements abaIEdifactRI90.EDI_RG130.FehlerText
        Get
            Return _realObject.Fehlertext
        End Get
        Set(value As String)
            _realObject.Fehlertext = value
        End Set
    End Property

    ''' <summary>
    ''' Same wrap-on-read pattern as the other classes: Nothing when the inner collection is absent,
    ''' otherwise a new wrapper on each read.
    ''' </summary>
    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements abaIEdifactRI90.EDI_RG130.UserProperties
        Get
            If _realObject.UserProperties Is Nothing Then
                Return Nothing
            Else
                Return New UserPropertyCollection(_realObject.UserProperties)
            End If
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            ' Non-Nothing values must be the concrete UserPropertyCollection class, or the CType
            ' below throws InvalidCastException.
            If value Is Nothing Then
                _realObject.UserProperties = Nothing
            Else
                _realObject.UserProperties = CType(value, UserPropertyCollection).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' Die Property zum Lesen und setzen freier Felder
    ''' </summary>
    ''' <param name="name">Der Name des freien Feldes</param>
    ''' <value>Der Wert des Feldes</value>
    Public Overloads Property [UserDefinedProperty](ByVal name As String) As Object Implements abaIEdifactRI90.EDI_RG130.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' As in the other classes, only the setter runs name through
            ' COMInteropHelper.HandleString before the inner write.
            COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property
End Class

''' <summary>
''' Klasse zur Verwaltung einer Collection von Headertexten innerhalb einer EDI-Nachricht
''' </summary>
<Runtime.InteropServices.ProgId("abaIEdifactRI90.EDI_RG130col"),
 Runtime.InteropServices.ComDefaultInterface(GetType(abaIEdifactRI90._EDI_RG130col)),
 Runtime.InteropServices.Guid("bfe3343a-a23c-4754-bbf9-947bbeabacfb"),
 Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG130col
    Inherits VBCollectionBase(Of EDI_RG130, RI.EDI_RG130)
    Implements abaIEdifactRI90.EDI_RG130col

#Region "RealObject"
    ''' <summary>
    ''' The inner list. The base class VBCollectionBase also reaches it through GetRealList and
    ''' GetRealEnumerator, so Add, Remove and Clear here and the base's own list access all act on
    ''' the same entries.
    ''' </summary>
    Private _realObject As RI.EDI_RG130col

    ''' <summary>
    ''' Wraps an existing inner list, so entries added through this wrapper land in that list.
    ''' </summary>
    Public Sub New(ByVal realObject As RI.EDI_RG130col)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Das Middle Realobjekt Objekt
    ''' </summary>
    Public Function GetRealObject() As RI.EDI_RG130col
        ' Gives callers the inner list itself rather than a wrapper.
        GetRealObject = _realObject
    End Function

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' COM-created collections start with their own new, separate inner list.
        Me._realObject = New RI.EDI_RG130col
    End Sub
#End Region

    ''' <summary>
    ''' Hinzufügen eines Headertextes zu einer Collection
    ''' </summary>
    ''' <param name="IVx">null, da Teil eines Arrays</param>
    Public Sub Add(ByRef IVx As abaIEdifactRI90.EDI_RG130) Implements abaIEdifactRI90.EDI_RG130col.Add
        ' IVx must be an EDI_RG130 wrapper; CType throws InvalidCastException for any other
        ' implementation, and a Nothing item fails at the GetRealObject call. The inner object is
        ' stored, not the wrapper. ByRef comes from the interface signature only, since IVx is
        ' never reassigned.
        _realObject.Add(CType(IVx, EDI_RG130).GetRealObject)
    End Sub

    ''' <summary>
    ''' Methode zum Entfernen eines Headertextes
    ''' </summary>
    ''' <param name="index">Der Index des zu löschenden Headertextes</param>
    Public Sub Remove(ByVal index As Integer) Implements abaIEdifactRI90.EDI_RG130col.Remove
        ' The index goes to the inner RemoveAt unchanged, so its base and bounds are those of the
        ' inner list. No translation from a one-based index happens here.
        _realObject.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Property, welche die Anzahl der Headertexte pro EDI-Nachricht liefert
    ''' </summary>
    Public Function Count() As Integer Implements abaIEdifactRI90.EDI_RG130col.Count
        ' A Function rather than a property, to match the interface. It reads the inner count on
        ' every call, so it reflects Add, Remove and Clear at once.
        Count = _realObject.Count
    End Function

    ''' <summary>
    ''' Leert die Collection
    ''' </summary>
    Public Sub Clear() Implements abaIEdifactRI90.EDI_RG130col.Clear
        ' Empties the inner list, which the base class sees too because both share it.
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Gives the shared base code the same inner list, typed as IList(Of RI.EDI_RG130), so
    ''' base-class operations and this class's methods never drift apart.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of RI.EDI_RG130)
        Get
            Return _realObject
        End Get
    End Property

    ''' <summary>
    ''' The enumerator comes straight from the inner list, so enumeration follows the inner list's
    ''' own order.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Liefert eine Header-Text nach Index
    ''' </summary>
    Public ReadOnly Property Item(ByVal Index As Integer) As abaIEdifactRI90.EDI_RG130 Implements abaIEdifactRI90.EDI_RG130col.Item
        Get
            ' Builds a new EDI_RG130 wrapper around the stored inner item on every access. The
            ' index is passed through unchanged, so an out-of-range value fails inside the inner
            ' list.
            Return New EDI_RG130(_realObject.Item(Index))
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As RI.EDI_RG130
        Get
            Throw New Exception("not implemented")
        End Get
    End Property

    ''' <summary>
    ''' There is only a Case Else branch, so every function code, including zero and negatives, ends
    ''' in Err.Raise with error 5 and the source text "abaEDIFACT (vntUniversal)". rvntParams is
    ''' never read.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object Implements abaIEdifactRI90.EDI_RG130col.vntUniversal
        vntUniversal = Nothing
        Select Case vlngFunction

            Case Else
                ' Str puts a leading space before non-negative numbers and LTrim removes it. For
                ' example, 7 becomes " 7" and then "7", giving "Nicht unterstützte Funktion 7!",
                ' while -3 stays "-3".
                Err.Raise(5, _
                          "abaEDIFACT (vntUniversal)", _
                          "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
        End Select
    End Function

    ''' <summary>
    ''' von vb6 benötigte Enumerator-Methode
    ''' </summary>
    Public Function NewEnum() As Object Implements abaIEdifactRI90.EDI_RG130col.NewEnum
        NewEnum = Nothing
    End Function
End Class
#End Region

#Region "EDI_RG140"
''' <summary>
''' Klasse zur Verarbeitung eines Conditions-Segments
''' </summary>
<Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG140"),
 Runtime.InteropServices.ComDefaultInterface(GetType(abaIEdifactRI90._EDI_RG140)),
 Runtime.InteropServices.Guid("a148b99c-bdfe-42c4-939a-348372c72cd0"),
 Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG140 : Implements abaIEdifactRI90.EDI_RG140

#Region "RealObject"
    ''' <summary>
    ''' The only state of the class. Only the two constructors assign it, so every member below
    ''' works on one inner object.
    ''' </summary>
    Private _realObject As RI.EDI_RG140

    ''' <summary>
    ''' Wraps an existing inner entry; EDI_RG140col.Item uses this for each access.
    ''' </summary>
    Public Sub New(ByVal realObject As RI.EDI_RG140)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Das Middle Realobjekt
    ''' </summary>
    Public Function GetRealObject() As RI.EDI_RG140
        ' EDI_RG140col.Add relies on this to store the inner object rather than the wrapper.
        GetRealObject = _realObject
    End Function

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' The parameterless path, needed for COM creation, gives the wrapper its own new inner
        ' object.
        Me._realObject = New RI.EDI_RG140
    End Sub
#End Region
    ''' <summary>
    ''' Reset is decided entirely by the inner object.
    ''' </summary>
    Public Sub Clear() Implements abaIEdifactRI90.EDI_RG140.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Key der Zusatz- und Abschlagsposition
    ''' </summary>
    Public Property Key As String Implements abaIEdifactRI90.EDI_RG140.Key
        Get
            ' Stored as given. The wrapper does not check that a key is unique within a
            ' collection.
            Return _realObject.Key
        End Get
        Set(value As String)
            _realObject.Key = value
        End Set
    End Property

    ''' <summary>
    ''' Code der Zusatz- und Abschlagsposition
    ''' </summary>
    Public Property Code As String Implements abaIEdifactRI90.EDI_RG140.Code
        Get
            Return _realObject.Code
        End Get
        Set(value As String)
            _realObject.Code = value
        End Set
    End Property

    ''' <summary>
    ''' Konditionssatz (Berechnungsart)
    ''' </summary>
    Public Property Kalkulatiosstufe As Integer Implements abaIEdifactRI90.EDI_RG140.Kalkulatiosstufe
        Get
            ' The member name Kalkulatiosstufe appears with this exact spelling in the interface
            ' and in the inner object. Renaming it here would break both the Implements clause and
            ' the inner access.
            Return _realObject.Kalkulatiosstufe
        End Get
        Set(value As Integer)
            _realObject.Kalkulatiosstufe = value
        End Set
    End Property

    ''' <summary>
    ''' Prozentsatz (Konditioner) entspricht prozentsatz signed
    ''' </summary>
    Public Property Prozentsatz As Double Implements abaIEdifactRI90.EDI_RG140.Prozentsatz
        Get
            ' The sign is kept, so -2.5 written is -2.5 read back. The wrapper does not check this
            ' rate against Betrag or Basisbetrag.
            Return _realObject.Prozentsatz
        End Get
        Set(value As Double)
            _realObject.Prozentsatz = value
        End Set
    End Property

    ''' <summary>
    ''' Konditionsbetrag
    ''' </summary>
    Public Property Betrag As Double Implements abaIEdifactRI90.EDI_RG140.Betrag
        Get
            ' A plain Double pass-through. No amount is calculated from the rate, quantity or base
            ' in this layer.
            Return _realObject.Betrag
        End Get
        Set(value As Double)
            _realObject.Betrag = value
        End Set
    End Property

    ''' <summary>
    ''' Text der Zusatz- oder Abschlagsposition, z.B. „Sonderrabatt 1“, „Vorlagenzeichnungen" 
    ''' </summary>
    Public Property Beschreibung As String Implements abaIEdifactRI90.EDI_RG140.Beschreibung
        Get
            Return _realObject.Beschreibung
        End Get
        Set(value As String)
            _realObject.Beschreibung = value
        End Set
    End Property

    ''' <summary>
    ''' Menge
    ''' </summary>
    Public Property Menge As Double Implements abaIEdifactRI90.EDI_RG140.Menge
        Get
            ' Menge is a Double, so fractional quantities pass through without rounding here.
            Return _realObject.Menge
        End Get
        Set(value As Double)
            _realObject.Menge = value
        End Set
    End Property

    ''' <summary>
    ''' Mengeneinheit
    ''' </summary>
    Public Property Mengeneinheit As String Implements abaIEdifactRI90.EDI_RG140.Mengeneinheit
        Get
            Return _realObject.Mengeneinheit
        End Get
        Set(value As String)
            _realObject.Mengeneinheit = value
        End Set
    End Property

    ''' <summary>
    ''' Mengenart
    ''' </summary>
    Public Property Mengenart As Short Implements abaIEdifactRI90.EDI_RG140.Mengenart
        Get
            ' Mengenart is a 16-bit Short, matching a VB6 Integer on the COM side. Values outside
            ' -32768 to 32767 fail in the conversion to Short before this setter runs.
            Return _realObject.Mengenart
        End Get
        Set(value As Short)
            _realObject.Mengenart = value
        End Set
    End Property

    Public Property Basisbetrag As Double Implements abaIEdifactRI90.EDI_RG140.Basisbetrag
        Get
            ' The base amount is stored as given. The wrapper never derives Betrag from
            ' Basisbetrag and Prozentsatz.
            Return _realObject.Basisbetrag
        End Get
        Set(value As Double)
            _realObject.Basisbetrag = value
        End Set
    End Property

    ''' <summary>
    ''' Betrag der Zusatz- oder Abschlagsposition je Mengeneinheit des zugehörigen Objektes 
    ''' </summary>
    Public Property ediRate As Double Implements abaIEdifactRI90.EDI_RG140.ediRate
        Get
            ' The per-unit amount goes through unchanged. Its unit is kept separately in
            ' MengeneinheitRate, and the wrapper does not check the two against each other.
            Return _realObject.ediRate
        End Get
        Set(value As Double)
            _realObject.ediRate = value
        End Set
    End Property

    ''' <summary>
    ''' Mengeneinheit des Wertes im Element Zu- oder Abschlagsbetrag je Einheit  
    ''' </summary>
    Public Property MengeneinheitRate As String Implements abaIEdifactRI90.EDI_RG140.MengeneinheitRate
        Get
            Return _realObject.MengeneinheitRate
        End Get
        Set(value As String)
            _realObject.MengeneinheitRate = value
        End Set
    End Property

    ''' <summary>
    ''' Mehrwertsteuersatz der Zusatz- oder Abschlagsposition
    ''' </summary>
    Public Property MwStSatz As Double Implements abaIEdifactRI90.EDI_RG140.MwStSatz
        Get
            ' A Double pass-through, separate from the MwStSatz of EDI_RG120. Nothing here copies
            ' one into the other.
            Return _realObject.MwStSatz
        End Get
        Set(value As Double)
            _realObject.MwStSatz = value
        End Set
    End Property

    ''' <summary>
    ''' Verweis auf eine im UN/EDIFACT-Verzeichnis aufgeführte Konditionsart
    ''' </summary>
    Public Property Konditionsart As String Implements abaIEdifactRI90.EDI_RG140.Konditionsart
        Get
            ' The wrapper stores any text here; it does not check the value against a code list.
            Return _realObject.Konditionsart
        End Get
        Set(value As String)
            _realObject.Konditionsart = value
        End Set
    End Property

    ''' <summary>
    ''' In der Property Fehlernummer wird das Ergebnis der Konvertierung abgelegt
    ''' </summary>
    Public Property Fehlernummer As Integer Implements abaIEdifactRI90.EDI_RG140.Fehlernummer
        Get
            ' Writable from outside, so a caller can clear or overwrite the stored result.
            Return _realObject.Fehlernummer
        End Get
        Set(value As Integer)
            _realObject.Fehlernummer = value
        End Set
    End Property

    ''' <summary>
    ''' In der Property Fehlertext wird die genaue Beschreibung der Fehlernummer abgelegt
    ''' </summary>
    Public Property FehlerText As String Implements abaIEdifactRI90.EDI_RG140.FehlerText
        Get
            Return _realObject.Fehlertext
        End Get
        Set(value As String)
            _realObject.Fehlertext = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the inner collection is absent, otherwise a new UserPropertyCollection wrapper
    ''' on each read.
    ''' </summary>
    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements abaIEdifactRI90.EDI_RG140.UserProperties
        Get
            If _realObject.UserProperties Is Nothing Then
                Return Nothing
            Else
                Return New UserPropertyCollection(_realObject.UserProperties)
            End If
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            ' Non-Nothing values must be the concrete UserPropertyCollection class, or the CType
            ' below throws InvalidCastException.
            If value Is Nothing Then
                _realObject.UserProperties = Nothing
            Else
                _realObject.UserProperties = CType(value, UserPropertyCollection).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' Die Property zum Lesen und setzen freier Felder
    ''' </summary>
    ''' <param name="name">Der Name des freien Feldes</param>
    ''' <value>Der Wert des Feldes</value>
    Public Overloads Property [UserDefinedProperty](ByVal name As String) As Object Implements abaIEdifactRI90.EDI_RG140.UserDefinedProperty
        Get
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' The name goes through COMInteropHelper.HandleString before the write. The getter
            ' above does not make that call.
            COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property
End Class

''' <summary>
''' Klasse zur Verwaltung einer Collection von Zu-/Abschlagspositionen
''' </summary>
<Runtime.InteropServices.ProgId("abaIEdifactRI90.EDI_RG140col"),
 Runtime.InteropServices.ComDefaultInterface(GetType(abaIEdifactRI90._EDI_RG140col)),
 Runtime.InteropServices.Guid("24c43deb-b3be-449f-9e20-c55c084c36dc"),
 Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG140col
    Inherits VBCollectionBase(Of EDI_RG140, RI.EDI_RG140)
    Implements abaIEdifactRI90.EDI_RG140col

#Region "RealObject"
    ''' <summary>
    ''' The inner list, shared with VBCollectionBase through GetRealList and GetRealEnumerator.
    ''' </summary>
    Private _realObject As RI.EDI_RG140col

    ''' <summary>
    ''' Wraps an existing inner list, so entries added here land in that list.
    ''' </summary>
    Public Sub New(ByVal realObject As RI.EDI_RG140col)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Das Middle Realobjekt
    ''' </summary>
    Public Function GetRealObject() As RI.EDI_RG140col
        ' Returns the inner list itself rather than a wrapper.
        GetRealObject = _realObject
    End Function

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' COM-created collections start with their own new, separate inner list.
        Me._realObject = New RI.EDI_RG140col
    End Sub
#End Region

    ''' <summary>
    ''' Hinzufügen einer Zu-/Abschlagsposition zu einer Collection
    ''' </summary>
    ''' <param name="IVx">null, da Teil eines Arrays</param>
    Public Sub Add(ByRef IVx As abaIEdifactRI90.EDI_RG140) Implements abaIEdifactRI90.EDI_RG140col.Add
        ' IVx must be an EDI_RG140 wrapper, or CType throws InvalidCastException; a Nothing item
        ' fails at the GetRealObject call. The unwrapped inner object is what ends up in the list.
        _realObject.Add(CType(IVx, EDI_RG140).GetRealObject)
    End Sub

    ''' <summary>
    ''' Methode zum Entfernen eines Zu-/Abschlags
    ''' </summary>
    ''' <param name="index">Der Index des zu löschenden Zu-/Abschlags</param>
    Public Sub Remove(ByVal index As Integer) Implements abaIEdifactRI90.EDI_RG140col.Remove
        ' The index goes through unchanged, so its base and bounds are those of the inner list's
        ' RemoveAt.
        _realObject.RemoveAt(index)
    End Sub

    ''' <summary>
    ''' Property, welche die Anzahl der Zu-/Abschläge liefert
    ''' </summary>
    Public Function Count() As Integer Implements abaIEdifactRI90.EDI_RG140col.Count
        ' Read live from the inner list on every call.
        Count = _realObject.Count
    End Function

    ''' <summary>
    ''' Leert die Collection
    ''' </summary>
    Public Sub Clear() Implements abaIEdifactRI90.EDI_RG140col.Clear
        ' Empties the one inner list that the base class also uses.
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Gives the shared base code the same inner list, typed as IList(Of RI.EDI_RG140).
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of RI.EDI_RG140)
        Get
            Return _realObject
        End Get
    End Property

    ''' <summary>
    ''' Enumeration follows the inner list directly.
    ''' </summary>
    Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
        Get
            Return _realObject.GetEnumerator
        End Get
    End Property

    ''' <summary>
    ''' Liefert einen kompletten Segmentsatz als Objekt zurück
    ''' </summary>
    Public ReadOnly Property Item(ByVal Index As Integer) As abaIEdifactRI90.EDI_RG140 Implements abaIEdifactRI90.EDI_RG140col.Item
        Get
            ' A fresh EDI_RG140 wrapper is built around the stored entry on each access, so an Is
            ' comparison between two reads of the same index is False.
            Return New EDI_RG140(_realObject.Item(Index))
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As RI.EDI_RG140
        Get
            Throw New Exception("not implemented")
        End Get
    End Property

    ''' <summary>
    ''' There is only a Case Else branch, so every function code raises error 5, with the number
    ''' rendered through Str and LTrim. For example, 12 gives "Nicht unterstützte Funktion 12!".
    ''' rvntParams is never read.
    ''' </summary>
    Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As Array) As Object Implements abaIEdifactRI90.EDI_RG140col.vntUniversal
        vntUniversal = Nothing
        Select Case vlngFunction

            Case Else
                Err.Raise(5, _
                          "abaEDIFACT (vntUniversal)", _
                          "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
        End Select
    End Function

    ''' <summary>
    ''' von vb6 benötigte Enumerator-Methode
    ''' </summary>
    Public Function NewEnum() As Object Implements abaIEdifactRI90.EDI_RG140col.NewEnum
        NewEnum = Nothing
    End Function
End Class
#End Region


#Region "EDI_RG200"
''' <summary>
''' Klasse zur Verarbeitung einer EDI-Position
''' </summary>
<Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG200"),
 Runtime.InteropServices.ComDefaultInterface(GetType(abaIEdifactRI90._EDI_RG200)),
 Runtime.InteropServices.Guid("8fc99969-2f5a-40a5-bf90-36244eed24dc"),
 Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG200
    Implements abaIEdifactRI90.EDI_RG200

#Region "RealObject"
    ''' <summary>
    ''' The only state of the class. Only the constructors assign it, and all members below go
    ''' through it.
    ''' </summary>
    Private _realObject As RI.EDI_RG200

    ''' <summary>
    ''' Wraps an existing inner entry.
    ''' </summary>
    Public Sub New(ByVal realObject As RI.EDI_RG200)
        Me._realObject = realObject
    End Sub

    ''' <summary>
    ''' Das Gente Realobjekt Objekt
    ''' </summary>
    Public Function GetRealObject() As RI.EDI_RG200
        ' Gives other code the inner object, for example to place it in a list of RI objects.
        GetRealObject = _realObject
    End Function

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    Public Sub New()
        ' The parameterless path, needed for COM creation, gives the wrapper its own new inner
        ' object.
        Me._realObject = New RI.EDI_RG200
    End Sub
#End Region

    ''' <summary>
    ''' Reset of the whole entry is left to the inner object.
    ''' </summary>
    Public Sub Clear() Implements abaIEdifactRI90.EDI_RG200.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' Die Positionsnummer von der OL-Seite
    ''' </summary>
    Public Property Positionsnummer As Integer Implements abaIEdifactRI90.EDI_RG200.Positionsnummer
        Get
            ' Positionsnummer and Unterpositionsnummer are independent Integers. The wrapper
            ' neither derives one from the other nor checks their order or range.
            Return _realObject.Positionsnummer
        End Get
        Set(value As Integer)
            _realObject.Positionsnummer = value
        End Set
    End Property

    ''' <summary>
    ''' Die Unterpositionsnummer
    ''' </summary>
    Public Property Unterpositionsnummer As Integer Implements abaIEdifactRI90.EDI_RG200.Unterpositionsnummer
        Get
            Return _realObject.Unterpositionsnummer
        End Get
        Set(value As Integer)
            _realObject.Unterpositionsnummer = value
        End Set
    End Property

    ''' <summary>
    ''' Die EAN-Nummer der Fakturiereinheit
    ''' </summary>
    Public Property EAN_Fakturiereinheit As String Implements abaIEdifactRI90.EDI_RG200.EAN_Fakturiereinheit
        Get
            ' EAN and UPC numbers are Strings, so leading zeros survive. For example, "0012345"
            ' would become 12345 as a number.
            Return _realObject.EAN_Fakturiereinheit
        End Get
        Set(value As String)
            _realObject.EAN_Fakturiereinheit = value
        End Set
    End Property

    ''' <summary>
    ''' Die UPC-Nummer der Fakturiereinheit
    ''' </summary>
    Public Property UPC_Fakturiereinheit As String Implements abaIEdifactRI90.EDI_RG200.UPC_Fakturiereinheit
        Get
            Return _realObject.UPC_Fakturiereinheit
        End Get
        Set(value As String)
            _realObject.UPC_Fakturiereinheit = value
        End Set
    End Property

    ''' <summary>
    ''' 8.3.4	Artikelnummer aus Sicht des Käufers
    ''' </summary>
    Public Property ArtikelnummerdesKunden As String Implements abaIEdifactRI90.EDI_RG200.ArtikelnummerdesKunden
        Get
            ' The customer's and supplier's article numbers are separate strings. Neither is
            ' filled from the other in this layer.
            Return _realObject.ArtikelnummerdesKunden
        End Get
        Set(value As String)
            _realObject.ArtikelnummerdesKunden = value
        End Set
    End Property

    ''' <summary>
    ''' Die Artikelnummer aus Sicht des Lieferanten
    ''' </summary>
    Public Property ArtikelnummerdesLieferanten As String Implements abaIEdifactRI90.EDI_RG200.ArtikelnummerdesLieferanten
        Get
            Return _realObject.ArtikelnummerdesLieferanten
        End Get
        Set(value As String)
            _realObject.ArtikelnummerdesLieferanten = value
        End Set
    End Property

    ''' <summary>
    ''' Die Warengruppe
    ''' </summary>
    Public Property ProduktWarengruppe As String Implements abaIEdifactRI90.EDI_RG200.ProduktWarengruppe
        Get
            Return _realObject.ProduktWarengruppe
        End Get
        Set(value As String)
            _realObject.ProduktWarengruppe = value
        End Set
    End Property

    ''' <summary>
    ''' Die Bezeichnung des Artikels, es wird die Artikelbezeichnung 1 aus dem Artikel verwendet
    ''' </summary>
    Public Property Artikelbezeichnung1 As String Implements abaIEdifactRI90.EDI_RG200.Artikelbezeichnung1
        Get
            Return _realObject.Artikelbezeichnung1
        End Get
        Set(value As String)
            _realObject.Artikelbezeichnung1 = value
        End Set
    End Property

    Public Property Artikelbezeichnung2 As String Implements abaIEdifactRI90.EDI_RG200.Artikelbezeichnung2
        Get
            Return _realObject.Artikelbezeichnung2
        End Get
        Set(value As String)
            _realObject.Artikelbezeichnung2 = value
        End Set
    End Property

    Public Property Artikelgroesse As String Implements abaIEdifactRI90.EDI_RG200.Artikelgroesse
        Get
            Return _realObject.Artikelgroesse
        End Get
        Set(value As String)
            _realObject.Artikelgroesse = value
        End Set
    End Property

    Public Property Artikelfarbe As String Implements abaIEdifactRI90.EDI_RG200.Artikelfarbe
        Get
            Return _realObject.Artikelfarbe
        End Get
        Set(value As String)
            _realObject.Artikelfarbe = value
        End Set
    End Property

    Public Property Artikelsorte As String Implements abaIEdifactRI90.EDI_RG200.Artikelsorte
        Get
            Return _realObject.Artikelsorte
        End Get
        Set(value As String)
            _realObject.Artikelsorte = value
        End Set
    End Property


    Public Property ArtikelHandelsklasse As String Implements abaIEdifactRI90.EDI_RG200.ArtikelHandelsklasse
        Get
            Return _realObject.ArtikelHandelsklasse
        End Get
        Set(value As String)
            _realObject.ArtikelHandelsklasse = value
        End Set
    End Property

    ''' <summary>
    ''' Menge des Produkts
    ''' </summary>
    Public Property BerechneteMenge As Double Implements abaIEdifactRI90.EDI_RG200.BerechneteMenge
        Get
            ' BerechneteMenge, gelieferteMenge and GratisMenge are three separate Doubles. None is
            ' computed from the others here, so a caller must keep them consistent itself.
            Return _realObject.BerechneteMenge
        End Get
        Set(value As Double)
            _realObject.BerechneteMenge = value
        End Set
    End Property

    Public Property Mengeneinheit As String Implements abaIEdifactRI90.EDI_RG200.Mengeneinheit
        Get
            Return _realObject.Mengeneinheit
        End Get
        Set(value As String)
            _realObject.Mengeneinheit = value
        End Set
    End Property

    ''' <summary>
    ''' Die Art der Mengenangabe
    ''' </summary>
    Public Property Mengenart As Short Implements abaIEdifactRI90.EDI_RG200.Mengenart
        Get
            ' Short on both sides. Out-of-range values fail in the conversion to Short before the
            ' setter runs.
            Return _realObject.Mengenart
        End Get
        Set(value As Short)
            _realObject.Mengenart = value
        End Set
    End Property

    Public Property gelieferteMenge As Double Implements abaIEdifactRI90.EDI_RG200.gelieferteMenge
        Get
            Return _realObject.gelieferteMenge
        End Get
        Set(value As Double)
            _realObject.gelieferteMenge = value
        End Set
    End Property

    Public Property GratisMenge As Double Implements abaIEdifactRI90.EDI_RG200.GratisMenge
        Get
            Return _realObject.GratisMenge
        End Get
        Set(value As Double)
            _realObject.GratisMenge = value
        End Set
    End Property

    Public Property MengejeGebinde As Double Implements abaIEdifactRI90.EDI_RG200.MengejeGebinde
        Get
            Return _realObject.MengejeGebinde
        End Get
        Set(value As Double)
            _realObject.MengejeGebinde = value
        End Set
    End Property

    ''' <summary>
    ''' Die Währung des Artikels, diese ist nur ungleich zur Währung auf der Rechnung
    ''' wenn verschiedene Artikel in unterschiedlichen
    ''' Währungen abgerechnet werden
    ''' </summary>
    Public Property Waehrung As String Implements abaIEdifactRI90.EDI_RG200.Waehrung
        Get
            ' Stored separately from the Waehrung of EDI_RG120. The wrapper does not compare the
            ' two or fill one from the other.
            Return _realObject.Waehrung
        End Get
        Set(value As String)
            _realObject.Waehrung = value
        End Set
    End Property

    Public Property MWStSatzdesArtikels As Double Implements abaIEdifactRI90.EDI_RG200.MWStSatzdesArtikels
        Get
            Return _realObject.MWStSatzdesArtikels
        End Get
        Set(value As Double)
            _realObject.MWStSatzdesArtikels = value
        End Set
    End Property

    ''' <summary>
    ''' The price properties below are independent Doubles. The wrapper does not compute net from
    ''' gross, apply the tax rate or divide by Preisbasis.
    ''' </summary>
    Public Property NettoStueckpreis As Double Implements abaIEdifactRI90.EDI_RG200.NettoStueckpreis
        Get
            Return _realObject.NettoStueckpreis
        End Get
        Set(value As Double)
            _realObject.NettoStueckpreis = value
        End Set
    End Property

    Public Property BruttoStueckpreis As Double Implements abaIEdifactRI90.EDI_RG200.BruttoStueckpreis
        Get
            Return _realObject.BruttoStueckpreis
        End Get
        Set(value As Double)
            _realObject.BruttoStueckpreis = value
        End Set
    End Property

    Public Property VerkaufspreisjeEinheit As Double Implements abaIEdifactRI90.EDI_RG200.VerkaufspreisjeEinheit
        Get
            Return _realObject.VerkaufspreisjeEinheit
        End Get
        Set(value As Double)
            _realObject.VerkaufspreisjeEinheit = value
        End Set
    End Property

    Public Property AktionspreisjeEinheit As Double Implements abaIEdifactRI90.EDI_RG200.AktionspreisjeEinheit
        Get
            Return _realObject.AktionspreisjeEinheit
        End Get
        Set(value As Double)
            _realObject.AktionspreisjeEinheit = value
        End Set
    End Property

    Public Property KatalogListenpreisjeEinheit As Double Implements abaIEdifactRI90.EDI_RG200.KatalogListenpreisjeEinheit
        Get
            Return _realObject.KatalogListenpreisjeEinheit
        End Get
        Set(value As Double)
            _realObject.KatalogListenpreisjeEinheit = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer pass-through. Zero is not rejected here, and no price in this class is divided by
    ''' it.
    ''' </summary>
    Public Property Preisbasis As Integer Implements abaIEdifactRI90.EDI_RG200.Preisbasis
        Get
            Return _realObject.Preisbasis
        End Get
        Set(value As Integer)
            _realObject.Preisbasis = value
        End Set
    End Property

    ''' <summary>
    ''' The value totals are stored as given. The wrapper never recalculates them from quantity
    ''' times price.
    ''' </summary>
    Public Property NettoWarenwert As Double Implements abaIEdifactRI90.EDI_RG200.NettoWarenwert
        Get
            Return _realObject.NettoWarenwert
        End Get
        Set(value As Double)
            _realObject.NettoWarenwert = value
        End Set
    End Property

    Public Property BruttoWarenwert As Double Implements abaIEdifactRI90.EDI_RG200.BruttoWarenwert
        Get
            Return _realObject.BruttoWarenwert
        End Get
        Set(value As Double)
            _realObject.BruttoWarenwert = value
        End Set
    End Property

    ''' <summary>
    ''' Der Verkaufswert
    ''' </summary>
    Public Property Verkaufswert As Double Implements abaIEdifactRI90.EDI_RG200.Verkaufswert
        Get
            Return _realObject.Verkaufswert
        End Get
        Set(value As Double)
            _realObject.Verkaufswert = value
        End Set
    End Property

    Public Property Schwundbetrag As Double Implements abaIEdifactRI90.EDI_RG200.Schwundbetrag
        Get
            Return _realObject.Schwundbetrag
        End Get
        Set(value As Double)
            _realObject.Schwundbetrag = value
        End Set
    End Property

    Public Property SummeArtikelzuUndAbschlaege As Double Implements abaIEdifactRI90.EDI_RG200.SummeArtikelzuUndAbschlaege
        Get
            Return _realObject.SummeArtikelzuUndAbschlaege
        End Get
        Set(value As Double)
            _realObject.SummeArtikelzuUndAbschlaege = value
        End Set
    End Property

    Public Property GesamtsteuerbetragjePosition As Double Implements abaIEdifactRI90.EDI_RG200.GesamtsteuerbetragjePosition
        Get
            Return _realObject.GesamtsteuerbetragjePosition
        End Get
        Set(value As Double)
            _realObject.GesamtsteuerbetragjePosition = value
        End Set
    End Property

    ''' <summary>
    ''' The flag properties of this class are Strings, so any text is accepted. The wrapper does not
    ''' limit them to fixed values.
    ''' </summary>
    Public Property KennzeichenLeergut As String Implements abaIEdifactRI90.EDI_RG200.KennzeichenLeergut
        Get
            Return _realObject.KennzeichenLeergut
        End Get
        Set(value As String)
            _realObject.KennzeichenLeergut = value
        End Set
    End Property

    ''' <summary>
    ''' A plain Integer count, passed through without a range check.
    ''' </summary>
    Public Property AnzahlVerpackungen As Integer Implements abaIEdifactRI90.EDI_RG200.AnzahlVerpackungen
        Get
            Return _realObject.AnzahlVerpackungen
        End Get
        Set(value As Integer)
            _realObject.AnzahlVerpackungen = value
        End Set
    End Property

    Public Property KennzeichenGebinde As String Implements abaIEdifactRI90.EDI_RG200.KennzeichenGebinde
        Get
            Return _realObject.KennzeichenGebinde
        End Get
        Set(value As String)
            _realObject.KennzeichenGebinde = value
        End Set
    End Property

    ''' <summary>
    ''' Das Kennzeichen der Fakturiereinheit
    ''' </summary>
    Public Property KennzeichenFakturiereinheit As String Implements abaIEdifactRI90.EDI_RG200.KennzeichenFakturiereinheit
        Get
            Return _realObject.KennzeichenFakturiereinheit
        End Get
        Set(value As String)
            _realObject.KennzeichenFakturiereinheit = value
        End Set
    End Property

    ''' <summary>
    ''' Nummer des Werbewaare
    ''' </summary>
    Public Property NummerderAktionsvariante As String Implements abaIEdifactRI90.EDI_RG200.NummerderAktionsvariante
        Get
            Return _realObject.NummerderAktionsvariante
        End Get
        Set(value As String)
            _realObject.NummerderAktionsvariante = value
        End Set
    End Property

    ''' <summary>
    ''' Die Zolltarifnummer des Artikels
    ''' </summary>
    Public Property Zolltarifnummer As String Implements abaIEdifactRI90.EDI_RG200.Zolltarifnummer
        Get
            Return _realObject.Zolltarifnummer
        End Get
        Set(value As String)
            _realObject.Zolltarifnummer = value
        End Set
    End Property

    ''' <summary>
    ''' Die Seriennummer
    ''' </summary>
    Public Property SerienNummer As String Implements abaIEdifactRI90.EDI_RG200.SerienNummer
        Get
            ' Serial and batch numbers are kept as text, so their format is up to the caller.
            Return _realObject.SerienNummer
        End Get
        Set(value As String)
            _realObject.SerienNummer = value
        End Set
    End Property

    ''' <summary>
    ''' Die Chargennummer
    ''' </summary>
    Public Property ChargenNummer As String Implements abaIEdifactRI90.EDI_RG200.ChargenNummer
        Get
            Return _realObject.ChargenNummer
        End Get
        Set(value As String)
            _realObject.ChargenNummer = value
        End Set
    End Property

    ''' <summary>
    ''' KHKArtikelnummer is kept apart from the customer and supplier article numbers, and the
    ''' wrapper copies none of them into another.
    ''' </summary>
    Public Property KHKArtikelnummer As String Implements abaIEdifactRI90.EDI_RG200.KHKArtikelnummer
        Get
            Return _realObject.KHKArtikelnummer
        End Get
        Set(value As String)
            _realObject.KHKArtikelnummer = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other result fields, this can be written from outside.
    ''' </summary>
    Public Property Fehlernummer As Integer Implements abaIEdifactRI90.EDI_RG200.Fehlernummer
        Get
            Return _realObject.Fehlernummer
        End Get
        Set(value As Integer)
            _realObject.Fehlernummer = value
        End Set
    End Property

    ''' <summary>
    ''' Maps onto the inner Fehlertext; the different capitals refer to the same member because VB
    ''' names are case-insensitive.
    ''' </summary>
    Public Property FehlerText As String Implements abaIEdifactRI90.EDI_RG200.FehlerText
        Get
            Return _realObject.Fehlertext
        End Get
        Set(value As String)
            _realObject.Fehlertext = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the inner collection is absent, otherwise a new wrapper on every read.
    ''' </summary>
    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements abaIEdifactRI90.EDI_RG200.UserProperties
        Get
            If _realObject.UserProperties Is Nothing Then
                Return Nothing
            Else
                Return New UserPropertyCollection(_realObject.UserProperties)
            End If
        End Get
        Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing clears the inner reference. Any other value must be the concrete
            ' UserPropertyCollection class, or the CType below throws InvalidCastException.
            If value Is Nothing Then
                _realObject.UserProperties = Nothing
            Else
                _realObject.UserProperties = CType(value, UserPropertyCollection).GetRealObject
            End If
        End Set
    End Property

    ''' <summary>
    ''' Die Property zum Lesen und setzen freier Felder
    ''' </summary>
    ''' <param name="name">Der Name des freien Feldes</param>
    ''' <value>Der Wert des Feldes</value>
    Public Overloads Property [UserDefinedProperty](ByVal name As String) As Object Implements abaIEdifactRI90.EDI_RG200.UserDefinedProperty
        Get
            ' The lookup by name goes directly to the inner object, which decides what an unknown
            ' name yields.
            Return _realObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' The name goes through COMInteropHelper.HandleString before the write. The getter
            ' above does not make that call.
            COMInteropHelper.HandleString(name)
            _realObject.UserDefinedProperty(name) = value
        End Set
    End Property
End Class
#End Region
