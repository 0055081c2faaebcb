' Makes the EDI_Best115 record and a list of such records usable from COM by wrapping the matching
' .NET objects of the Bestellung namespace. Each wrapper keeps one inner object in _realObject and
' forwards every property read and write to it without conversion, so the wrapper itself carries
' no data. The list class converts in both directions: Add unwraps an EDI_Best115 wrapper through
' GetRealObject before storing it, and Item wraps the stored inner object in a fresh EDI_Best115.
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

	<ProgId("selviMex.EDI_Best115")> _
	<ComDefaultInterface(GetType(selviMex._EDI_Best115))> _
	<Guid("f42eb2c9-586c-4a56-a709-e80f0bc814f4")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class EDI_Best115
        Implements selviMex.EDI_Best115

        ''' <summary>
        ''' Inner record that all members delegate to; only the constructors assign it, so one
        ''' wrapper always talks to the same instance.
        ''' </summary>
        Dim _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115

        ''' <summary>
        ''' Stores the reference, not a copy, so edits made through this wrapper are seen by every
        ''' other holder of the inner record.
        ''' </summary>
        Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115)
            _realObject = realObject
        End Sub
        ' A creatable COM class must have a Public Sub New() 
        ' With no parameters. Otherwise, the class will not be 
        ' registered in the COM registry and cannot be created 
        ' via CreateObject.
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115
        End Sub

        ''' <summary>
        ''' Hands out the inner record so code such as EDI_Best115Col.Add can store the .NET object
        ''' rather than the COM wrapper.
        ''' </summary>
        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115
            Return _realObject
        End Function

        Sub Clear() Implements selviMex.EDI_Best115.Clear
            _realObject.Clear()
        End Sub


        ''' <summary>
        ''' Short limits the counter to -32768 through 32767 on both sides, and values pass through
        ''' without any range check here.
        ''' </summary>
        Property BE115_Belegezaehler() As Short Implements selviMex.EDI_Best115.BE115_Belegezaehler
            Get
                Return _realObject.BE115_Belegezaehler
            End Get
            Set(ByVal Value As Short)
                _realObject.BE115_Belegezaehler = Value
            End Set
        End Property

        Property BE115_ReferenzCode() As String Implements selviMex.EDI_Best115.BE115_ReferenzCode
            Get
                Return _realObject.BE115_ReferenzCode
            End Get
            Set(ByVal Value As String)
                _realObject.BE115_ReferenzCode = Value
            End Set
        End Property

        Property BE115_Referenznummer() As String Implements selviMex.EDI_Best115.BE115_Referenznummer
            Get
                Return _realObject.BE115_Referenznummer
            End Get
            Set(ByVal Value As String)
                _realObject.BE115_Referenznummer = Value
            End Set
        End Property

        Property BE115_Beschreibung() As String Implements selviMex.EDI_Best115.BE115_Beschreibung
            Get
                Return _realObject.BE115_Beschreibung
            End Get
            Set(ByVal Value As String)
                _realObject.BE115_Beschreibung = Value
            End Set
        End Property

        Property BE115_REFDATCODE() As String Implements selviMex.EDI_Best115.BE115_REFDATCODE
            Get
                Return _realObject.BE115_REFDATCODE
            End Get
            Set(ByVal Value As String)
                _realObject.BE115_REFDATCODE = Value
            End Set
        End Property

        Property BE115_REFDATUM() As String Implements selviMex.EDI_Best115.BE115_REFDATUM
            Get
                Return _realObject.BE115_REFDATUM
            End Get
            Set(ByVal Value As String)
                _realObject.BE115_REFDATUM = Value
            End Set
        End Property
        Property BE115_Fehlernummer() As Integer Implements selviMex.EDI_Best115.BE115_Fehlernummer
            Get
                Return _realObject.BE115_Fehlernummer
            End Get
            Set(ByVal Value As Integer)
                _realObject.BE115_Fehlernummer = Value
            End Set
        End Property
        Property BE115_Fehlertext() As String Implements selviMex.EDI_Best115.BE115_Fehlertext
            Get
                Return _realObject.BE115_Fehlertext
            End Get
            Set(ByVal Value As String)
                _realObject.BE115_Fehlertext = Value
            End Set
        End Property
        ''' <summary>
        ''' Each read builds a new Interop90 wrapper over the inner collection, so two reads return
        ''' different objects that share the same entries; an inner Nothing comes back as Nothing
        ''' instead of being wrapped.
        ''' </summary>
        Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selviMex.EDI_Best115.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then Return Nothing
                Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
            End Get
            Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
                If value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' The inner record keeps the unwrapped collection, so the value must be the
                    ' Sagede.OfficeLine.Interop90.UserPropertyCollection class; any other
                    ' implementation of the interface makes CType throw InvalidCastException,
                    ' while Nothing above clears the inner reference.
                    _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property
        ''' <summary>
        ''' Reads pass name straight to the inner record, while writes first pass it to
        ''' COMInteropHelper.HandleString; how an unknown name behaves is up to the inner record.
        ''' </summary>
        Public Property UserDefinedProperty(ByVal name As String) As Object Implements selviMex.EDI_Best115.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As Object)
                Sagede.Core.Tools.COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value
            End Set
        End Property
    End Class


	''' <summary>
	''' COM list of EDI_Best115 wrappers over one inner list: the base class reaches that list
	''' through GetRealList and GetRealEnumerator, while Count, Remove and Clear call it directly,
	''' so every path sees the same items.
	''' </summary>
	<ProgId("selviMex.EDI_Best115col")> _
	<ComDefaultInterface(GetType(selviMex._EDI_Best115col))> _
	<Guid("b64aafd7-4c4d-4178-9b17-fa07a0288b71")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class EDI_Best115Col
		Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_Best115, belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115)
        Implements selviMex.EDI_Best115col

		Dim _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115col

		Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115col)
			_realObject = realObject
		End Sub
		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115col
		End Sub
		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115col
			Return _realObject
		End Function
		''' <summary>
		''' The argument is cast to this assembly's EDI_Best115 and its inner record is added, so
		''' another implementation of the interface throws InvalidCastException and Nothing throws
		''' NullReferenceException.
		''' </summary>
		Public Overloads Sub Add(ByRef IVx As selviMex.EDI_Best115)
			_realObject.Add(CType(IVx, EDI_Best115).GetRealObject)
		End Sub

		''' <summary>
		''' The index goes to the inner RemoveAt unchanged, so its numbering and out-of-range
		''' behaviour are those of the inner list.
		''' </summary>
		Sub Remove(ByVal index As Integer) Implements selviMex.EDI_Best115col.Remove
			_realObject.RemoveAt(index)
		End Sub
		Function Count() As Integer Implements selviMex.EDI_Best115col.Count
			Return _realObject.Count()
		End Function
		Sub Clear() Implements selviMex.EDI_Best115col.Clear
			_realObject.Clear()
		End Sub

		Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115)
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
        ''' Each read wraps the stored record in a new EDI_Best115, so edits through the result
        ''' change the item in the list, but two reads of one index yield distinct wrapper objects.
        ''' </summary>
        Public ReadOnly Property Item(ByVal Index As Integer) As selviMex.EDI_Best115 Implements selviMex.EDI_Best115col.Item
            Get
                Return New EDI_Best115(_realObject(Index))
            End Get
        End Property

		Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best115
			Get
				Throw New Exception("not implemented")

			End Get
		End Property
		''' <summary>
		''' No function code is handled: every vlngFunction falls to Case Else and raises VB error
		''' 5. Str puts a leading space before non-negative numbers, which LTrim removes, so a code
		''' of 12 produces the message "Nicht unterstützte Funktion 12!".
		''' </summary>
		Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selviMex.EDI_Best115col.vntUniversal

			Select Case vlngFunction

				Case Else
					Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

			End Select

		End Function
		' So kann man den Standardnamen nicht angeben:
		Function NewEnum() Implements selviMex.EDI_Best115col.NewEnum
			NewEnum = Nothing
		End Function

	End Class
End Namespace
