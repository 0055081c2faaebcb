' Makes one EDI_IL300 record usable by COM clients through the selreLio.EDI_IL300 interface, in
' the same way EDI_IL240 does for its record type. Each property forwards to the matching field of
' the wrapped _realObject. EDI_IL300Col wraps records through Item and unwraps them through Add.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Interop

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop
	''' <summary>
	''' Only selreLio._EDI_IL300 is visible to COM, and its GUID and ProgId must stay fixed for
	''' registered clients.
	''' </summary>
	<System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL300"), _
	 System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(selreLio._EDI_IL300)), System.Runtime.InteropServices.GuidAttribute("0c2f73f0-a85f-468b-bee5-098d5ea21c0e"), _
	 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
	Public Class EDI_IL300
		Implements selreLio.EDI_IL300

#Region "Properties"

		''' <summary>
		''' The record behind every property.
		''' </summary>
		Private _realObject As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300

#End Region


		''' <summary>
		''' Used by EDI_IL300Col.Item, so edits made by a COM client reach the record stored in the
		''' list.
		''' </summary>
		Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300)
			_realObject = realObject
		End Sub

		''' <summary>
		''' Starts a new, empty record when COM creates the object by ProgId. The record joins a
		''' list only once it is passed to EDI_IL300Col.Add.
		''' </summary>
		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300()
		End Sub

		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL300
			Return _realObject
		End Function

		Public Sub Clear() Implements selreLio.EDI_IL300.Clear
			_realObject.clear()
		End Sub

		''' <summary>
		''' Short is the 16-bit COM integer, so the range is -32768 to 32767.
		''' </summary>
		Public Property IL_Belegezaehler() As Short Implements selreLio.EDI_IL300.IL_Belegezaehler
			Get
				Return _realObject.IL_Belegezaehler
			End Get
			Set(ByVal value As Short)
				_realObject.IL_Belegezaehler = value
			End Set
		End Property

		Public Property IL_VERSION() As String Implements selreLio.EDI_IL300.IL_VERSION
			Get
				Return _realObject.IL_VERSION
			End Get
			Set(ByVal value As String)
				_realObject.IL_VERSION = value
			End Set
		End Property

		''' <summary>
		''' Holds only the number; its unit is the separate IL_BruttogewichtEinheit string, and
		''' nothing here converts or checks the two together.
		''' </summary>
		Public Property IL_Bruttogewicht() As Double Implements selreLio.EDI_IL300.IL_Bruttogewicht
			Get
				Return _realObject.IL_Bruttogewicht
			End Get
			Set(ByVal value As Double)
				_realObject.IL_Bruttogewicht = value
			End Set
		End Property

		Public Property IL_BruttogewichtEinheit() As String Implements selreLio.EDI_IL300.IL_BruttogewichtEinheit
			Get
				Return _realObject.IL_BruttogewichtEinheit
			End Get
			Set(ByVal value As String)
				_realObject.IL_BruttogewichtEinheit = value
			End Set
		End Property

		''' <summary>
		''' Stored as given; nothing here compares it with any list's Count.
		''' </summary>
		Public Property IL_AnzahlPositionen() As Integer Implements selreLio.EDI_IL300.IL_AnzahlPositionen
			Get
				Return _realObject.IL_AnzahlPositionen
			End Get
			Set(ByVal value As Integer)
				_realObject.IL_AnzahlPositionen = value
			End Set
		End Property

		Public Property IL_Fehlernummer() As Integer Implements selreLio.EDI_IL300.IL_Fehlernummer
			Get
				Return _realObject.IL_Fehlernummer
			End Get
			Set(ByVal value As Integer)
				_realObject.IL_Fehlernummer = value
			End Set
		End Property

		Public Property IL_Fehlertext() As String Implements selreLio.EDI_IL300.IL_Fehlertext
			Get
				Return _realObject.IL_Fehlertext
			End Get
			Set(ByVal value As String)
				_realObject.IL_Fehlertext = value
			End Set
		End Property

		''' <summary>
		''' Same rules as EDI_IL240.UserProperties: Nothing stays Nothing, reads return a new
		''' wrapper, and writes accept only the Interop90 UserPropertyCollection, throwing
		''' InvalidCastException otherwise.
		''' </summary>
		Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL300.UserProperties
			Get
				If _realObject.UserProperties Is Nothing Then Return Nothing
				Return New UserPropertyCollection(_realObject.UserProperties)
			End Get
			Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
				If value Is Nothing Then
					_realObject.UserProperties = Nothing
				Else
					_realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
				End If
			End Set
		End Property

		Public Property UserDefinedProperty(ByVal name As String) As Object Implements selreLio.EDI_IL300.UserDefinedProperty
			Get
				Return _realObject.UserDefinedProperty(name)
			End Get
			Set(ByVal value As Object)
				' The name goes through COMInteropHelper.HandleString only on writes, never on
				' reads.
				Sagede.Core.Tools.COMInteropHelper.HandleString(name)
				_realObject.UserDefinedProperty(name) = value
			End Set
		End Property
	End Class
End Namespace
