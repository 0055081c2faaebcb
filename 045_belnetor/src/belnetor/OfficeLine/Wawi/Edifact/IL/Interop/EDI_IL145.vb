' Makes Edifact.IL.EDI_IL145 records and their collection usable from COM through two thin
' forwarding classes. The record wrapper maps IL_TextCode, the five IL_Text fields and the
' Belegezaehler, version and error fields one to one onto its inner record. The collection wrapper
' adds, removes, counts and clears items on its inner list and returns each item in a new record
' wrapper. Neither class stores anything beyond its inner reference, so all state lives in the
' Edifact.IL objects, and .NET code holding those sees each change made through COM.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop

    ''' <summary>
    ''' Dispatch-Interface für EDI_IL145
    ''' </summary>
    <Global.System.Runtime.InteropServices.GuidAttribute("23745f03-cb87-4090-a58c-5a1f39cf99d8"), _
     Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
        Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.selreLio._EDI_IL145)), _
        Global.System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL145")> _
    Public Class EDI_IL145
        Implements selreLio.EDI_IL145

        ''' <summary>
        ''' Reference to the record that every member forwards to. It is set only by a constructor
        ''' and never replaced, so one wrapper always targets the same record.
        ''' </summary>
        Private _realObject As Edifact.IL.EDI_IL145

        ''' <summary>
        ''' Wraps an existing record, as Item in EDI_IL145col does, so edits through the wrapper
        ''' reach the record in the list.
        ''' </summary>
        Public Sub New(ByVal realObject As Edifact.IL.EDI_IL145)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Starts from a new inner record. This is the path COM takes when a client creates
        ''' EDI_IL145 by ProgId.
        ''' </summary>
        Public Sub New()
            _realObject = New Edifact.IL.EDI_IL145()
        End Sub

        ''' <summary>
        ''' Unwrapping point used by EDI_IL145col.Add, so the inner list holds records and never
        ''' wrappers.
        ''' </summary>
        Public Function GetRealObject() As Edifact.IL.EDI_IL145

            Return _realObject

        End Function

        ''' <summary>
        ''' Clearing is left wholly to the inner record, because the wrapper has nothing of its own
        ''' to reset.
        ''' </summary>
        Public Sub Clear() Implements selreLio.EDI_IL145.Clear

            _realObject.Clear()

        End Sub

        Public Property IL_Belegezaehler() As Short Implements selreLio.EDI_IL145.IL_Belegezaehler
            Get
                Return _realObject.IL_Belegezaehler
            End Get
            Set(ByVal value As Short)
                _realObject.IL_Belegezaehler = value
            End Set
        End Property

        Public Property IL_VERSION() As [String] Implements selreLio.EDI_IL145.IL_VERSION
            Get
                Return _realObject.IL_VERSION
            End Get
            Set(ByVal value As [String])
                _realObject.IL_VERSION = value
            End Set
        End Property

        ''' <summary>
        ''' IL_TextCode and IL_Text1 to IL_Text5 are independent pass-throughs. The wrapper neither
        ''' joins nor splits text across the five fields and checks no lengths, so any such rule
        ''' lives in the inner record.
        ''' </summary>
        Public Property IL_TextCode() As [String] Implements selreLio.EDI_IL145.IL_TextCode
            Get
                Return _realObject.IL_TextCode
            End Get
            Set(ByVal value As [String])
                _realObject.IL_TextCode = value
            End Set
        End Property

        Public Property IL_Text1() As [String] Implements selreLio.EDI_IL145.IL_Text1
            Get
                Return _realObject.IL_Text1
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Text1 = value
            End Set
        End Property

        Public Property IL_Text2() As [String] Implements selreLio.EDI_IL145.IL_Text2
            Get
                Return _realObject.IL_Text2
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Text2 = value
            End Set
        End Property

        Public Property IL_Text3() As [String] Implements selreLio.EDI_IL145.IL_Text3
            Get
                Return _realObject.IL_Text3
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Text3 = value
            End Set
        End Property

        Public Property IL_Text4() As [String] Implements selreLio.EDI_IL145.IL_Text4
            Get
                Return _realObject.IL_Text4
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Text4 = value
            End Set
        End Property

        Public Property IL_Text5() As [String] Implements selreLio.EDI_IL145.IL_Text5
            Get
                Return _realObject.IL_Text5
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Text5 = value
            End Set
        End Property

        ''' <summary>
        ''' Typed as Integer, unlike the Short IL_Belegezaehler, so it takes the full 32-bit range.
        ''' </summary>
        Public Property IL_Fehlernummer() As Integer Implements selreLio.EDI_IL145.IL_Fehlernummer
            Get
                Return _realObject.IL_Fehlernummer
            End Get
            Set(ByVal value As Integer)
                _realObject.IL_Fehlernummer = value
            End Set
        End Property

        Public Property IL_Fehlertext() As [String] Implements selreLio.EDI_IL145.IL_Fehlertext
            Get
                Return _realObject.IL_Fehlertext
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Fehlertext = value
            End Set
        End Property

        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL145.UserProperties
            Get
                ' The null check keeps a missing inner collection from being wrapped, so COM sees
                ' Nothing instead.
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    ' A new wrapper is built on each read, so comparing two reads by reference
                    ' tells nothing about whether the inner collection changed.
                    Return New UserPropertyCollection(_realObject.UserProperties)
                End If
            End Get
            Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
                ' Assigning Nothing removes the inner collection. Any other value must be a
                ' UserPropertyCollection, or the DirectCast throws InvalidCastException.
                If value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    _realObject.UserProperties = DirectCast(value, UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        Public Property UserDefinedProperty(ByVal name As String) As System.Object Implements selreLio.EDI_IL145.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As System.Object)
                ' Called on the write path only, before the value is stored under the name.
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Dispatch-Interface für EDI_IL145col
    ''' </summary>
    <Global.System.Runtime.InteropServices.GuidAttribute("f3b338f5-4ff8-4edb-ac87-6cb3223d71ae"), _
     Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
        Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.selreLio._EDI_IL145col)), _
        Global.System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL145col")> _
    Public Class EDI_IL145col
        Inherits VBCollectionBase(Of EDI_IL145, Edifact.IL.EDI_IL145)
        Implements selreLio.EDI_IL145col

        Private _realObject As Edifact.IL.EDI_IL145col

        Public Sub New(ByVal realObject As Edifact.IL.EDI_IL145col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New Edifact.IL.EDI_IL145col()
        End Sub

        Public Function GetRealObject() As Edifact.IL.EDI_IL145col

            Return _realObject

        End Function

        ''' <summary>
        ''' Unwraps and stores the inner record. A wrapper of any other class fails the DirectCast
        ''' with InvalidCastException, and Nothing fails at GetRealObject with
        ''' NullReferenceException.
        ''' </summary>
        Public Overloads Sub Add(ByRef IVx As selreLio.EDI_IL145) Implements selreLio.EDI_IL145col.Add

            _realObject.Add(DirectCast(IVx, EDI_IL145).GetRealObject)

        End Sub

        ''' <summary>
        ''' Removes by position through the inner list's RemoveAt, so numbering and range checks are
        ''' that list's own.
        ''' </summary>
        Public Overloads Sub Remove(ByVal index As Integer) Implements selreLio.EDI_IL145col.Remove

            _realObject.RemoveAt(index)

        End Sub

        Public Function Count() As Integer Implements selreLio.EDI_IL145col.Count

            Return _realObject.Count

        End Function

        Public Overloads Sub Clear() Implements selreLio.EDI_IL145col.Clear

            _realObject.Clear()

        End Sub

        ''' <summary>
        ''' Exposes the inner list to the base class as IList, so the base class and this wrapper
        ''' share one set of items.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of Edifact.IL.EDI_IL145)
            Get
                Return _realObject
            End Get
        End Property

        ''' <summary>
        ''' The enumerator comes from the inner list, so it yields Edifact.IL.EDI_IL145 records
        ''' rather than wrappers.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Default property for col(i) syntax. Each read returns a new EDI_IL145 around the stored
        ''' record.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL145 Implements selreLio.EDI_IL145col.Item
            Get
                Return New EDI_IL145(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As Edifact.IL.EDI_IL145
            Get

                Throw New Exception("not implemented")

            End Get
        End Property

        ' ''' <summary>
        ' ''' Universalfunktion zur Bereitstellung neuer Funktionen
        ' ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selreLio.EDI_IL145col.vntUniversal
            Dim vntResult As System.Object = Nothing

            Select Case vlngFunction

            End Select

            ' Reached on every call, because there are no Case branches. It raises error 5 naming
            ' the function number after LTrim removes the leading space that Str gives
            ' non-negative values, so 3 appears as "3".
            Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

            Return vntResult
        End Function

        Public Function NewEnum() As Object Implements Global.selreLio.EDI_IL145col.NewEnum
            Return Nothing
        End Function

    End Class


End Namespace
