' Makes one EDI_IL240 record usable by COM clients through the selreLio.EDI_IL240 interface. Every
' property reads or writes the matching field of the record held in _realObject, so the wrapper
' stores no data itself. EDI_IL240Col creates these wrappers in Item and unwraps them in Add
' through GetRealObject. UserProperties is the only member that converts values, moving the user
' property collection between its COM and .NET forms.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Interop

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop
	''' <summary>
	''' Only members of selreLio._EDI_IL240 reach COM. Registered clients depend on the GUID and
	''' ProgId staying the same.
	''' </summary>
	<System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL240"), _
	 System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(selreLio._EDI_IL240)), System.Runtime.InteropServices.GuidAttribute("fd454df2-3e14-4b78-8d49-e8842166ab9f"), _
	 System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
	Public Class EDI_IL240
		Implements selreLio.EDI_IL240

#Region "Properties"

		''' <summary>
		''' Every property forwards to this record; only the constructors assign it.
		''' </summary>
		Private _realObject As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240

#End Region


		''' <summary>
		''' Used by EDI_IL240Col.Item, so property writes from a COM client land in the record
		''' stored in that list.
		''' </summary>
		Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240)
			_realObject = realObject
		End Sub

		''' <summary>
		''' Starts a new, empty record when COM creates the object by ProgId. The record joins a
		''' list only once it is passed to EDI_IL240Col.Add.
		''' </summary>
		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240()
		End Sub

		''' <summary>
		''' Lets .NET code, including EDI_IL240Col.Add, reach the wrapped record.
		''' </summary>
		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IL.EDI_IL240
			Return _realObject
		End Function

		''' <summary>
		''' Delegates to the record's clear, so which fields are reset is decided by the record, not
		''' here.
		''' </summary>
		Public Sub Clear() Implements selreLio.EDI_IL240.Clear
			_realObject.clear()
		End Sub

		''' <summary>
		''' Short matches the 16-bit COM integer, so only values from -32768 to 32767 can be passed.
		''' </summary>
		Public Property IL_Belegezaehler() As Short Implements selreLio.EDI_IL240.IL_Belegezaehler
			Get
				Return _realObject.IL_Belegezaehler
			End Get
			Set(ByVal value As Short)
				_realObject.IL_Belegezaehler = value
			End Set
		End Property

		Public Property IL_VERSION() As String Implements selreLio.EDI_IL240.IL_VERSION
			Get
				Return _realObject.IL_VERSION
			End Get
			Set(ByVal value As String)
				_realObject.IL_VERSION = value
			End Set
		End Property

		Public Property IL_Liefertermin() As String Implements selreLio.EDI_IL240.IL_Liefertermin
			Get
				Return _realObject.IL_Liefertermin
			End Get
			Set(ByVal value As String)
				_realObject.IL_Liefertermin = value
			End Set
		End Property

		Public Property IL_LieferanschriftName1() As String Implements selreLio.EDI_IL240.IL_LieferanschriftName1
			Get
				Return _realObject.IL_LieferanschriftName1
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftName1 = value
			End Set
		End Property

		Public Property IL_LieferanschriftName2() As String Implements selreLio.EDI_IL240.IL_LieferanschriftName2
			Get
				Return _realObject.IL_LieferanschriftName2
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftName2 = value
			End Set
		End Property

		Public Property IL_LieferanschriftName3() As String Implements selreLio.EDI_IL240.IL_LieferanschriftName3
			Get
				Return _realObject.IL_LieferanschriftName3
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftName3 = value
			End Set
		End Property

		Public Property IL_LieferanschriftStrasse1() As String Implements selreLio.EDI_IL240.IL_LieferanschriftStrasse1
			Get
				Return _realObject.IL_LieferanschriftStrasse1
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftStrasse1 = value
			End Set
		End Property

		Public Property IL_LieferanschriftStrasse2() As String Implements selreLio.EDI_IL240.IL_LieferanschriftStrasse2
			Get
				Return _realObject.IL_LieferanschriftStrasse2
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftStrasse2 = value
			End Set
		End Property

		Public Property IL_LieferanschriftStrasse3() As String Implements selreLio.EDI_IL240.IL_LieferanschriftStrasse3
			Get
				Return _realObject.IL_LieferanschriftStrasse3
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftStrasse3 = value
			End Set
		End Property

		Public Property IL_LieferanschriftOrt() As String Implements selreLio.EDI_IL240.IL_LieferanschriftOrt
			Get
				Return _realObject.IL_LieferanschriftOrt
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftOrt = value
			End Set
		End Property

		Public Property IL_LieferanschriftPlz() As String Implements selreLio.EDI_IL240.IL_LieferanschriftPlz
			Get
				Return _realObject.IL_LieferanschriftPlz
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftPlz = value
			End Set
		End Property

		Public Property IL_LieferanschriftLand() As String Implements selreLio.EDI_IL240.IL_LieferanschriftLand
			Get
				Return _realObject.IL_LieferanschriftLand
			End Get
			Set(ByVal value As String)
				_realObject.IL_LieferanschriftLand = value
			End Set
		End Property

		''' <summary>
		''' IL_Fehlernummer and IL_Fehlertext are plain pass-throughs; nothing here sets them or
		''' checks them against each other.
		''' </summary>
		Public Property IL_Fehlernummer() As Integer Implements selreLio.EDI_IL240.IL_Fehlernummer
			Get
				Return _realObject.IL_Fehlernummer
			End Get
			Set(ByVal value As Integer)
				_realObject.IL_Fehlernummer = value
			End Set
		End Property

		Public Property IL_Fehlertext() As String Implements selreLio.EDI_IL240.IL_Fehlertext
			Get
				Return _realObject.IL_Fehlertext
			End Get
			Set(ByVal value As String)
				_realObject.IL_Fehlertext = value
			End Set
		End Property

		''' <summary>
		''' Nothing maps to Nothing in both directions. Otherwise the getter builds a new
		''' UserPropertyCollection wrapper on each read, over the record's own collection.
		''' </summary>
		Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL240.UserProperties
			Get
				If _realObject.UserProperties Is Nothing Then Return Nothing
				Return New UserPropertyCollection(_realObject.UserProperties)
			End Get
			Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
				If value Is Nothing Then
					_realObject.UserProperties = Nothing
				Else
					' Only the Interop90 UserPropertyCollection wrapper is accepted; CType throws
					' InvalidCastException for any other implementation of the COM interface. The
					' record then holds the unwrapped collection, not the wrapper.
					_realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
				End If
			End Set
		End Property

		''' <summary>
		''' Indexed by property name. The value passes as Object in both directions, with no
		''' conversion here.
		''' </summary>
		Public Property UserDefinedProperty(ByVal name As String) As Object Implements selreLio.EDI_IL240.UserDefinedProperty
			Get
				Return _realObject.UserDefinedProperty(name)
			End Get
			Set(ByVal value As Object)
				' The name goes through COMInteropHelper.HandleString before the write, while the
				' getter hands it over untouched.
				Sagede.Core.Tools.COMInteropHelper.HandleString(name)
				_realObject.UserDefinedProperty(name) = value
			End Set
		End Property
	End Class
End Namespace
