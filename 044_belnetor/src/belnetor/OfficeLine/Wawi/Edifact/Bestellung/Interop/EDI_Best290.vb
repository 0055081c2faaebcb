Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

	''' <summary>
	''' COM wrapper for one line allowance or charge (Best290) of the order, as EDI_Best290Col holds
	''' them. Its members forward to the business object in _realObject.
	''' </summary>
	<ProgId("selviMex.EDI_Best290")> _
	<ComDefaultInterface(GetType(selviMex._EDI_Best290))> _
	<Guid("5b0e7a52-3c1d-4a8e-9f61-2d7c4b8e9a30")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class EDI_Best290
		Implements selviMex.EDI_Best290

		''' <summary>
		''' Dim at class level makes the field Private. Every property reads and writes this object
		''' without any conversion or checks.
		''' </summary>
		Dim _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290

		''' <summary>
		''' A constructor without an access modifier is Public; it wraps the given business object
		''' as is.
		''' </summary>
		Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290)
			_realObject = realObject
		End Sub

		''' <summary>
		''' The parameterless form lets COM create the wrapper by ProgId around a newly constructed
		''' business object.
		''' </summary>
		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290
		End Sub

		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best290
			Return _realObject
		End Function

		''' <summary>
		''' Delegates to the business object, so that object's own Clear decides what gets reset.
		''' </summary>
		Sub Clear() Implements selviMex.EDI_Best290.Clear
			_realObject.Clear()
		End Sub

		''' <summary>
		''' ABZUKEY, ABZUCODE, KALKSTUFE and ABZUTEXT1 are Strings; ABZUPROZ, ABZUBETRAG and
		''' MWSTSATZ are Double; PosNr is an Integer.
		''' </summary>
		Property Best290_ABZUKEY() As String Implements selviMex.EDI_Best290.Best290_ABZUKEY
			Get
				Return _realObject.Best290_ABZUKEY
			End Get
			Set(ByVal Value As String)
				_realObject.Best290_ABZUKEY = Value
			End Set
		End Property

		Property Best290_ABZUCODE() As String Implements selviMex.EDI_Best290.Best290_ABZUCODE
			Get
				Return _realObject.Best290_ABZUCODE
			End Get
			Set(ByVal Value As String)
				_realObject.Best290_ABZUCODE = Value
			End Set
		End Property

		Property Best290_KALKSTUFE() As String Implements selviMex.EDI_Best290.Best290_KALKSTUFE
			Get
				Return _realObject.Best290_KALKSTUFE
			End Get
			Set(ByVal Value As String)
				_realObject.Best290_KALKSTUFE = Value
			End Set
		End Property

		''' <summary>
		''' Double values cross COM as 8-byte floating-point numbers; the wrapper passes them
		''' through without rounding.
		''' </summary>
		Property Best290_ABZUPROZ() As Double Implements selviMex.EDI_Best290.Best290_ABZUPROZ
			Get
				Return _realObject.Best290_ABZUPROZ
			End Get
			Set(ByVal Value As Double)
				_realObject.Best290_ABZUPROZ = Value
			End Set
		End Property

		Property Best290_ABZUBETRAG() As Double Implements selviMex.EDI_Best290.Best290_ABZUBETRAG
			Get
				Return _realObject.Best290_ABZUBETRAG
			End Get
			Set(ByVal Value As Double)
				_realObject.Best290_ABZUBETRAG = Value
			End Set
		End Property

		Property Best290_ABZUTEXT1() As String Implements selviMex.EDI_Best290.Best290_ABZUTEXT1
			Get
				Return _realObject.Best290_ABZUTEXT1
			End Get
			Set(ByVal Value As String)
				_realObject.Best290_ABZUTEXT1 = Value
			End Set
		End Property

		Property Best290_MWSTSATZ() As Double Implements selviMex.EDI_Best290.Best290_MWSTSATZ
			Get
				Return _realObject.Best290_MWSTSATZ
			End Get
			Set(ByVal Value As Double)
				_realObject.Best290_MWSTSATZ = Value
			End Set
		End Property

		''' <summary>
		''' PosNr is an Integer here, but EDI_BestPos.BE_PosNr is a String, so comparing the two
		''' needs a conversion.
		''' </summary>
		Property Best290_PosNr() As Integer Implements selviMex.EDI_Best290.Best290_PosNr
			Get
				Return _realObject.Best290_PosNr
			End Get
			Set(ByVal Value As Integer)
				_realObject.Best290_PosNr = Value
			End Set
		End Property

		Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selviMex.EDI_Best290.UserProperties
			Get
				' Returns Nothing when the business object has no collection. Otherwise each read
				' creates a new wrapper, so two reads are never the same reference.
				If _realObject.UserProperties Is Nothing Then Return Nothing
				Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
			End Get
			Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
				If value Is Nothing Then
					_realObject.UserProperties = Nothing
				Else
					' CType targets a class, so a value of any other class that implements the
					' interface throws InvalidCastException.
					_realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
				End If
			End Set
		End Property

		Public Property UserDefinedProperty(ByVal name As String) As Object
			Get
				Return _realObject.UserDefinedProperty(name)
			End Get
			Set(ByVal value As Object)
				' Only writes pass name through HandleString; reads go straight to the business
				' object.
				Sagede.Core.Tools.COMInteropHelper.HandleString(name)
				_realObject.UserDefinedProperty(name) = value
			End Set
		End Property

	End Class
End Namespace
