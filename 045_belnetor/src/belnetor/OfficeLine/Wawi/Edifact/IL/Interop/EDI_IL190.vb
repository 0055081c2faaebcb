' Exposes the EDI_IL190 record type and its list type to COM clients through thin wrappers. Each
' wrapper holds one reference to a .NET object and forwards every call to it, keeping no data of
' its own. EDI_IL190 maps each property straight onto the same-named member of the wrapped record.
' EDI_IL190col maps list operations onto the wrapped list and builds a fresh item wrapper on each
' indexed read. A COM caller can create either wrapper empty or get one from .NET code that wraps
' an existing object, and GetRealObject hands that same object back, so edits made through COM are
' visible on the .NET side.
Imports Sagede.Core.Tools
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop
    
    ''' <summary>
    ''' ClassInterfaceType.None stops a class interface from being generated, so COM clients reach
    ''' this object only through the selreLio interfaces it implements, with _EDI_IL190 as the
    ''' default. The ProgId and Guid are its registration identity, and clients already bound to
    ''' them stop resolving if either changes.
    ''' </summary>
    <ProgId("selreLio.EDI_IL190")>
    <Guid("a56293ee-3db5-4f9e-b99a-a055966e4aaa")>
    <ClassInterface(ClassInterfaceType.None)>
    <ComDefaultInterface(GetType(selreLio._EDI_IL190))>
    Public Class EDI_IL190
        Implements selreLio.EDI_IL190
        ''' <summary>
        ''' The wrapped record that every member reads or writes; if it is Nothing, each call fails
        ''' with a NullReferenceException.
        ''' </summary>
        Private _realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL190
        ''' <summary>
        ''' Wraps an existing record without creating a new one, so this wrapper and the .NET caller
        ''' share one object and a change through either is seen by both.
        ''' </summary>
        Public Sub New(realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL190)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' The public parameterless constructor is the one COM activation can call; it starts a new
        ''' record that nothing else references yet.
        ''' </summary>
        Public Sub New()
            _realObject = New OfficeLine.Wawi.Edifact.IL.EDI_IL190
        End Sub

        ''' <summary>
        ''' Returns the wrapped instance itself, not a copy; the list wrapper's Add relies on this
        ''' to store the record rather than the wrapper.
        ''' </summary>
        Public Function GetRealObject() As OfficeLine.Wawi.Edifact.IL.EDI_IL190
            Return _realObject
        End Function

        ''' <summary>
        ''' Delegates entirely to the record's own clear, so which fields are reset is decided there
        ''' and not in this wrapper.
        ''' </summary>
        Public Sub Clear() Implements selreLio.EDI_IL190.Clear
            _realObject.clear()
        End Sub

        ''' <summary>
        ''' Short on both sides, so a COM caller is limited to -32768 through 32767, and the value
        ''' passes through without conversion.
        ''' </summary>
        Public Property IL_Belegezaehler As Short Implements selreLio.EDI_IL190.IL_Belegezaehler
            Get
                Return _realObject.IL_Belegezaehler
            End Get
            Set
                _realObject.IL_Belegezaehler = Value
            End Set
        End Property

        Public Property IL_VERSION As String Implements selreLio.EDI_IL190.IL_VERSION
            Get
                Return _realObject.IL_VERSION
            End Get
            Set
                _realObject.IL_VERSION = Value
            End Set
        End Property

        Public Property IL_HierarchieID As String Implements selreLio.EDI_IL190.IL_HierarchieID
            Get
                Return _realObject.IL_HierarchieID
            End Get
            Set
                _realObject.IL_HierarchieID = Value
            End Set
        End Property

        Public Property IL_HierarchieStammID As String Implements selreLio.EDI_IL190.IL_HierarchieStammID
            Get
                Return _realObject.IL_HierarchieStammID
            End Get
            Set
                _realObject.IL_HierarchieStammID = Value
            End Set
        End Property

        ''' <summary>
        ''' Counts and quantities in this record are carried as strings and passed through
        ''' unchanged, so the wrapper does no numeric check or formatting; a value such as "12"
        ''' stays text.
        ''' </summary>
        Public Property IL_AnzahlPackstuecke As String Implements selreLio.EDI_IL190.IL_AnzahlPackstuecke
            Get
                Return _realObject.IL_AnzahlPackstuecke
            End Get
            Set
                _realObject.IL_AnzahlPackstuecke = Value
            End Set
        End Property

        Public Property IL_VerpackungsartBezeichnung As String Implements selreLio.EDI_IL190.IL_VerpackungsartBezeichnung
            Get
                Return _realObject.IL_VerpackungsartBezeichnung
            End Get
            Set
                _realObject.IL_VerpackungsartBezeichnung = Value
            End Set
        End Property

        Public Property IL_Mengebestellt As String Implements selreLio.EDI_IL190.IL_Mengebestellt
            Get
                Return _realObject.IL_Mengebestellt
            End Get
            Set
                _realObject.IL_Mengebestellt = Value
            End Set
        End Property

        Public Property IL_MengeproVerpackung As String Implements selreLio.EDI_IL190.IL_MengeproVerpackung
            Get
                Return _realObject.IL_MengeproVerpackung
            End Get
            Set
                _realObject.IL_MengeproVerpackung = Value
            End Set
        End Property

        Public Property IL_AnzahlVerbraucherHandelseinheit As String Implements selreLio.EDI_IL190.IL_AnzahlVerbraucherHandelseinheit
            Get
                Return _realObject.IL_AnzahlVerbraucherHandelseinheit
            End Get
            Set
                _realObject.IL_AnzahlVerbraucherHandelseinheit = Value
            End Set
        End Property

        Public Property IL_Mengeneinheit As String Implements selreLio.EDI_IL190.IL_Mengeneinheit
            Get
                Return _realObject.IL_Mengeneinheit
            End Get
            Set
                _realObject.IL_Mengeneinheit = Value
            End Set
        End Property

        Public Property IL_Mengenart As Short Implements selreLio.EDI_IL190.IL_Mengenart
            Get
                Return _realObject.IL_Mengenart
            End Get
            Set
                _realObject.IL_Mengenart = Value
            End Set
        End Property

        Public Property IL_Seriennummer As String Implements selreLio.EDI_IL190.IL_Seriennummer
            Get
                Return _realObject.IL_Seriennummer
            End Get
            Set
                _realObject.IL_Seriennummer = Value
            End Set
        End Property

        Public Property IL_SSCCCode As String Implements selreLio.EDI_IL190.IL_SSCCCode
            Get
                Return _realObject.IL_SSCCCode
            End Get
            Set
                _realObject.IL_SSCCCode = Value
            End Set
        End Property

        Public Property IL_Fehlernummer As Integer Implements selreLio.EDI_IL190.IL_Fehlernummer
            Get
                Return _realObject.IL_Fehlernummer
            End Get
            Set
                _realObject.IL_Fehlernummer = Value
            End Set
        End Property

        Public Property IL_Fehlertext As String Implements selreLio.EDI_IL190.IL_Fehlertext
            Get
                Return _realObject.IL_Fehlertext
            End Get
            Set
                _realObject.IL_Fehlertext = Value
            End Set
        End Property

        ''' <summary>
        ''' Each read builds a new collection wrapper around the record's current property
        ''' collection, so two reads give different wrapper objects over the same data, while a
        ''' missing collection comes back as Nothing.
        ''' </summary>
        Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL190.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
                End If
            End Get
            Set
                If Value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' Unwraps to the underlying collection before storing it; any value that is
                    ' not the interop UserPropertyCollection wrapper class fails this cast with an
                    ' InvalidCastException.
                    _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' The getter passes name straight through, while the setter first hands it to
        ''' COMInteropHelper.HandleString, so any effect of that call applies only to writes.
        ''' </summary>
        Public Property UserDefinedProperty(name As String) As Object Implements selreLio.EDI_IL190.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = Value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' List wrapper over the record list; the base class receives the underlying list and its
    ''' enumerator through the overridden properties below.
    ''' </summary>
    <ProgId("selreLio.EDI_IL190col")>
    <Guid("e79c8c33-93e0-4563-b963-2fc7386a57f3")>
    <ClassInterface(ClassInterfaceType.None)>
    <ComDefaultInterface(GetType(selreLio._EDI_IL190col))>
    Public Class EDI_IL190col
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IL190, OfficeLine.Wawi.Edifact.IL.EDI_IL190)
        Implements selreLio.EDI_IL190col
        Private _realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL190col
        Public Sub New(realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL190col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New OfficeLine.Wawi.Edifact.IL.EDI_IL190col
        End Sub

        Public Function GetRealObject() As OfficeLine.Wawi.Edifact.IL.EDI_IL190col
            Return _realObject
        End Function

        ''' <summary>
        ''' IVx is declared ByRef but never reassigned. The cast requires the concrete EDI_IL190
        ''' wrapper, so another object implementing the COM interface throws an
        ''' InvalidCastException, and the unwrapped record, not the wrapper, is what gets stored.
        ''' </summary>
        Public Sub Add(ByRef IVx As selreLio.EDI_IL190) Implements selreLio.EDI_IL190col.Add
            _realObject.Add(CType(IVx, EDI_IL190).GetRealObject)
        End Sub

        ''' <summary>
        ''' The index goes to RemoveAt without adjustment, so callers must use the underlying list's
        ''' own indexing.
        ''' </summary>
        Public Sub Remove(index As Int32) Implements selreLio.EDI_IL190col.Remove
            _realObject.RemoveAt(index)
        End Sub

        Public Function Count() As Int32 Implements selreLio.EDI_IL190col.Count
            Return _realObject.Count
        End Function

        Public Sub Clear() Implements selreLio.EDI_IL190col.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Gives the base class the underlying list itself, so its operations act on the same items
        ''' that Add and Remove change.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of OfficeLine.Wawi.Edifact.IL.EDI_IL190)
            Get
                Return _realObject
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealEnumerator As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Builds a new EDI_IL190 wrapper on every read, so repeated reads of one index return
        ''' different objects that share the same record.
        ''' </summary>
        Public ReadOnly Property Item(Index As Int32) As selreLio.EDI_IL190 Implements selreLio.EDI_IL190col.Item
            Get
                Return New EDI_IL190(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(key As String) As OfficeLine.Wawi.Edifact.IL.EDI_IL190
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        ''' <summary>
        ''' No function codes are handled: every value reaches Case Else and raises VB error 5, and
        ''' rvntParams is not read. For example, Str(7) yields " 7", LTrim strips the leading sign
        ''' space, and the message becomes "Nicht unterstützte Funktion 7!".
        ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selreLio.EDI_IL190col.vntUniversal
            Dim vntResult As Object = Nothing

            Select Case vlngFunction

                Case Else
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " + LTrim(Str(vlngFunction)) + "!")
            End Select

            Return vntResult
        End Function

        Public Function NewEnum() As Object Implements selreLio.EDI_IL190col.NewEnum
            Return Nothing
        End Function
    End Class
End Namespace
