' Exposes the EDI_Best130 record and its list to COM by wrapping .NET objects from the Bestellung
' namespace. The record wrapper passes each string and the error fields straight to the inner
' object in _realObject, with no conversion or validation of its own. The list wrapper keeps inner
' records only: Add unwraps through GetRealObject, Item rewraps in a new EDI_Best130, and the
' VBCollectionBase base class works on the same inner list through GetRealList and
' GetRealEnumerator.
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

	<ProgId("selviMex.EDI_Best130")> _
	<ComDefaultInterface(GetType(selviMex._EDI_Best130))> _
	<Guid("68c6d699-8654-487a-919c-8cc98a862608")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class EDI_Best130
		Implements selviMex.EDI_Best130

		''' <summary>
		''' Single reference every member goes through; it is assigned only in the constructors.
		''' </summary>
		Dim _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130

		''' <summary>
		''' Shares the given inner record rather than copying it; EDI_Best130col.Item relies on this
		''' so that a wrapper it returns edits the stored entry.
		''' </summary>
		Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130)

			_realObject = realObject
		End Sub

		' A creatable COM class must have a Public Sub New() 
		' With no parameters. Otherwise, the class will not be 
 		' registered in the COM registry and cannot be created 
 		' via CreateObject.
		Public Sub New()
			' A COM-created wrapper owns a new, independent inner record until it is added to a
			' list.
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130
		End Sub
		''' <summary>
		''' Returns the live inner record; EDI_Best130col.Add calls this to store the .NET object
		''' instead of the wrapper.
		''' </summary>
		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130
			Return _realObject
		End Function
		Sub Clear() Implements selviMex.EDI_Best130.Clear
			_realObject.Clear()

		End Sub

        ''' <summary>
        ''' Every string property in this class is forwarded as given, Nothing and empty strings
        ''' included, with no length or code checks on this side.
        ''' </summary>
        Property BE_BEFOERDERNR() As String  Implements selviMex.EDI_Best130.BE_BEFOERDERNR
            Get
                Return _realObject.BE_BEFOERDERNR
            End Get
            Set(ByVal Value As String)
                _realObject.BE_BEFOERDERNR = Value
            End Set
        End Property
	
		''' <summary>
		''' BE_TRANSARTCODE and BE_TRANSARTBEZ are stored independently, so setting one never
		''' changes the other; the same holds for every similar pair below.
		''' </summary>
		Property BE_TRANSARTCODE() As String Implements selviMex.EDI_Best130.BE_TRANSARTCODE
		    Get
                Return _realObject.BE_TRANSARTCODE
            End Get
            Set(ByVal Value As String)
                _realObject.BE_TRANSARTCODE = Value
            End Set
		End Property

		Property BE_TRANSARTBEZ() As String Implements selviMex.EDI_Best130.BE_TRANSARTBEZ
		    Get
                Return _realObject.BE_TRANSARTBEZ
            End Get
            Set(ByVal Value As String)
                _realObject.BE_TRANSARTBEZ = Value
            End Set
        End Property
	

		Property BE_TRANSMITTELCOD() As String  Implements selviMex.EDI_Best130.BE_TRANSMITTELCOD
		    Get
                Return _realObject.BE_TRANSMITTELCOD
            End Get
            Set(ByVal Value As String)
                _realObject.BE_TRANSMITTELCOD = Value
            End Set
		End Property
	
		Property BE_TRANSMITTEL() As String Implements selviMex.EDI_Best130.BE_TRANSMITTEL
		    Get
                Return _realObject.BE_TRANSMITTEL
            End Get
            Set(ByVal Value As String)
                _realObject.BE_TRANSMITTEL = Value
            End Set
		End Property
	
		Property BE_FRACHTFUEHID() As String  Implements selviMex.EDI_Best130.BE_FRACHTFUEHID
		    Get
                Return _realObject.BE_FRACHTFUEHID
            End Get
            Set(ByVal Value As String)
                _realObject.BE_FRACHTFUEHID = Value
            End Set
		End Property
	
		Property BE_FRACHTFUEHNAME() As String  Implements selviMex.EDI_Best130.BE_FRACHTFUEHNAME
		    Get
                Return _realObject.BE_FRACHTFUEHNAME
            End Get
            Set(ByVal Value As String)
                _realObject.BE_FRACHTFUEHNAME = Value
            End Set
		End Property
	
		Property BE_LIEFERTRANSCO() As String  Implements selviMex.EDI_Best130.BE_LIEFERTRANSCO
		    Get
                Return _realObject.BE_LIEFERTRANSCO
            End Get
            Set(ByVal Value As String)
                _realObject.BE_LIEFERTRANSCO = Value
            End Set
		End Property
	
		''' <summary>
		''' BED1 and BED2 are two independent strings; the wrapper does not split or join text
		''' across them.
		''' </summary>
		Property BE_LIEFTRANSBED1() As String  Implements selviMex.EDI_Best130.BE_LIEFTRANSBED1
		    Get
                Return _realObject.BE_LIEFTRANSBED1
            End Get
            Set(ByVal Value As String)
                _realObject.BE_LIEFTRANSBED1 = Value
            End Set
		End Property
	
		Property BE_LIEFTRANSBED2() As String  Implements selviMex.EDI_Best130.BE_LIEFTRANSBED2
		    Get
                Return _realObject.BE_LIEFTRANSBED2
            End Get
            Set(ByVal Value As String)
                _realObject.BE_LIEFTRANSBED2 = Value
            End Set
		End Property
	
		Property BE_LIEFERTRANSBZ() As String  Implements selviMex.EDI_Best130.BE_LIEFERTRANSBZ
		    Get
                Return _realObject.BE_LIEFERTRANSBZ
            End Get
            Set(ByVal Value As String)
                _realObject.BE_LIEFERTRANSBZ = Value
            End Set
		End Property
	
		Property BE_LIEFERORTID() As String  Implements selviMex.EDI_Best130.BE_LIEFERORTID
		    Get
                Return _realObject.BE_LIEFERORTID
            End Get
            Set(ByVal Value As String)
                _realObject.BE_LIEFERORTID = Value
            End Set
		End Property
	
		Property BE_LIEFERORT() As String  Implements selviMex.EDI_Best130.BE_LIEFERORT
		    Get
                Return _realObject.BE_LIEFERORT
            End Get
            Set(ByVal Value As String)
                _realObject.BE_LIEFERORT = Value
            End Set
		End Property
	
		''' <summary>
		''' As an Integer, the stored error number spans -2147483648 to 2147483647; the wrapper only
		''' forwards it and never sets it itself.
		''' </summary>
		Property BE_Fehlernummer() As Integer Implements selviMex.EDI_Best130.BE_Fehlernummer
		    Get
                Return _realObject.BE_Fehlernummer
            End Get
            Set(ByVal Value As Integer)
                _realObject.BE_Fehlernummer = Value
            End Set
		End Property
	
		Property BE_FehlerText() As String  Implements selviMex.EDI_Best130.BE_FehlerText
		    Get
                Return _realObject.BE_FehlerText
            End Get
            Set(ByVal Value As String)
                _realObject.BE_FehlerText = Value
            End Set
		End Property
	
		''' <summary>
		''' Each read returns a new Interop90 wrapper over the inner collection, or Nothing when the
		''' inner record has none; the entries are shared, but the wrappers are not.
		''' </summary>
		Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selviMex.EDI_Best130.UserProperties
		    Get
			    If _realObject.UserProperties			Is	Nothing	Then	Return	Nothing
			    Return	New	Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
		    End Get
		    Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
			    If value Is Nothing Then
				    _realObject.UserProperties	=	Nothing
			    Else
				    ' Stores the unwrapped collection, so only the
				    ' Sagede.OfficeLine.Interop90.UserPropertyCollection class is accepted; any
				    ' other implementation fails the CType with InvalidCastException.
				    _realObject.UserProperties	=	CType(value,	Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
			    End If
		    End Set
		End Property
		''' <summary>
		''' The setter hands name to COMInteropHelper.HandleString before the write; the getter uses
		''' name as received.
		''' </summary>
		Public Property UserDefinedProperty(ByVal name As String) As Object Implements selviMex.EDI_Best130.UserDefinedProperty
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
	''' COM list over an inner EDI_Best130col; Count, Remove, Clear and Add act on that list
	''' directly, so the base class, which receives it through GetRealList, sees the same items.
	''' </summary>
	<ProgId("selviMex.EDI_BEST130col")> _
	<ComDefaultInterface(GetType(selviMex._EDI_BEST130col))> _
	<Guid("28ded519-c0b3-49d3-b6c6-424485d2b4a2")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class EDI_Best130col
		Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_Best130, belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130)
		Implements selviMex.EDI_Best130col

		Dim _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130col

		Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130col)
			_realObject = realObject
		End Sub
		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130col
		End Sub
		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130col
			Return _realObject
		End Function
		''' <summary>
		''' The argument must be this assembly's EDI_Best130 wrapper, and its inner object is added. Nothing fails with NullReferenceException.
		''' </summary>
		Public Overloads Sub Add(ByRef IVx As selviMex.EDI_Best130) Implements selviMex.EDI_Best130col.Add
			_realObject.Add(CType(IVx, EDI_Best130).GetRealObject)
		End Sub
		
		''' <summary>
		''' RemoveAt gets the index exactly as passed, so numbering and range errors are those of
		''' the inner list.
		''' </summary>
		Sub Remove(ByVal index As Integer) Implements selviMex.EDI_Best130col.Remove
			_realObject.RemoveAt(index)
		End Sub
		Function Count() As Integer Implements selviMex.EDI_Best130col.Count
			Return _realObject.Count()
		End Function
		Sub Clear() Implements selviMex.EDI_Best130col.Clear
			_realObject.Clear()
		End Sub

		''' <summary>
		''' Returns the inner list itself, so no items are copied between the base class and this
		''' wrapper.
		''' </summary>
		Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130)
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
        ''' Builds a new EDI_Best130 over the stored record on every read; edits through it reach
        ''' the list entry, but a reference comparison of two reads of one index returns False.
        ''' </summary>
        Public ReadOnly Property Item(ByVal Index As Integer) As selviMex.EDI_Best130 Implements selviMex.EDI_Best130col.Item
            Get
                Return New EDI_Best130(_realObject(Index))
            End Get
        End Property

		Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best130
			Get
				Throw New Exception("not implemented")

			End Get
		End Property
		''' <summary>
		''' All codes reach Case Else and raise VB error 5; for 0, Str gives " 0", LTrim turns it
		''' into "0", and the message ends "Funktion 0!".
		''' </summary>
		Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selviMex.EDI_Best130col.vntUniversal

			Select Case vlngFunction

				Case Else
					Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

			End Select

		End Function
		' So kann man den Standardnamen nicht angeben:
		Function NewEnum() Implements selviMex.EDI_Best130col.NewEnum
			NewEnum = Nothing
		End Function

	End Class
End Namespace
