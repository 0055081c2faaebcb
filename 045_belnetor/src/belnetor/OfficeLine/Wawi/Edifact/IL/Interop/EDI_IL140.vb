' Gives COM clients a record wrapper and a collection wrapper for Edifact.IL.EDI_IL140 and
' Edifact.IL.EDI_IL140col, each forwarding every member to one inner object and keeping nothing
' else. A client fills an EDI_IL140 through its properties, among them IL_Transportart and
' IL_Frachtfuehrer, and hands it to EDI_IL140col.Add, which stores the unwrapped record. Item
' later rewraps stored records one call at a time. User properties cross the boundary through a
' UserPropertyCollection wrapper that is built or unwrapped on each access.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop

    ''' <summary>
    ''' Dispatch-Interface für EDI_IL140
    ''' </summary>
    <Global.System.Runtime.InteropServices.GuidAttribute("610fbdd5-006c-4da7-b376-76f7e11cb356"), _
     Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
        Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.selreLio._EDI_IL140)), _
        Global.System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL140")> _
    Public Class EDI_IL140
        Implements selreLio.EDI_IL140

        ''' <summary>
        ''' The single backing record. Every property below reads or writes it directly, so the
        ''' wrapper has no fields of its own to keep in sync.
        ''' </summary>
        Private _realObject As Edifact.IL.EDI_IL140

        Public Sub New(ByVal realObject As Edifact.IL.EDI_IL140)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Parameterless so that COM can create it by ProgId, and it starts over an empty inner
        ''' record.
        ''' </summary>
        Public Sub New()
            _realObject = New Edifact.IL.EDI_IL140()
        End Sub

        ''' <summary>
        ''' EDI_IL140col.Add calls this to store the inner record instead of this wrapper.
        ''' </summary>
        Public Function GetRealObject() As Edifact.IL.EDI_IL140

            Return _realObject

        End Function

        Public Sub Clear() Implements selreLio.EDI_IL140.Clear

            _realObject.Clear()

        End Sub

        ''' <summary>
        ''' The Short range applies here, from -32768 to 32767.
        ''' </summary>
        Public Property IL_Belegezaehler() As Short Implements selreLio.EDI_IL140.IL_Belegezaehler
            Get
                Return _realObject.IL_Belegezaehler
            End Get
            Set(ByVal value As Short)
                _realObject.IL_Belegezaehler = value
            End Set
        End Property

        Public Property IL_VERSION() As [String] Implements selreLio.EDI_IL140.IL_VERSION
            Get
                Return _realObject.IL_VERSION
            End Get
            Set(ByVal value As [String])
                _realObject.IL_VERSION = value
            End Set
        End Property

        Public Property IL_Transportart() As [String] Implements selreLio.EDI_IL140.IL_Transportart
            Get
                Return _realObject.IL_Transportart
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Transportart = value
            End Set
        End Property

        Public Property IL_Frachtfuehrer() As [String] Implements selreLio.EDI_IL140.IL_Frachtfuehrer
            Get
                Return _realObject.IL_Frachtfuehrer
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Frachtfuehrer = value
            End Set
        End Property


        ''' <summary>
        ''' Forwarded as it is. Setting the error number does not touch IL_Fehlertext, and neither
        ''' value is checked here.
        ''' </summary>
        Public Property IL_Fehlernummer() As Integer Implements selreLio.EDI_IL140.IL_Fehlernummer
            Get
                Return _realObject.IL_Fehlernummer
            End Get
            Set(ByVal value As Integer)
                _realObject.IL_Fehlernummer = value
            End Set
        End Property
        Public Property IL_Fehlertext() As [String] Implements selreLio.EDI_IL140.IL_Fehlertext
            Get
                Return _realObject.IL_Fehlertext
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Fehlertext = value
            End Set
        End Property

        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL140.UserProperties
            Get
                ' Nothing is passed back as Nothing rather than wrapped, so COM clients can test
                ' for it.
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
                    ' Only a UserPropertyCollection from this interop layer can be unwrapped.
                    ' Another class implementing the interface fails the DirectCast with
                    ' InvalidCastException.
                    _realObject.UserProperties = DirectCast(value, UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        Public Property UserDefinedProperty(ByVal name As String) As System.Object Implements selreLio.EDI_IL140.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As System.Object)
                ' Only the setter sends the name through COMInteropHelper.HandleString before
                ' storing. The getter uses the name exactly as given.
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Dispatch-Interface für EDI_IL140col
    ''' </summary>
    <Global.System.Runtime.InteropServices.GuidAttribute("47e624d0-ca30-4fe0-8262-8d9c678c74d0"), _
     Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
        Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.selreLio._EDI_IL140col)), _
        Global.System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL140col")> _
    Public Class EDI_IL140col
        Inherits VBCollectionBase(Of EDI_IL140, Edifact.IL.EDI_IL140)
        Implements selreLio.EDI_IL140col

        Private _realObject As Edifact.IL.EDI_IL140col

        Public Sub New(ByVal realObject As Edifact.IL.EDI_IL140col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New Edifact.IL.EDI_IL140col()
        End Sub

        Public Function GetRealObject() As Edifact.IL.EDI_IL140col

            Return _realObject

        End Function

        ''' <summary>
        ''' The argument has to be an EDI_IL140 wrapper, since DirectCast admits no other
        ''' implementation. Its inner record, not the wrapper, ends up in the list, and Nothing
        ''' fails at GetRealObject.
        ''' </summary>
        Public Overloads Sub Add(ByRef IVx As selreLio.EDI_IL140) Implements selreLio.EDI_IL140col.Add

            _realObject.Add(DirectCast(IVx, EDI_IL140).GetRealObject)

        End Sub

        ''' <summary>
        ''' The index goes to RemoveAt unchanged, so the valid positions and the error on a bad one
        ''' are those of the inner list.
        ''' </summary>
        Public Overloads Sub Remove(ByVal index As Integer) Implements selreLio.EDI_IL140col.Remove

            _realObject.RemoveAt(index)

        End Sub

        ''' <summary>
        ''' Counts the inner list directly, so records added from .NET code are included.
        ''' </summary>
        Public Function Count() As Integer Implements selreLio.EDI_IL140col.Count

            Return _realObject.Count

        End Function

        Public Overloads Sub Clear() Implements selreLio.EDI_IL140col.Clear

            _realObject.Clear()

        End Sub

        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of Edifact.IL.EDI_IL140)
            Get
                Return _realObject
            End Get
        End Property

        ''' <summary>
        ''' Enumerates inner records, not COM wrappers.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL140 Implements selreLio.EDI_IL140col.Item
            Get
                ' Builds a fresh wrapper on each call around the stored record, so wrappers from
                ' two reads are distinct objects.
                Return New EDI_IL140(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As Edifact.IL.EDI_IL140
            Get

                Throw New Exception("not implemented")

            End Get
        End Property

        ' ''' <summary>
        ' ''' Universalfunktion zur Bereitstellung neuer Funktionen
        ' ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selreLio.EDI_IL140col.vntUniversal
            Dim vntResult As System.Object = Nothing

            ' The Select has no cases, so each function number reaches Err.Raise.
            Select Case vlngFunction

            End Select

            ' Raises error 5 with the trimmed number: vlngFunction = 12 yields a message ending in
            ' "Funktion 12!", because LTrim strips the space that Str adds before a non-negative
            ' value.
            Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

            Return vntResult
        End Function

        Public Function NewEnum() As Object Implements Global.selreLio.EDI_IL140col.NewEnum
            Return Nothing
        End Function

    End Class


End Namespace
