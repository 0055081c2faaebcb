' Exposes three record types and their list types, named EDI_BE120, EDI_BE200 and EDI_BE205, to
' COM through the seltaZo interfaces, each as a thin wrapper around the
' belnetor.OfficeLine.Wawi.Edifact.BE class of the same name. A record wrapper holds one inner
' object in _realObject and forwards Clear and every property get and set to it. The only
' translation is for UserProperties, which is rewrapped into, or unwrapped from, the
' Sagede.OfficeLine.Interop90 collection type. A list wrapper holds an inner list, turns record
' wrappers back into inner records on Add, and builds new record wrappers on Item reads. It hands
' the raw list and its enumerator to the VBCollectionBase base class through the GetRealList and
' GetRealEnumerator overrides.
Imports System.Runtime.InteropServices

Imports belnetor.OfficeLine.Wawi.Edifact.BE

Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90

Namespace belnetor.OfficeLine.Wawi.Edifact.BE.Interop

#Region " abaEDI_BE120 "

    ''' <summary>
    ''' ClassInterfaceType.None means COM clients see only the members of the seltaZo
    ''' interface named in ComDefaultInterface. Public members outside that interface, such as
    ''' GetRealObject, are visible only to .NET callers. The Guid and ProgId are what registered
    ''' clients bind to and create by name, so changing either breaks existing clients until they
    ''' are re-registered and rebuilt.
    ''' </summary>
    <Guid("cedaf4b4-dd42-4cea-8b7a-c81c12ae17a9"),
     ComDefaultInterface(GetType(seltaZo._EDI_BE120)),
     ProgId("seltaZo.EDI_BE120"),
     ClassInterface(ClassInterfaceType.None)>
    Public Class EDI_BE120 : Implements seltaZo.EDI_BE120

        ''' <summary>
        ''' Every member of this wrapper reads or writes through this one field. Only a constructor
        ''' assigns it and nothing reassigns it later, so a wrapper stays bound to the inner record
        ''' it was built with for its whole life.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120

        ''' <summary>
        ''' Wraps an inner record supplied by .NET code, as the collection's Item property does for
        ''' each element it returns. Nothing is not checked here, so a wrapper built around Nothing
        ''' fails with NullReferenceException on its first property access or Clear call, not at
        ''' construction.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' A class that COM clients create by ProgId needs a public parameterless constructor, and
        ''' this one gives the wrapper a newly constructed inner record of its own.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120
        End Sub

        ''' <summary>
        ''' The collection's Add calls this to get back from a wrapper passed in by a COM client to
        ''' the inner record the inner list actually stores.
        ''' </summary>
        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120
            Return _realObject
        End Function

        ''' <summary>
        ''' Delegates entirely to the inner record's Clear, so which fields are reset, and to what,
        ''' is decided there and not in this wrapper.
        ''' </summary>
        Public Sub Clear() Implements seltaZo.EDI_BE120.Clear
            Call _realObject.Clear()
        End Sub

        ''' <summary>
        ''' This and the string properties after it pass values through unchanged in both
        ''' directions. There is no trimming, length check or Nothing handling, so the inner record
        ''' receives exactly what the caller wrote, including Nothing or an empty string.
        ''' </summary>
        Public Property ADR_CODE() As String Implements seltaZo.EDI_BE120.ADR_CODE
            Get
                Return _realObject.ADR_CODE
            End Get
            Set(ByVal Value As String)
                _realObject.ADR_CODE = Value
            End Set
        End Property

        Public Property ILN() As String Implements seltaZo.EDI_BE120.ILN
            Get
                Return _realObject.ILN
            End Get
            Set(ByVal Value As String)
                _realObject.ILN = Value
            End Set
        End Property

        Public Property DUNS_CODE() As String Implements seltaZo.EDI_BE120.DUNS_CODE
            Get
                Return _realObject.DUNS_CODE
            End Get
            Set(ByVal Value As String)
                _realObject.DUNS_CODE = Value
            End Set
        End Property

        Public Property INTERNE_KD_ID() As String Implements seltaZo.EDI_BE120.INTERNE_KD_ID
            Get
                Return _realObject.INTERNE_KD_ID
            End Get
            Set(ByVal Value As String)
                _realObject.INTERNE_KD_ID = Value
            End Set
        End Property

        Public Property INTERNE_LF_ID() As String Implements seltaZo.EDI_BE120.INTERNE_LF_ID
            Get
                Return _realObject.INTERNE_LF_ID
            End Get
            Set(ByVal Value As String)
                _realObject.INTERNE_LF_ID = Value
            End Set
        End Property

        Public Property UID_NUMMER() As String Implements seltaZo.EDI_BE120.UID_NUMMER
            Get
                Return _realObject.UID_NUMMER
            End Get
            Set(ByVal Value As String)
                _realObject.UID_NUMMER = Value
            End Set
        End Property

        Public Property NAME_1() As String Implements seltaZo.EDI_BE120.NAME_1
            Get
                Return _realObject.NAME_1
            End Get
            Set(ByVal Value As String)
                _realObject.NAME_1 = Value
            End Set
        End Property

        Public Property NAME_2() As String Implements seltaZo.EDI_BE120.NAME_2
            Get
                Return _realObject.NAME_2
            End Get
            Set(ByVal Value As String)
                _realObject.NAME_2 = Value
            End Set
        End Property

        Public Property NAME_3() As String Implements seltaZo.EDI_BE120.NAME_3
            Get
                Return _realObject.NAME_3
            End Get
            Set(ByVal Value As String)
                _realObject.NAME_3 = Value
            End Set
        End Property

        Public Property STR_1() As String Implements seltaZo.EDI_BE120.STR_1
            Get
                Return _realObject.STR_1
            End Get
            Set(ByVal Value As String)
                _realObject.STR_1 = Value
            End Set
        End Property

        Public Property STR_2() As String Implements seltaZo.EDI_BE120.STR_2
            Get
                Return _realObject.STR_2
            End Get
            Set(ByVal Value As String)
                _realObject.STR_2 = Value
            End Set
        End Property

        Public Property STR_3() As String Implements seltaZo.EDI_BE120.STR_3
            Get
                Return _realObject.STR_3
            End Get
            Set(ByVal Value As String)
                _realObject.STR_3 = Value
            End Set
        End Property

        Public Property ORT() As String Implements seltaZo.EDI_BE120.ORT
            Get
                Return _realObject.ORT
            End Get
            Set(ByVal Value As String)
                _realObject.ORT = Value
            End Set
        End Property

        Public Property REGION() As String Implements seltaZo.EDI_BE120.REGION
            Get
                Return _realObject.REGION
            End Get
            Set(ByVal Value As String)
                _realObject.REGION = Value
            End Set
        End Property

        Public Property PLZ() As String Implements seltaZo.EDI_BE120.PLZ
            Get
                Return _realObject.PLZ
            End Get
            Set(ByVal Value As String)
                _realObject.PLZ = Value
            End Set
        End Property

        Public Property LAND() As String Implements seltaZo.EDI_BE120.LAND
            Get
                Return _realObject.LAND
            End Get
            Set(ByVal Value As String)
                _realObject.LAND = Value
            End Set
        End Property

        Public Property ABTEILUNG() As String Implements seltaZo.EDI_BE120.ABTEILUNG
            Get
                Return _realObject.ABTEILUNG
            End Get
            Set(ByVal Value As String)
                _realObject.ABTEILUNG = Value
            End Set
        End Property

        Public Property BEARBEITER() As String Implements seltaZo.EDI_BE120.BEARBEITER
            Get
                Return _realObject.BEARBEITER
            End Get
            Set(ByVal Value As String)
                _realObject.BEARBEITER = Value
            End Set
        End Property

        Public Property BEAR_TELEFON() As String Implements seltaZo.EDI_BE120.BEAR_TELEFON
            Get
                Return _realObject.BEAR_TELEFON
            End Get
            Set(ByVal Value As String)
                _realObject.BEAR_TELEFON = Value
            End Set
        End Property

        Public Property BEAR_FAX() As String Implements seltaZo.EDI_BE120.BEAR_FAX
            Get
                Return _realObject.BEAR_FAX
            End Get
            Set(ByVal Value As String)
                _realObject.BEAR_FAX = Value
            End Set
        End Property

        Public Property BEAR_EMAIL() As String Implements seltaZo.EDI_BE120.BEAR_EMAIL
            Get
                Return _realObject.BEAR_EMAIL
            End Get
            Set(ByVal Value As String)
                _realObject.BEAR_EMAIL = Value
            End Set
        End Property

        Public Property BEAR_X400() As String Implements seltaZo.EDI_BE120.BEAR_X400
            Get
                Return _realObject.BEAR_X400
            End Get
            Set(ByVal Value As String)
                _realObject.BEAR_X400 = Value
            End Set
        End Property

        Public Property ZUS_PARTNER_ID() As String Implements seltaZo.EDI_BE120.ZUS_PARTNER_ID
            Get
                Return _realObject.ZUS_PARTNER_ID
            End Get
            Set(ByVal Value As String)
                _realObject.ZUS_PARTNER_ID = Value
            End Set
        End Property

        Public Property ABLADESTELLE() As String Implements seltaZo.EDI_BE120.ABLADESTELLE
            Get
                Return _realObject.ABLADESTELLE
            End Get
            Set(ByVal Value As String)
                _realObject.ABLADESTELLE = Value
            End Set
        End Property

        Public Property WERK() As String Implements seltaZo.EDI_BE120.WERK
            Get
                Return _realObject.WERK
            End Get
            Set(ByVal Value As String)
                _realObject.WERK = Value
            End Set
        End Property

        Public Property KONTO_NR() As String Implements seltaZo.EDI_BE120.KONTO_NR
            Get
                Return _realObject.KONTO_NR
            End Get
            Set(ByVal Value As String)
                _realObject.KONTO_NR = Value
            End Set
        End Property

        Public Property BLZ() As String Implements seltaZo.EDI_BE120.BLZ
            Get
                Return _realObject.BLZ
            End Get
            Set(ByVal Value As String)
                _realObject.BLZ = Value
            End Set
        End Property

        Public Property BEARB_FUNKTION() As String Implements seltaZo.EDI_BE120.BEARB_FUNKTION
            Get
                Return _realObject.BEARB_FUNKTION
            End Get
            Set(ByVal Value As String)
                _realObject.BEARB_FUNKTION = Value
            End Set
        End Property

        Public Property BEARB_TELEX() As String Implements seltaZo.EDI_BE120.BEARB_TELEX
            Get
                Return _realObject.BEARB_TELEX
            End Get
            Set(ByVal Value As String)
                _realObject.BEARB_TELEX = Value
            End Set
        End Property

        Public Property BANK_NAME() As String Implements seltaZo.EDI_BE120.BANK_NAME
            Get
                Return _realObject.BANK_NAME
            End Get
            Set(ByVal Value As String)
                _realObject.BANK_NAME = Value
            End Set
        End Property

        Public Property BANK_ORT() As String Implements seltaZo.EDI_BE120.BANK_ORT
            Get
                Return _realObject.BANK_ORT
            End Get
            Set(ByVal Value As String)
                _realObject.BANK_ORT = Value
            End Set
        End Property

        Public Property KONTOINHABER() As String Implements seltaZo.EDI_BE120.KONTOINHABER
            Get
                Return _realObject.KONTOINHABER
            End Get
            Set(ByVal Value As String)
                _realObject.KONTOINHABER = Value
            End Set
        End Property

        Public Property PARTY_QUALIF() As String Implements seltaZo.EDI_BE120.PARTY_QUALIF
            Get
                Return _realObject.PARTY_QUALIF
            End Get
            Set(ByVal Value As String)
                _realObject.PARTY_QUALIF = Value
            End Set
        End Property

        Public Property FISKAL_NUMMER() As String Implements seltaZo.EDI_BE120.FISKAL_NUMMER
            Get
                Return _realObject.FISKAL_NUMMER
            End Get
            Set(ByVal Value As String)
                _realObject.FISKAL_NUMMER = Value
            End Set
        End Property

        ''' <summary>
        ''' Forwarded like the other strings; its value is neither looked up nor validated here.
        ''' </summary>
        Public Property KHKKonto() As String Implements seltaZo.EDI_BE120.KHKKonto
            Get
                Return _realObject.KHKKonto
            End Get
            Set(ByVal Value As String)
                _realObject.KHKKonto = Value
            End Set
        End Property

        ''' <summary>
        ''' A .NET Integer is 32 bits wide, so COM clients exchange this value as a 32-bit long.
        ''' </summary>
        Public Property Fehlernummer() As Integer Implements seltaZo.EDI_BE120.Fehlernummer
            Get
                Return _realObject.Fehlernummer
            End Get
            Set(ByVal Value As Integer)
                _realObject.Fehlernummer = Value
            End Set
        End Property

        ''' <summary>
        ''' Plain pass-through like the other strings. Setting it does not change Fehlernummer, and
        ''' setting Fehlernummer does not change it; each goes to its own inner property.
        ''' </summary>
        Public Property FehlerText() As String Implements seltaZo.EDI_BE120.FehlerText
            Get
                Return _realObject.FehlerText
            End Get
            Set(ByVal Value As String)
                _realObject.FehlerText = Value
            End Set
        End Property

        ''' <summary>
        ''' Each read builds a new Interop90 wrapper around the inner collection, so two reads
        ''' return two distinct objects and a COM identity comparison between them fails.
        ''' </summary>
        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements seltaZo.EDI_BE120.UserProperties
            Get
                ' Returns Nothing rather than a wrapper around Nothing, so callers can test the
                ' property for Nothing to learn whether the inner record has a collection at all.
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                End If
                Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
            End Get
            Set(ByVal Value As OLSysIInterop90.UserPropertyCollection)
                ' Nothing is forwarded as Nothing before any cast, because calling GetRealObject
                ' on a null reference would throw.
                If Value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' The cast accepts only the Sagede.OfficeLine.Interop90.UserPropertyCollection
                    ' class itself; any other implementation of the OLSysIInterop90 interface
                    ' throws InvalidCastException. The inner record stores the unwrapped
                    ' collection returned by GetRealObject, not the wrapper that was passed in.
                    _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' An indexed property keyed by name. The getter hands name to the inner record untouched,
        ''' while the setter runs it through COMInteropHelper.HandleString first.
        ''' </summary>
        Public Property UserDefinedProperty(ByVal name As String) As Object Implements seltaZo.EDI_BE120.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal Value As Object)
                ' HandleString runs before the value is stored, so whatever it does with the name
                ' takes effect before the inner indexer sees it. Because name is ByVal, anything
                ' HandleString changes applies only to this call's copy, never to the caller's
                ' string.
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Exposes a list of EDI_BE120 records to COM. Add unwraps each element and Item rewraps it, so
    ''' the inner list only ever holds inner records. VBCollectionBase receives that list through
    ''' the GetReal overrides below.
    ''' </summary>
    <Guid("9e98f440-e8b7-483e-813b-5db1a0eae8a7"),
     ComDefaultInterface(GetType(seltaZo._EDI_BE120col)),
     ProgId("seltaZo.EDI_BE120col"),
     ClassInterface(ClassInterfaceType.None)>
    Public Class EDI_BE120col : Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_BE120, belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120)

        Implements seltaZo.EDI_BE120col

        ''' <summary>
        ''' The inner list behind this wrapper. Only a constructor sets it, and the base class
        ''' reaches it only through GetRealList and GetRealEnumerator.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120col

        ''' <summary>
        ''' Wraps an existing inner list, for example one owned by a parent record. No Nothing check
        ''' is made, so a Nothing argument surfaces as NullReferenceException in the first member
        ''' that uses the list.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120col)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Parameterless so COM clients can create the list by ProgId; the wrapper then owns a
        ''' newly constructed inner list.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120col
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120col
            Return _realObject
        End Function

        ''' <summary>
        ''' IVx must be an instance of this file's EDI_BE120 class, because only that class can hand
        ''' back its inner record. Any other implementation of seltaZo.EDI_BE120 throws
        ''' InvalidCastException in the cast, and Nothing throws NullReferenceException at
        ''' GetRealObject. ByRef is required to match the interface signature, and IVx is never
        ''' reassigned, so the caller's reference is left as it was.
        ''' </summary>
        Public Sub Add(ByRef IVx As seltaZo.EDI_BE120) Implements seltaZo.EDI_BE120col.Add
            Call _realObject.Add(CType(IVx, EDI_BE120).GetRealObject)
        End Sub

        ''' <summary>
        ''' The index is passed to RemoveAt without any offset, so COM callers use the same
        ''' positions that Item reads. An index out of range fails in the inner list, not here.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer) Implements seltaZo.EDI_BE120col.Remove
            Call _realObject.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' Declared as a function to match the seltaZo interface member. It reads the inner list's
        ''' count on every call, so it reflects Adds, Removes and Clears made through this wrapper
        ''' or directly on the inner list.
        ''' </summary>
        Public Function Count() As Integer Implements seltaZo.EDI_BE120col.Count
            Return _realObject.Count
        End Function

        ''' <summary>
        ''' Empties the inner list through its own Clear; the base class sees the change at once
        ''' because it works on the same list.
        ''' </summary>
        Public Sub Clear() Implements seltaZo.EDI_BE120col.Clear
            Call _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Gives the base class the list held in _realObject, so base-class operations and this
        ''' wrapper's own members act on one list and cannot drift apart.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120)
            Get
                Return _realObject
            End Get
        End Property

        ''' <summary>
        ''' Supplies the inner list's enumerator, which walks the inner records and not EDI_BE120
        ''' wrappers.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Builds a new wrapper around the element at Index on every read, so reading one position
        ''' twice gives two different wrapper objects that compare unequal by reference. The index
        ''' reaches the inner list unchanged, with the same positions Remove uses.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As seltaZo.EDI_BE120 Implements seltaZo.EDI_BE120col.Item
            Get
                Return New EDI_BE120(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE120
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        ''' <summary>
        ''' A numbered dispatch entry required by the seltaZo interface. The Select has only a Case
        ''' Else, so every function code raises error 5 and no code returns normally.
        ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements seltaZo.EDI_BE120col.vntUniversal

            ' Sets a defined result of Nothing before the Select, so any Case added later that
            ' does not assign a value still returns Nothing.
            vntUniversal = Nothing

            Select Case vlngFunction

                Case Else
                    ' In VB.NET, Err.Raise throws, so control never reaches End Function. For
                    ' vlngFunction = 7, Str gives " 7", with the leading space Str reserves for
                    ' the sign of non-negative numbers; LTrim removes that space and the message
                    ' ends in "Funktion 7!". For -7, Str gives "-7" and LTrim leaves it as it is.
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")


            End Select

        End Function

        Public Function NewEnum() As Object Implements seltaZo.EDI_BE120col.NewEnum
            Return Nothing
        End Function

    End Class

#End Region

#Region " abaEDI_BE200 "

    ''' <summary>
    ''' Wraps one inner EDI_BE200 record on the same pattern as EDI_BE120. Its Guid and ProgId
    ''' differ from every other class in this file, and must stay distinct, because COM registration
    ''' keys each class by them.
    ''' </summary>
    <Guid("9eaadda2-d8c7-4a1e-bb20-f1a86dc0009c"),
     ComDefaultInterface(GetType(seltaZo._EDI_BE200)),
     ProgId("seltaZo.EDI_BE200"),
     ClassInterface(ClassInterfaceType.None)>
    Public Class EDI_BE200 : Implements seltaZo.EDI_BE200

        ''' <summary>
        ''' Set only by a constructor and never reassigned. Every property below reads and writes
        ''' through this field.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200

        ''' <summary>
        ''' Wraps an inner record supplied by .NET code, which is how EDI_BE200col.Item produces its
        ''' elements. Nothing is not rejected, so a Nothing argument fails on the first member
        ''' access.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' The public parameterless constructor that COM activation by ProgId requires; it starts
        ''' the wrapper with a newly constructed inner record.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200
        End Sub

        ''' <summary>
        ''' Lets EDI_BE200col.Add reach the inner record behind a wrapper a COM client passes in.
        ''' </summary>
        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200
            Return _realObject
        End Function

        ''' <summary>
        ''' Entirely the inner record's Clear; no wrapper state needs resetting because _realObject
        ''' is the only field.
        ''' </summary>
        Public Sub Clear() Implements seltaZo.EDI_BE200.Clear
            Call _realObject.Clear()
        End Sub

        ''' <summary>
        ''' A .NET Short is 16 bits wide, so COM clients see a 16-bit integer and can pass only
        ''' values from -32768 to 32767 through this property and the other Short properties here.
        ''' </summary>
        Public Property POS_NR() As Short Implements seltaZo.EDI_BE200.POS_NR
            Get
                Return _realObject.POS_NR
            End Get
            Set(ByVal Value As Short)
                _realObject.POS_NR = Value
            End Set
        End Property

        ''' <summary>
        ''' Strings in this record, like those in EDI_BE120, are forwarded without trimming, padding
        ''' or length checks.
        ''' </summary>
        Public Property U_POS_ANZEIGER() As String Implements seltaZo.EDI_BE200.U_POS_ANZEIGER
            Get
                Return _realObject.U_POS_ANZEIGER
            End Get
            Set(ByVal Value As String)
                _realObject.U_POS_ANZEIGER = Value
            End Set
        End Property

        Public Property U_POS_NR() As Short Implements seltaZo.EDI_BE200.U_POS_NR
            Get
                Return _realObject.U_POS_NR
            End Get
            Set(ByVal Value As Short)
                _realObject.U_POS_NR = Value
            End Set
        End Property

        Public Property U_POS_ZUORDNUNG() As String Implements seltaZo.EDI_BE200.U_POS_ZUORDNUNG
            Get
                Return _realObject.U_POS_ZUORDNUNG
            End Get
            Set(ByVal Value As String)
                _realObject.U_POS_ZUORDNUNG = Value
            End Set
        End Property

        Public Property EAN_NR() As String Implements seltaZo.EDI_BE200.EAN_NR
            Get
                Return _realObject.EAN_NR
            End Get
            Set(ByVal Value As String)
                _realObject.EAN_NR = Value
            End Set
        End Property

        Public Property UPC_NR() As String Implements seltaZo.EDI_BE200.UPC_NR
            Get
                Return _realObject.UPC_NR
            End Get
            Set(ByVal Value As String)
                _realObject.UPC_NR = Value
            End Set
        End Property

        Public Property BY_ARTIKEL_NR() As String Implements seltaZo.EDI_BE200.BY_ARTIKEL_NR
            Get
                Return _realObject.BY_ARTIKEL_NR
            End Get
            Set(ByVal Value As String)
                _realObject.BY_ARTIKEL_NR = Value
            End Set
        End Property

        Public Property SU_ARTIKEL_NR() As String Implements seltaZo.EDI_BE200.SU_ARTIKEL_NR
            Get
                Return _realObject.SU_ARTIKEL_NR
            End Get
            Set(ByVal Value As String)
                _realObject.SU_ARTIKEL_NR = Value
            End Set
        End Property

        Public Property ISBN_NR() As String Implements seltaZo.EDI_BE200.ISBN_NR
            Get
                Return _realObject.ISBN_NR
            End Get
            Set(ByVal Value As String)
                _realObject.ISBN_NR = Value
            End Set
        End Property

        Public Property ARTIKEL_BEZ_1() As String Implements seltaZo.EDI_BE200.ARTIKEL_BEZ_1
            Get
                Return _realObject.ARTIKEL_BEZ_1
            End Get
            Set(ByVal Value As String)
                _realObject.ARTIKEL_BEZ_1 = Value
            End Set
        End Property

        Public Property ARTIKEL_BEZ_2() As String Implements seltaZo.EDI_BE200.ARTIKEL_BEZ_2
            Get
                Return _realObject.ARTIKEL_BEZ_2
            End Get
            Set(ByVal Value As String)
                _realObject.ARTIKEL_BEZ_2 = Value
            End Set
        End Property

        ''' <summary>
        ''' Doubles pass through unchanged, with no rounding, so quantities and amounts keep
        ''' whatever fractional part the caller supplies.
        ''' </summary>
        Public Property MENGE_BESTELL() As Double Implements seltaZo.EDI_BE200.MENGE_BESTELL
            Get
                Return _realObject.MENGE_BESTELL
            End Get
            Set(ByVal Value As Double)
                _realObject.MENGE_BESTELL = Value
            End Set
        End Property

        Public Property MENGE_GRATIS() As Double Implements seltaZo.EDI_BE200.MENGE_GRATIS
            Get
                Return _realObject.MENGE_GRATIS
            End Get
            Set(ByVal Value As Double)
                _realObject.MENGE_GRATIS = Value
            End Set
        End Property

        Public Property MENGEN_EINHEIT() As String Implements seltaZo.EDI_BE200.MENGEN_EINHEIT
            Get
                Return _realObject.MENGEN_EINHEIT
            End Get
            Set(ByVal Value As String)
                _realObject.MENGEN_EINHEIT = Value
            End Set
        End Property

        ''' <summary>
        ''' Another Short, limited to -32768 to 32767 at the COM boundary; any meaning of particular
        ''' values is defined outside this wrapper.
        ''' </summary>
        Public Property MENGEN_ART() As Short Implements seltaZo.EDI_BE200.MENGEN_ART
            Get
                Return _realObject.MENGEN_ART
            End Get
            Set(ByVal Value As Short)
                _realObject.MENGEN_ART = Value
            End Set
        End Property

        Public Property LAGERFAEHIGKEIT() As String Implements seltaZo.EDI_BE200.LAGERFAEHIGKEIT
            Get
                Return _realObject.LAGERFAEHIGKEIT
            End Get
            Set(ByVal Value As String)
                _realObject.LAGERFAEHIGKEIT = Value
            End Set
        End Property

        Public Property ART_BEZ_TYP() As String Implements seltaZo.EDI_BE200.ART_BEZ_TYP
            Get
                Return _realObject.ART_BEZ_TYP
            End Get
            Set(ByVal Value As String)
                _realObject.ART_BEZ_TYP = Value
            End Set
        End Property

        Public Property ART_EIGENSCH() As String Implements seltaZo.EDI_BE200.ART_EIGENSCH
            Get
                Return _realObject.ART_EIGENSCH
            End Get
            Set(ByVal Value As String)
                _realObject.ART_EIGENSCH = Value
            End Set
        End Property

        Public Property MENGE_QUALIF() As String Implements seltaZo.EDI_BE200.MENGE_QUALIF
            Get
                Return _realObject.MENGE_QUALIF
            End Get
            Set(ByVal Value As String)
                _realObject.MENGE_QUALIF = Value
            End Set
        End Property

        Public Property HANDLUNGSAUF() As String Implements seltaZo.EDI_BE200.HANDLUNGSAUF
            Get
                Return _realObject.HANDLUNGSAUF
            End Get
            Set(ByVal Value As String)
                _realObject.HANDLUNGSAUF = Value
            End Set
        End Property

        Public Property POS_NR_AUFTRAG() As Short Implements seltaZo.EDI_BE200.POS_NR_AUFTRAG
            Get
                Return _realObject.POS_NR_AUFTRAG
            End Get
            Set(ByVal Value As Short)
                _realObject.POS_NR_AUFTRAG = Value
            End Set
        End Property

        Public Property EINHEIT_TYP() As String Implements seltaZo.EDI_BE200.EINHEIT_TYP
            Get
                Return _realObject.EINHEIT_TYP
            End Get
            Set(ByVal Value As String)
                _realObject.EINHEIT_TYP = Value
            End Set
        End Property

        Public Property STRUKTUR() As String Implements seltaZo.EDI_BE200.STRUKTUR
            Get
                Return _realObject.STRUKTUR
            End Get
            Set(ByVal Value As String)
                _realObject.STRUKTUR = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored independently of MENGE_BESTELL and MENGE_GRATIS; nothing here keeps the
        ''' quantities consistent with one another.
        ''' </summary>
        Public Property MENGE_GELIEF() As Double Implements seltaZo.EDI_BE200.MENGE_GELIEF
            Get
                Return _realObject.MENGE_GELIEF
            End Get
            Set(ByVal Value As Double)
                _realObject.MENGE_GELIEF = Value
            End Set
        End Property

        Public Property LERRGUT() As String Implements seltaZo.EDI_BE200.LERRGUT
            Get
                Return _realObject.LERRGUT
            End Get
            Set(ByVal Value As String)
                _realObject.LERRGUT = Value
            End Set
        End Property

        ''' <summary>
        ''' The position amounts here are four separate pass-through Doubles; none is computed from
        ''' the others in this wrapper.
        ''' </summary>
        Public Property POS_NETTO_BETR() As Double Implements seltaZo.EDI_BE200.POS_NETTO_BETR
            Get
                Return _realObject.POS_NETTO_BETR
            End Get
            Set(ByVal Value As Double)
                _realObject.POS_NETTO_BETR = Value
            End Set
        End Property

        Public Property POS_BRUTTO_BETR() As Double Implements seltaZo.EDI_BE200.POS_BRUTTO_BETR
            Get
                Return _realObject.POS_BRUTTO_BETR
            End Get
            Set(ByVal Value As Double)
                _realObject.POS_BRUTTO_BETR = Value
            End Set
        End Property

        Public Property POS_ZU_AB_GES() As Double Implements seltaZo.EDI_BE200.POS_ZU_AB_GES
            Get
                Return _realObject.POS_ZU_AB_GES
            End Get
            Set(ByVal Value As Double)
                _realObject.POS_ZU_AB_GES = Value
            End Set
        End Property

        Public Property POS_STEUER_BETR() As Double Implements seltaZo.EDI_BE200.POS_STEUER_BETR
            Get
                Return _realObject.POS_STEUER_BETR
            End Get
            Set(ByVal Value As Double)
                _realObject.POS_STEUER_BETR = Value
            End Set
        End Property

        Public Property PFANDARTIKEL() As String Implements seltaZo.EDI_BE200.PFANDARTIKEL
            Get
                Return _realObject.PFANDARTIKEL
            End Get
            Set(ByVal Value As String)
                _realObject.PFANDARTIKEL = Value
            End Set
        End Property

        Public Property KHKArtikelnummer() As String Implements seltaZo.EDI_BE200.KHKArtikelnummer
            Get
                Return _realObject.KHKArtikelnummer
            End Get
            Set(ByVal Value As String)
                _realObject.KHKArtikelnummer = Value
            End Set
        End Property

        ''' <summary>
        ''' A 32-bit .NET Integer, seen by COM clients as a long, as in EDI_BE120.
        ''' </summary>
        Public Property Fehlernummer() As Integer Implements seltaZo.EDI_BE200.Fehlernummer
            Get
                Return _realObject.Fehlernummer
            End Get
            Set(ByVal Value As Integer)
                _realObject.Fehlernummer = Value
            End Set
        End Property

        Public Property FehlerText() As String Implements seltaZo.EDI_BE200.FehlerText
            Get
                Return _realObject.FehlerText
            End Get
            Set(ByVal Value As String)
                _realObject.FehlerText = Value
            End Set
        End Property

        ''' <summary>
        ''' The same translation as in EDI_BE120: each read makes a new Interop90 wrapper, or
        ''' returns Nothing when the inner record has no collection.
        ''' </summary>
        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements seltaZo.EDI_BE200.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                End If
                Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
            End Get
            Set(ByVal Value As OLSysIInterop90.UserPropertyCollection)
                If Value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' Only the concrete Sagede.OfficeLine.Interop90.UserPropertyCollection class
                    ' survives this cast; other implementations of the interface throw
                    ' InvalidCastException, and the inner record keeps the unwrapped collection.
                    _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property


        ''' <summary>
        ''' The getter passes name through unchanged, while the setter first hands its local copy of
        ''' name to COMInteropHelper.HandleString.
        ''' </summary>
        Public Property UserDefinedProperty(ByVal name As String) As Object Implements seltaZo.EDI_BE200.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal Value As Object)
                ' Runs before the assignment, so the inner indexer receives name only after
                ' HandleString has processed it.
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A COM list of EDI_BE200 records that keeps only inner records in its inner list, unwrapping
    ''' them on Add and wrapping them on Item.
    ''' </summary>
    <Guid("878a150a-ca28-47b6-8789-3c7d3574cd0f"),
    ComDefaultInterface(GetType(seltaZo._EDI_BE200col)),
    ProgId("seltaZo.EDI_BE200col"),
    ClassInterface(ClassInterfaceType.None)>
    Public Class EDI_BE200col : Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_BE200, belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200)

        Implements seltaZo.EDI_BE200col

        ''' <summary>
        ''' The inner list, assigned once by a constructor and reached by the base class only
        ''' through the GetReal overrides.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200col

        ''' <summary>
        ''' Wraps an existing inner list without a Nothing check; a Nothing argument fails later, at
        ''' the first use.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200col)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Parameterless for COM creation by ProgId, backed by a newly constructed inner list.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200col
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200col
            Return _realObject
        End Function

        ''' <summary>
        ''' Accepts only this file's EDI_BE200 wrapper. Other implementations of the interface fail
        ''' the cast with InvalidCastException, and Nothing fails at GetRealObject with
        ''' NullReferenceException. ByRef matches the interface, and the argument is not reassigned.
        ''' </summary>
        Public Sub Add(ByRef IVx As seltaZo.EDI_BE200) Implements seltaZo.EDI_BE200col.Add
            Call _realObject.Add(CType(IVx, EDI_BE200).GetRealObject)
        End Sub

        ''' <summary>
        ''' The index goes to RemoveAt unchanged, so it addresses the same positions Item reads;
        ''' range errors come from the inner list.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer) Implements seltaZo.EDI_BE200col.Remove
            Call _realObject.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' Read live from the inner list on each call, never cached.
        ''' </summary>
        Public Function Count() As Integer Implements seltaZo.EDI_BE200col.Count
            Return _realObject.Count
        End Function

        ''' <summary>
        ''' Clears the inner list itself, which the base class also works on, so both see it empty
        ''' afterwards.
        ''' </summary>
        Public Sub Clear() Implements seltaZo.EDI_BE200col.Clear
            Call _realObject.Clear()
        End Sub

        ''' <summary>
        ''' The same list object this wrapper uses, so base-class and wrapper operations stay in
        ''' step.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200)
            Get
                Return _realObject
            End Get
        End Property

        ''' <summary>
        ''' Enumerates the inner EDI_BE200 records, not wrappers.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' A new EDI_BE200 wrapper is created per read, so repeated reads of one index are not the
        ''' same object by reference.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As seltaZo.EDI_BE200 Implements seltaZo.EDI_BE200col.Item
            Get
                Return New EDI_BE200(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE200
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        ''' <summary>
        ''' Every function code reaches Case Else and raises error 5. For example, vlngFunction = 12
        ''' produces a message ending in "Funktion 12!" after LTrim removes the leading space that
        ''' Str adds.
        ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements seltaZo.EDI_BE200col.vntUniversal

            ' Gives the function a defined Nothing result before the Select, for any case that
            ' might not assign one.
            vntUniversal = Nothing

            Select Case vlngFunction

                Case Else
                    ' Err.Raise throws here, so vntUniversal never returns normally for any input.
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")


            End Select

        End Function

        Public Function NewEnum() As Object Implements seltaZo.EDI_BE200col.NewEnum
            Return Nothing
        End Function

    End Class

#End Region

#Region " abaEDI_BE205 "

    ''' <summary>
    ''' Wraps one inner EDI_BE205 record on the same pass-through pattern as the other two record
    ''' classes, with its own distinct Guid and ProgId for COM registration.
    ''' </summary>
    <Guid("56b82405-4b81-4045-bffb-f9baa78a4c15"),
     ComDefaultInterface(GetType(seltaZo._EDI_BE205)),
     ProgId("seltaZo.EDI_BE205"),
     ClassInterface(ClassInterfaceType.None)>
    Public Class EDI_BE205 : Implements seltaZo.EDI_BE205

        ''' <summary>
        ''' The only state of this wrapper, assigned once by a constructor.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205

        ''' <summary>
        ''' Used by EDI_BE205col.Item to wrap each element it returns; a Nothing argument is not
        ''' rejected and fails on first use.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Public and parameterless so COM can create the wrapper by ProgId; it starts with a newly
        ''' constructed inner record.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205
        End Sub

        ''' <summary>
        ''' The route EDI_BE205col.Add takes from a wrapper back to the inner record it stores.
        ''' </summary>
        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205
            Return _realObject
        End Function

        ''' <summary>
        ''' Delegates entirely to the inner record's Clear.
        ''' </summary>
        Public Sub Clear() Implements seltaZo.EDI_BE205.Clear
            Call _realObject.Clear()
        End Sub

        ''' <summary>
        ''' A 16-bit Short at the COM boundary, so values outside -32768 to 32767 cannot be passed.
        ''' </summary>
        Public Property POS_NR() As Short Implements seltaZo.EDI_BE205.POS_NR
            Get
                Return _realObject.POS_NR
            End Get
            Set(ByVal Value As Short)
                _realObject.POS_NR = Value
            End Set
        End Property

        Public Property DAT_QUALIFIER() As String Implements seltaZo.EDI_BE205.DAT_QUALIFIER
            Get
                Return _realObject.DAT_QUALIFIER
            End Get
            Set(ByVal Value As String)
                _realObject.DAT_QUALIFIER = Value
            End Set
        End Property

        ''' <summary>
        ''' DATUM and ZEIT are plain strings here. Nothing parses, formats or checks them, so their
        ''' layout is whatever the caller and the inner record agree on.
        ''' </summary>
        Public Property DATUM() As String Implements seltaZo.EDI_BE205.DATUM
            Get
                Return _realObject.DATUM
            End Get
            Set(ByVal Value As String)
                _realObject.DATUM = Value
            End Set
        End Property

        Public Property ZEIT() As String Implements seltaZo.EDI_BE205.ZEIT
            Get
                Return _realObject.ZEIT
            End Get
            Set(ByVal Value As String)
                _realObject.ZEIT = Value
            End Set
        End Property

        Public Property REF_CODE() As String Implements seltaZo.EDI_BE205.REF_CODE
            Get
                Return _realObject.REF_CODE
            End Get
            Set(ByVal Value As String)
                _realObject.REF_CODE = Value
            End Set
        End Property

        Public Property REF_NUMMER() As String Implements seltaZo.EDI_BE205.REF_NUMMER
            Get
                Return _realObject.REF_NUMMER
            End Get
            Set(ByVal Value As String)
                _realObject.REF_NUMMER = Value
            End Set
        End Property

        Public Property BESCHREIBUNG() As String Implements seltaZo.EDI_BE205.BESCHREIBUNG
            Get
                Return _realObject.BESCHREIBUNG
            End Get
            Set(ByVal Value As String)
                _realObject.BESCHREIBUNG = Value
            End Set
        End Property

        ''' <summary>
        ''' Forwarded without any check against DATUM or ZEIT; keeping these fields consistent is
        ''' left to the code that fills them.
        ''' </summary>
        Public Property DAT_TYP_FORMAT() As String Implements seltaZo.EDI_BE205.DAT_TYP_FORMAT
            Get
                Return _realObject.DAT_TYP_FORMAT
            End Get
            Set(ByVal Value As String)
                _realObject.DAT_TYP_FORMAT = Value
            End Set
        End Property

        Public Property ZEITRAUM_TAG() As String Implements seltaZo.EDI_BE205.ZEITRAUM_TAG
            Get
                Return _realObject.ZEITRAUM_TAG
            End Get
            Set(ByVal Value As String)
                _realObject.ZEITRAUM_TAG = Value
            End Set
        End Property

        Public Property ZEITRAUM_STD() As String Implements seltaZo.EDI_BE205.ZEITRAUM_STD
            Get
                Return _realObject.ZEITRAUM_STD
            End Get
            Set(ByVal Value As String)
                _realObject.ZEITRAUM_STD = Value
            End Set
        End Property

        ''' <summary>
        ''' Like the other date parts in this record, a free string with no conversion or range
        ''' check in the wrapper.
        ''' </summary>
        Public Property DATUM_KW_KW() As String Implements seltaZo.EDI_BE205.DATUM_KW_KW
            Get
                Return _realObject.DATUM_KW_KW
            End Get
            Set(ByVal Value As String)
                _realObject.DATUM_KW_KW = Value
            End Set
        End Property

        Public Property DATUM_KW() As String Implements seltaZo.EDI_BE205.DATUM_KW
            Get
                Return _realObject.DATUM_KW
            End Get
            Set(ByVal Value As String)
                _realObject.DATUM_KW = Value
            End Set
        End Property

        Public Property DATUM_MO() As String Implements seltaZo.EDI_BE205.DATUM_MO
            Get
                Return _realObject.DATUM_MO
            End Get
            Set(ByVal Value As String)
                _realObject.DATUM_MO = Value
            End Set
        End Property

        ''' <summary>
        ''' A 32-bit Integer, exchanged with COM as a long.
        ''' </summary>
        Public Property Fehlernummer() As Integer Implements seltaZo.EDI_BE205.Fehlernummer
            Get
                Return _realObject.Fehlernummer
            End Get
            Set(ByVal Value As Integer)
                _realObject.Fehlernummer = Value
            End Set
        End Property

        Public Property FehlerText() As String Implements seltaZo.EDI_BE205.FehlerText
            Get
                Return _realObject.FehlerText
            End Get
            Set(ByVal Value As String)
                _realObject.FehlerText = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing when the inner record has no collection; otherwise each read creates a
        ''' new Interop90 wrapper around it.
        ''' </summary>
        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements seltaZo.EDI_BE205.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                End If
                Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
            End Get
            Set(ByVal Value As OLSysIInterop90.UserPropertyCollection)
                If Value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' The cast succeeds only for the concrete
                    ' Sagede.OfficeLine.Interop90.UserPropertyCollection class. Its unwrapped
                    ' inner collection is what gets stored.
                    _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property


        ''' <summary>
        ''' Only the setter passes name through COMInteropHelper.HandleString, and it does so before
        ''' the value reaches the inner indexer.
        ''' </summary>
        Public Property UserDefinedProperty(ByVal name As String) As Object Implements seltaZo.EDI_BE205.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal Value As Object)
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = Value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A COM list of EDI_BE205 records that unwraps elements on Add and wraps them on Item, giving
    ''' VBCollectionBase the raw inner list.
    ''' </summary>
    <Guid("6f03d549-e40a-4753-86f8-6800c794d2c0"),
    ComDefaultInterface(GetType(seltaZo._EDI_BE205col)),
    ProgId("seltaZo.EDI_BE205col"),
    ClassInterface(ClassInterfaceType.None)>
    Public Class EDI_BE205col : Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_BE205, belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205)

        Implements seltaZo.EDI_BE205col

        ''' <summary>
        ''' Set once by a constructor; the base class reaches it through GetRealList and
        ''' GetRealEnumerator.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205col

        ''' <summary>
        ''' Wraps an existing inner list and stores it as given, without a Nothing check.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205col)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Parameterless for COM creation by ProgId, with a newly constructed inner list.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205col
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205col
            Return _realObject
        End Function

        ''' <summary>
        ''' Requires this file's EDI_BE205 wrapper: a foreign implementation throws
        ''' InvalidCastException, and Nothing throws NullReferenceException.
        ''' </summary>
        Public Sub Add(ByRef IVx As seltaZo.EDI_BE205) Implements seltaZo.EDI_BE205col.Add
            Call _realObject.Add(CType(IVx, EDI_BE205).GetRealObject)
        End Sub

        ''' <summary>
        ''' Passes the index to RemoveAt without adjustment, matching the positions Item uses.
        ''' </summary>
        Public Sub Remove(ByVal index As Integer) Implements seltaZo.EDI_BE205col.Remove
            Call _realObject.RemoveAt(index)
        End Sub

        ''' <summary>
        ''' Read from the inner list on every call.
        ''' </summary>
        Public Function Count() As Integer Implements seltaZo.EDI_BE205col.Count
            Return _realObject.Count
        End Function

        Public Sub Clear() Implements seltaZo.EDI_BE205col.Clear
            Call _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Returns the list the wrapper itself uses, so the base class and this class always act on
        ''' the same elements.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205)
            Get
                Return _realObject
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Creates a new EDI_BE205 wrapper on each read, and hands the index to the inner list
        ''' unchanged.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As seltaZo.EDI_BE205 Implements seltaZo.EDI_BE205col.Item
            Get
                Return New EDI_BE205(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.BE.EDI_BE205
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        ''' <summary>
        ''' No function code is supported, so every call raises error 5 with source "abaEDIFACT
        ''' (vntUniversal)". For example, 0 gives a message ending in "Funktion 0!".
        ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements seltaZo.EDI_BE205col.vntUniversal

            vntUniversal = Nothing

            Select Case vlngFunction

                Case Else
                    ' Err.Raise throws, so the Nothing assigned above is never returned to a
                    ' caller.
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")


            End Select

        End Function

        Public Function NewEnum() As Object Implements seltaZo.EDI_BE205col.NewEnum
            Return Nothing
        End Function

    End Class

#End Region

End Namespace
