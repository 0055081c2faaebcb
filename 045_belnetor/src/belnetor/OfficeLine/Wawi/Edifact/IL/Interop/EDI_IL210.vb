' Exposes the EDI_IL210 record, which carries a date and a reference code and number, together
' with its list, to COM through forwarding wrappers. Each EDI_IL210 property reads or writes the
' matching record member unchanged. EDI_IL210Col stores unwrapped records and wraps them afresh on
' indexed reads. The only state is the wrapped object reference, shared with .NET code through the
' constructor that takes an object and through GetRealObject.
Imports Sagede.Core.Tools
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop
    
    ''' <summary>
    ''' No class interface is generated, so COM sees only the selreLio interfaces, with _EDI_IL210
    ''' as the default. The ProgId and Guid identify the registration and must not change under
    ''' existing clients.
    ''' </summary>
    <ProgId("selreLio.EDI_IL210")>
    <Guid("d8b2415a-ebdc-471a-8dfc-184674b23853")>
    <ClassInterface(ClassInterfaceType.None)>
    <ComDefaultInterface(GetType(selreLio._EDI_IL210))>
    Public Class EDI_IL210
        Implements selreLio.EDI_IL210
        ''' <summary>
        ''' The wrapped record; a Nothing value here makes every member throw a
        ''' NullReferenceException.
        ''' </summary>
        Private _realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL210
        ''' <summary>
        ''' Shares the passed record, so the wrapper and its .NET owner see the same field values.
        ''' </summary>
        Public Sub New(realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL210)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' COM activation path; creates a new, unshared record.
        ''' </summary>
        Public Sub New()
            _realObject = New OfficeLine.Wawi.Edifact.IL.EDI_IL210
        End Sub

        Public Function GetRealObject() As OfficeLine.Wawi.Edifact.IL.EDI_IL210
            Return _realObject
        End Function

        ''' <summary>
        ''' Field resetting is left to the record's own clear.
        ''' </summary>
        Public Sub Clear() Implements selreLio.EDI_IL210.Clear
            _realObject.clear()
        End Sub

        ''' <summary>
        ''' Short range, -32768 through 32767, applies to COM callers, with no conversion in
        ''' between.
        ''' </summary>
        Public Property IL_Belegezaehler As Short Implements selreLio.EDI_IL210.IL_Belegezaehler
            Get
                Return _realObject.IL_Belegezaehler
            End Get
            Set
                _realObject.IL_Belegezaehler = Value
            End Set
        End Property

        Public Property IL_HierarchieID As String Implements selreLio.EDI_IL210.IL_HierarchieID
            Get
                Return _realObject.IL_HierarchieID
            End Get
            Set
                _realObject.IL_HierarchieID = Value
            End Set
        End Property

        Public Property IL_HierarchieStammID As String Implements selreLio.EDI_IL210.IL_HierarchieStammID
            Get
                Return _realObject.IL_HierarchieStammID
            End Get
            Set
                _realObject.IL_HierarchieStammID = Value
            End Set
        End Property

        Public Property IL_VERSION As String Implements selreLio.EDI_IL210.IL_VERSION
            Get
                Return _realObject.IL_VERSION
            End Get
            Set
                _realObject.IL_VERSION = Value
            End Set
        End Property

        ''' <summary>
        ''' The date is held as a string and passed through as is; the wrapper neither parses nor
        ''' formats it.
        ''' </summary>
        Public Property IL_Datum As String Implements selreLio.EDI_IL210.IL_Datum
            Get
                Return _realObject.IL_Datum
            End Get
            Set
                _realObject.IL_Datum = Value
            End Set
        End Property

        Public Property IL_ReferenzCode As String Implements selreLio.EDI_IL210.IL_ReferenzCode
            Get
                Return _realObject.IL_ReferenzCode
            End Get
            Set
                _realObject.IL_ReferenzCode = Value
            End Set
        End Property

        Public Property IL_Referenznummer As String Implements selreLio.EDI_IL210.IL_Referenznummer
            Get
                Return _realObject.IL_Referenznummer
            End Get
            Set
                _realObject.IL_Referenznummer = Value
            End Set
        End Property

        Public Property IL_Fehlernummer As Integer Implements selreLio.EDI_IL210.IL_Fehlernummer
            Get
                Return _realObject.IL_Fehlernummer
            End Get
            Set
                _realObject.IL_Fehlernummer = Value
            End Set
        End Property

        Public Property IL_Fehlertext As String Implements selreLio.EDI_IL210.IL_Fehlertext
            Get
                Return _realObject.IL_Fehlertext
            End Get
            Set
                _realObject.IL_Fehlertext = Value
            End Set
        End Property

        ''' <summary>
        ''' Each read wraps the record's current collection anew, so returned objects differ between
        ''' reads; Nothing passes through as Nothing.
        ''' </summary>
        Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL210.UserProperties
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
                    ' The unwrap accepts only the interop UserPropertyCollection wrapper class;
                    ' any other value throws an InvalidCastException.
                    _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' COMInteropHelper.HandleString is applied to name only on writes; reads pass name
        ''' untouched.
        ''' </summary>
        Public Property UserDefinedProperty(name As String) As Object Implements selreLio.EDI_IL210.UserDefinedProperty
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
    ''' List wrapper whose base class gets the underlying list and enumerator from the overrides
    ''' below.
    ''' </summary>
    <ProgId("selreLio.EDI_IL210Col")>
    <Guid("baa37fc5-2ad7-4616-ac86-72e01a4b2a06")>
    <ClassInterface(ClassInterfaceType.None)>
    <ComDefaultInterface(GetType(selreLio._EDI_IL210Col))>
    Public Class EDI_IL210Col
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_IL210, OfficeLine.Wawi.Edifact.IL.EDI_IL210)
        Implements selreLio.EDI_IL210Col
        Private _realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL210Col
        Public Sub New(realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL210Col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New OfficeLine.Wawi.Edifact.IL.EDI_IL210Col
        End Sub

        Public Function GetRealObject() As OfficeLine.Wawi.Edifact.IL.EDI_IL210Col
            Return _realObject
        End Function

        ''' <summary>
        ''' The concrete EDI_IL210 wrapper is required by the cast, and its record, not the wrapper,
        ''' is what enters the list.
        ''' </summary>
        Public Sub Add(ByRef IVx As selreLio.EDI_IL210) Implements selreLio.EDI_IL210Col.Add
            _realObject.Add(CType(IVx, EDI_IL210).GetRealObject)
        End Sub

        ''' <summary>
        ''' The index goes to RemoveAt unchanged and follows the underlying list's indexing.
        ''' </summary>
        Public Sub Remove(index As Int32) Implements selreLio.EDI_IL210Col.Remove
            _realObject.RemoveAt(index)
        End Sub

        Public Function Count() As Int32 Implements selreLio.EDI_IL210Col.Count
            Return _realObject.Count
        End Function

        Public Sub Clear() Implements selreLio.EDI_IL210Col.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Exposes the underlying list itself, so base-class operations and this wrapper's methods
        ''' act on one set of items.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList As System.Collections.Generic.IList(Of OfficeLine.Wawi.Edifact.IL.EDI_IL210)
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
        ''' A new wrapper is made on every read, though it refers to the same stored record.
        ''' </summary>
        Public ReadOnly Property Item(Index As Int32) As selreLio.EDI_IL210 Implements selreLio.EDI_IL210Col.Item
            Get
                Return New EDI_IL210(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(key As String) As OfficeLine.Wawi.Edifact.IL.EDI_IL210
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        ''' <summary>
        ''' No function code is handled; each call raises VB error 5, with the code in the message,
        ''' for example "Nicht unterstützte Funktion 3!".
        ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selreLio.EDI_IL210Col.vntUniversal
            Dim vntResult As Object = Nothing

            Select Case vlngFunction

                Case Else
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " + LTrim(Str(vlngFunction)) + "!")
            End Select

            Return vntResult
        End Function

        Public Function NewEnum() As Object Implements selreLio.EDI_IL210Col.NewEnum
            Return Nothing
        End Function
    End Class
End Namespace
