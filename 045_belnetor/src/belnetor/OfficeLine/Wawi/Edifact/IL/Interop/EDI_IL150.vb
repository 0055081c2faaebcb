' Exposes Edifact.IL.EDI_IL150 records, with their IL_SSCCCode and IL_GroesseTyp fields, to COM
' through a forwarding record wrapper and a forwarding collection wrapper. Every property get and
' set goes straight to the inner record, and every collection operation goes straight to the inner
' list, so the wrappers carry no copies. In a round trip, a client creates an EDI_IL150, fills it
' and passes it to EDI_IL150col.Add, which stores the result of GetRealObject. Item reads it back
' by wrapping the stored record again.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop

    ''' <summary>
    ''' Dispatch-Interface für EDI_IL150
    ''' </summary>
    <Global.System.Runtime.InteropServices.GuidAttribute("1b9e7e39-360e-4c98-a6fb-badd34753243"), _
     Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
        Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.selreLio._EDI_IL150)), _
        Global.System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL150")> _
    Public Class EDI_IL150
        Implements selreLio.EDI_IL150

        ''' <summary>
        ''' The inner record that all members act on. It is assigned only in the constructors.
        ''' </summary>
        Private _realObject As Edifact.IL.EDI_IL150

        ''' <summary>
        ''' Wraps a record that is already in an inner list, as EDI_IL150col.Item does.
        ''' </summary>
        Public Sub New(ByVal realObject As Edifact.IL.EDI_IL150)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' A COM client that creates EDI_IL150 by ProgId gets this path, with a fresh inner record
        ''' to fill.
        ''' </summary>
        Public Sub New()
            _realObject = New Edifact.IL.EDI_IL150()
        End Sub

        ''' <summary>
        ''' Unwrapping point for .NET code. EDI_IL150col.Add calls it so the list holds records and
        ''' never wrappers.
        ''' </summary>
        Public Function GetRealObject() As Edifact.IL.EDI_IL150

            Return _realObject

        End Function

        Public Sub Clear() Implements selreLio.EDI_IL150.Clear

            _realObject.Clear()

        End Sub

        Public Property IL_Belegezaehler() As Short Implements selreLio.EDI_IL150.IL_Belegezaehler
            Get
                Return _realObject.IL_Belegezaehler
            End Get
            Set(ByVal value As Short)
                _realObject.IL_Belegezaehler = value
            End Set
        End Property

        Public Property IL_VERSION() As [String] Implements selreLio.EDI_IL150.IL_VERSION
            Get
                Return _realObject.IL_VERSION
            End Get
            Set(ByVal value As [String])
                _realObject.IL_VERSION = value
            End Set
        End Property

        ''' <summary>
        ''' Stored exactly as given, with no length or format check in the wrapper.
        ''' </summary>
        Public Property IL_SSCCCode() As [String] Implements selreLio.EDI_IL150.IL_SSCCCode
            Get
                Return _realObject.IL_SSCCCode
            End Get
            Set(ByVal value As [String])
                _realObject.IL_SSCCCode = value
            End Set
        End Property

        ''' <summary>
        ''' IL_GroesseTypID and IL_GroesseTypBezeichnung are set separately, and the wrapper does
        ''' not derive one from the other.
        ''' </summary>
        Public Property IL_GroesseTypID() As [String] Implements selreLio.EDI_IL150.IL_GroesseTypID
            Get
                Return _realObject.IL_GroesseTypID
            End Get
            Set(ByVal value As [String])
                _realObject.IL_GroesseTypID = value
            End Set
        End Property

        Public Property IL_GroesseTypBezeichnung() As [String] Implements selreLio.EDI_IL150.IL_GroesseTypBezeichnung
            Get
                Return _realObject.IL_GroesseTypBezeichnung
            End Get
            Set(ByVal value As [String])
                _realObject.IL_GroesseTypBezeichnung = value
            End Set
        End Property

        Public Property IL_Fehlernummer() As Integer Implements selreLio.EDI_IL150.IL_Fehlernummer
            Get
                Return _realObject.IL_Fehlernummer
            End Get
            Set(ByVal value As Integer)
                _realObject.IL_Fehlernummer = value
            End Set
        End Property

        Public Property IL_Fehlertext() As [String] Implements selreLio.EDI_IL150.IL_Fehlertext
            Get
                Return _realObject.IL_Fehlertext
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Fehlertext = value
            End Set
        End Property

        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL150.UserProperties
            Get
                ' Returns Nothing for a missing inner collection instead of a wrapper around
                ' Nothing.
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    Return New UserPropertyCollection(_realObject.UserProperties)
                End If
            End Get
            Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
                If value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' Unwrapping requires this layer's UserPropertyCollection, and another
                    ' implementation throws InvalidCastException.
                    _realObject.UserProperties = DirectCast(value, UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        Public Property UserDefinedProperty(ByVal name As String) As System.Object Implements selreLio.EDI_IL150.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As System.Object)
                ' The name passes through COMInteropHelper.HandleString before the write, a step
                ' the getter above skips.
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Dispatch-Interface für EDI_IL150col
    ''' </summary>
    <Global.System.Runtime.InteropServices.GuidAttribute("5e671249-da11-40d2-953a-f80dc08cb10a"), _
     Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
        Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.selreLio._EDI_IL150col)), _
        Global.System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL150col")> _
    Public Class EDI_IL150col
        Inherits VBCollectionBase(Of EDI_IL150, Edifact.IL.EDI_IL150)
        Implements selreLio.EDI_IL150col

        Private _realObject As Edifact.IL.EDI_IL150col

        Public Sub New(ByVal realObject As Edifact.IL.EDI_IL150col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New Edifact.IL.EDI_IL150col()
        End Sub

        Public Function GetRealObject() As Edifact.IL.EDI_IL150col

            Return _realObject

        End Function

        ''' <summary>
        ''' Stores the inner record of the given wrapper. DirectCast rejects other implementations
        ''' of selreLio.EDI_IL150 with InvalidCastException, and Nothing fails on GetRealObject.
        ''' </summary>
        Public Overloads Sub Add(ByRef IVx As selreLio.EDI_IL150) Implements selreLio.EDI_IL150col.Add

            _realObject.Add(DirectCast(IVx, EDI_IL150).GetRealObject)

        End Sub

        ''' <summary>
        ''' RemoveAt on the inner list decides which index values are valid.
        ''' </summary>
        Public Overloads Sub Remove(ByVal index As Integer) Implements selreLio.EDI_IL150col.Remove

            _realObject.RemoveAt(index)

        End Sub

        ''' <summary>
        ''' A live count of the inner list, including records added by .NET code.
        ''' </summary>
        Public Function Count() As Integer Implements selreLio.EDI_IL150col.Count

            Return _realObject.Count

        End Function

        Public Overloads Sub Clear() Implements selreLio.EDI_IL150col.Clear

            _realObject.Clear()

        End Sub

        ''' <summary>
        ''' The base class receives the inner list itself, so it works on the same items as Add and
        ''' Remove.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of Edifact.IL.EDI_IL150)
            Get
                Return _realObject
            End Get
        End Property

        ''' <summary>
        ''' Enumeration yields inner records, not wrappers.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL150 Implements selreLio.EDI_IL150col.Item
            Get
                ' Builds a new wrapper on each call, so two reads of one index give distinct
                ' wrappers over the stored record.
                Return New EDI_IL150(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As Edifact.IL.EDI_IL150
            Get

                Throw New Exception("not implemented")

            End Get
        End Property

        ' ''' <summary>
        ' ''' Universalfunktion zur Bereitstellung neuer Funktionen
        ' ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selreLio.EDI_IL150col.vntUniversal
            Dim vntResult As System.Object = Nothing

            ' The Select is empty, so no function number is supported.
            Select Case vlngFunction

            End Select

            ' Error 5 carries the number as text: for vlngFunction = 40, Str gives " 40" and LTrim
            ' leaves "40".
            Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

            Return vntResult
        End Function

        Public Function NewEnum() As Object Implements Global.selreLio.EDI_IL150col.NewEnum
            Return Nothing
        End Function

    End Class


End Namespace
