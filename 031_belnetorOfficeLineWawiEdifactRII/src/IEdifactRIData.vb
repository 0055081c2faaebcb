' Exposes EDIFACT invoice record groups to COM clients by wrapping objects from the business layer
' and forwarding every call to them. Each record class (EDI_RG210, EDI_RG220, EDI_RG300,
' EDI_RG400) keeps one private reference to its wrapped object, and each property reads or writes
' that object's matching member directly. The collection classes (EDI_RG200col, EDI_RG210col,
' EDI_RG220col) wrap a business-layer list. Their Add method unwraps a COM wrapper to reach the
' inner object, and their Item property wraps a list element in a new COM wrapper. GetRealObject
' is how one wrapper reaches the object inside another. Option Strict On forbids implicit
' narrowing and late binding, which is why every interface-to-class conversion below is written as
' an explicit CType.
Option Strict On
Option Explicit On 

Imports Sagede.Core.Tools

''' <summary>
''' ClassInterfaceType.None hides the class's own public surface from COM, so clients see only the
''' interfaces it implements, with _EDI_RG200col as the default. The ProgId and Guid are the
''' registration identity. Changing either breaks clients already bound to them.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG200col")>
<System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.abaIEdifactRI90._EDI_RG200col))>
<System.Runtime.InteropServices.GuidAttribute("2713c641-177e-4fa7-8753-922506f44727")>
<System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG200col
	Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_RG200, belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG200)
	Implements Global.abaIEdifactRI90.EDI_RG200col

	''' <summary>
	''' This wrapped list holds all of the collection's data. The wrapper keeps no items of its own,
	''' so Count, Clear, Remove and enumeration all report or change this list.
	''' </summary>
	Private _realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG200col



	''' <summary>
	''' Used on the .NET side to present an existing business-layer list to COM. The given list is
	''' stored as is, so changes made through this wrapper show up for every other holder of that
	''' list.
	''' </summary>
	Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG200col)
		Me._realObject = realObject
	End Sub
	''' <summary>
	''' Lets other wrappers and .NET code reach the underlying list, for example when a parent
	''' object needs the real collection instead of the COM facade.
	''' </summary>
	Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG200col
		Return _realObject
	End Function


	''' <summary>
	''' A class must have a public parameterless constructor for COM clients to create it by ProgId.
	''' This one starts the wrapper with a fresh, empty business-layer list.
	''' </summary>
	Public Sub New()
           MyBase.New
           _realObject = New belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG200col
       End Sub
	
''' <summary>
''' The CType succeeds only when the COM-side argument really is this assembly's EDI_RG200 wrapper.
''' Any other implementation of the interface raises InvalidCastException before the list is
''' touched. Only the inner object returned by GetRealObject is stored, so the wrapper passed in is
''' not kept. IVx is declared ByRef but is never reassigned.
''' </summary>
Public Sub Add(ByRef IVx As Global.abaIEdifactRI90.EDI_RG200) Implements Global.abaIEdifactRI90.EDI_RG200col.Add
_realObject.Add(CType(IVx, EDI_RG200).GetRealObject)
End Sub
''' <summary>
''' The index is handed to RemoveAt unchanged, so it follows the wrapped list's own numbering. There
''' is no shift for 1-based callers.
''' </summary>
Public Sub Remove(ByVal index As Integer) Implements Global.abaIEdifactRI90.EDI_RG200col.Remove
_realObject.RemoveAt(index)
End Sub
Public Function Count() As Integer Implements Global.abaIEdifactRI90.EDI_RG200col.Count
Return _realObject.Count
End Function
Public Sub Clear() Implements Global.abaIEdifactRI90.EDI_RG200col.Clear
_realObject.Clear()
End Sub
''' <summary>
''' The base collection class reaches the items through this override. Because the same list object
''' is returned, changes made through the base class and through Add or Remove here always affect
''' the same data.
''' </summary>
Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG200)
   Get
       Return _realObject
   End Get
End Property
''' <summary>
''' The base class enumerates through this override. The enumerator comes from the wrapped list, so
''' it yields business-layer objects, not COM wrappers.
''' </summary>
Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
   Get
       Return _realObject.GetEnumerator
   End Get
End Property
''' <summary>
''' Each read builds a new EDI_RG200 wrapper around the element at Index. Two reads of the same
''' index therefore give two different wrapper instances, which matters to COM clients that compare
''' references.
''' </summary>
Public ReadOnly Property Item(ByVal Index As Integer) As Global.abaIEdifactRI90.EDI_RG200 Implements Global.abaIEdifactRI90.EDI_RG200col.Item
   Get
       Return New EDI_RG200(_realObject.Item(Index))
   End Get
End Property
Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG200
Get
   Throw New Exception("not implemented")
End Get
End Property
''' <summary>
''' This method is the late-bound dispatch entry of the COM interface. A caller passes a function
''' number and a parameter array.
''' </summary>
Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements Global.abaIEdifactRI90.EDI_RG200col.vntUniversal
Dim lobjRet As Object

Select Case vlngFunction
' The Select has only a Case Else, so every function number raises VB error 5 with the number in
' the message. For example, 7 becomes " 7" through Str, since positive numbers get a leading
' space, then "7" after LTrim, giving "Nicht unterstützte Funktion 7!".
Case Else: Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
End Select

vntUniversal = lobjRet
End Function


	Public Function NewEnum() As Object Implements Global.abaIEdifactRI90.EDI_RG200col.NewEnum
		Return Nothing
	End Function
End Class

''' <summary>
''' The COM identity works as in EDI_RG200col: only the implemented interfaces are visible, and
''' _EDI_RG210 is the default. The Guid must stay stable for registered clients.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG210")>
<System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.abaIEdifactRI90._EDI_RG210))>
<System.Runtime.InteropServices.GuidAttribute("a0846f07-57be-470e-b6e7-17ab8543395a")>
<System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG210
	Implements Global.abaIEdifactRI90.EDI_RG210


	''' <summary>
	''' This is the single business-layer record behind this wrapper. Every property below reads or
	''' writes it directly, and nothing is cached here.
	''' </summary>
	Private _realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210

	''' <summary>
	''' Wraps an existing record without copying it. Collection Item getters use this constructor to
	''' hand list elements to COM.
	''' </summary>
	Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210)
           MyBase.New
           Me._realObject = realObject
       End Sub

	''' <summary>
	''' The COM creation path. It gives the wrapper a new, empty record so a client can fill it and
	''' then pass it to EDI_RG210col.Add.
	''' </summary>
	Public Sub New()
           MyBase.New
           _realObject = New belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210
       End Sub
	Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210
		Return _realObject
	End Function
   ''' <summary>
   ''' The reset is delegated to the wrapped record, so what Clear empties or resets is decided
   ''' there and not in this wrapper.
   ''' </summary>
   Public Sub Clear() Implements Global.abaIEdifactRI90.EDI_RG210.Clear
_realObject.Clear()
End Sub
''' <summary>
''' Key is stored but is not used for lookup anywhere in this file. The collections here reach items
''' only by position.
''' </summary>
Public Property Key() As String Implements Global.abaIEdifactRI90.EDI_RG210.Key
   Get
       Return _realObject.Key
   End Get
   Set
       _realObject.Key = Value
   End Set
End Property
''' <summary>
''' This property and the following ones up to PosNR forward reads and writes with no conversion,
''' rounding or range check. Any value a COM client sets lands unchanged on the wrapped record.
''' </summary>
Public Property Code() As String Implements Global.abaIEdifactRI90.EDI_RG210.Code
   Get
       Return _realObject.Code
   End Get
   Set
       _realObject.Code = Value
   End Set
End Property

Public Property Kalkulatiosstufe() As Integer Implements Global.abaIEdifactRI90.EDI_RG210.Kalkulatiosstufe
   Get
       Return _realObject.Kalkulatiosstufe
   End Get
   Set
       _realObject.Kalkulatiosstufe = Value
   End Set
End Property

Public Property Prozentsatz() As Double Implements Global.abaIEdifactRI90.EDI_RG210.Prozentsatz
   Get
       Return _realObject.Prozentsatz
   End Get
   Set
       _realObject.Prozentsatz = Value
   End Set
End Property

Public Property Betrag() As Double Implements Global.abaIEdifactRI90.EDI_RG210.Betrag
   Get
       Return _realObject.Betrag
   End Get
   Set
       _realObject.Betrag = Value
   End Set
End Property

Public Property Beschreibung() As String Implements Global.abaIEdifactRI90.EDI_RG210.Beschreibung
   Get
       Return _realObject.Beschreibung
   End Get
   Set
       _realObject.Beschreibung = Value
   End Set
End Property

Public Property Menge() As Double Implements Global.abaIEdifactRI90.EDI_RG210.Menge
   Get
       Return _realObject.Menge
   End Get
   Set
       _realObject.Menge = Value
   End Set
End Property

Public Property Mengeneinheit() As String Implements Global.abaIEdifactRI90.EDI_RG210.Mengeneinheit
   Get
       Return _realObject.Mengeneinheit
   End Get
   Set
       _realObject.Mengeneinheit = Value
   End Set
End Property

Public Property Mengenart() As Short Implements Global.abaIEdifactRI90.EDI_RG210.Mengenart
   Get
       Return _realObject.Mengenart
   End Get
   Set
       _realObject.Mengenart = Value
   End Set
End Property

Public Property Basisbetrag() As Double Implements Global.abaIEdifactRI90.EDI_RG210.Basisbetrag
   Get
       Return _realObject.Basisbetrag
   End Get
   Set
       _realObject.Basisbetrag = Value
   End Set
End Property

Public Property ediRate() As Double Implements Global.abaIEdifactRI90.EDI_RG210.ediRate
   Get
       Return _realObject.ediRate
   End Get
   Set
       _realObject.ediRate = Value
   End Set
End Property

Public Property MengeneinheitRate() As String Implements Global.abaIEdifactRI90.EDI_RG210.MengeneinheitRate
   Get
       Return _realObject.MengeneinheitRate
   End Get
   Set
       _realObject.MengeneinheitRate = Value
   End Set
End Property

Public Property MwStSatz() As Double Implements Global.abaIEdifactRI90.EDI_RG210.MwStSatz
   Get
       Return _realObject.MwStSatz
   End Get
   Set
       _realObject.MwStSatz = Value
   End Set
End Property

''' <summary>
''' The setter names its parameter value but assigns Value. VB names are case-insensitive, so both
''' refer to the same parameter.
''' </summary>
Public Property Konditionsart() As String Implements Global.abaIEdifactRI90.EDI_RG210.Konditionsart
Get
	Return _realObject.Konditionsart
End Get
Set(value As String)
	_realObject.Konditionsart = Value
End Set
End Property


Public Property PosNR() As Integer Implements Global.abaIEdifactRI90.EDI_RG210.PosNR
   Get
       Return _realObject.PosNR
   End Get
   Set
       _realObject.PosNR = Value
   End Set
End Property
Public Property Fehlernummer() As Integer Implements Global.abaIEdifactRI90.EDI_RG210.Fehlernummer
   Get
       Return _realObject.Fehlernummer
   End Get
   Set
       _realObject.Fehlernummer = Value
   End Set
End Property
Public Property FehlerText() As String Implements Global.abaIEdifactRI90.EDI_RG210.FehlerText
   Get
       ' The wrapped member is spelled Fehlertext, while the interface member is FehlerText. VB
       ' ignores case, so this binds to the same member.
       Return _realObject.Fehlertext
   End Get
   Set
       _realObject.Fehlertext = Value
   End Set
End Property

''' <summary>
''' This property translates between the COM user-property interface and the business-layer
''' user-property collection in both directions.
''' </summary>
Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements Global.abaIEdifactRI90.EDI_RG210.UserProperties
   Get
       ' Each read with a non-null inner collection builds a new interop wrapper around it. When
       ' the record has no collection, COM gets Nothing, not an empty wrapper.
       If _realObject.UserProperties Is Nothing Then Return Nothing Else Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
   End Get
   Set
       ' The setter unwraps with CType, so only this library's interop UserPropertyCollection is
       ' accepted. Any other implementation raises InvalidCastException. Assigning Nothing clears
       ' the record's collection.
       If Value Is Nothing Then _realObject.UserProperties = Nothing Else _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
   End Set
End Property

''' <summary>
''' As the Default property, a COM client can write record("Name") to read or write a user-defined
''' value by name.
''' </summary>
Default Public Property UserDefinedProperty(ByVal name As String) As Object Implements Global.abaIEdifactRI90.EDI_RG210.UserDefinedProperty
   Get
       Return _realObject.UserDefinedProperty(name)
   End Get
   Set
	' The name goes through COMInteropHelper.HandleString before the write. The getter does not
	' make this call, so only writes pass through it.
	COMInteropHelper.HandleString(name)
	_realObject.UserDefinedProperty(name) = Value
   End Set
End Property

End Class

''' <summary>
''' This is the same collection pattern as EDI_RG200col, applied to EDI_RG210 records. The ProgId,
''' Guid and default interface identify it to COM.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG210col")>
<System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.abaIEdifactRI90._EDI_RG210col))>
<System.Runtime.InteropServices.GuidAttribute("b3474f69-bafb-41b5-b97a-2e55040f7651")>
<System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class EDI_RG210col
	Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_RG210, belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210)
	Implements Global.abaIEdifactRI90.EDI_RG210col



	''' <summary>
	''' This inner list holds every EDI_RG210 record of the collection. GetRealList hands it to the
	''' base class, and the Add, Remove, Count and Clear methods all work on it.
	''' </summary>
	Private _realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210col

	Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210col)
           MyBase.New
           Me._realObject = realObject
       End Sub
	Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210col
		Return _realObject
	End Function

	Public Sub New()
           MyBase.New
           _realObject = New belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210col
       End Sub
   ''' <summary>
   ''' Only EDI_RG210 wrappers from this assembly pass the CType. The inner record is added, not the
   ''' COM wrapper.
   ''' </summary>
   Public Sub Add(ByRef IVx As Global.abaIEdifactRI90.EDI_RG210) Implements Global.abaIEdifactRI90.EDI_RG210col.Add
       _realObject.Add(CType(IVx, EDI_RG210).GetRealObject)
End Sub
Public Sub Remove(ByVal index As Integer) Implements Global.abaIEdifactRI90.EDI_RG210col.Remove
_realObject.RemoveAt(index)
End Sub
Public Function Count() As Integer Implements Global.abaIEdifactRI90.EDI_RG210col.Count
Return _realObject.Count
End Function
Public Sub Clear() Implements Global.abaIEdifactRI90.EDI_RG210col.Clear
_realObject.Clear()
End Sub
''' <summary>
''' The same list object is returned, so the base class and this class's methods always share one
''' set of records.
''' </summary>
Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210)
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
''' Returns a new EDI_RG210 wrapper on every call. Property writes through it go to the record
''' stored in the list, because the wrapper forwards to the element it was given.
''' </summary>
Public ReadOnly Property Item(ByVal Index As Integer) As Global.abaIEdifactRI90.EDI_RG210 Implements Global.abaIEdifactRI90.EDI_RG210col.Item
   Get
       Return New EDI_RG210(_realObject.Item(Index))
   End Get
End Property
Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG210
Get
   Throw New Exception("not implemented")
End Get
End Property
Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements Global.abaIEdifactRI90.EDI_RG210col.vntUniversal
Dim lobjRet As Object

Select Case vlngFunction
' Every function number ends here and raises error 5, just as in EDI_RG200col.vntUniversal.
Case Else: Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
End Select

vntUniversal = lobjRet
End Function


	Public Function NewEnum() As Object Implements Global.abaIEdifactRI90.EDI_RG210col.NewEnum
		Return Nothing
	End Function
End Class

''' <summary>
''' These attributes use explicit line-continuation underscores. Otherwise the COM identity follows
''' the same scheme as the other classes, with _EDI_RG220 as the default interface.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG220")> _
<System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.abaIEdifactRI90._EDI_RG220))> _
<System.Runtime.InteropServices.GuidAttribute("9c54a550-e193-4c46-aa0e-248ad34c26cd")> _
<System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class EDI_RG220

Implements Global.abaIEdifactRI90.EDI_RG220

''' <summary>
''' Holds the wrapped text record. Every member below reads and writes through Me._realObject.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220

Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220)
       MyBase.New()
       Me._realObject = realObject
   End Sub

''' <summary>
''' The COM creation path. It starts with a fresh text record that can later be added through
''' EDI_RG220col.Add.
''' </summary>
Public Sub New()
       MyBase.New()
       _realObject = New belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220
   End Sub
Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220
	Return _realObject
   End Function

   Public Sub Clear() Implements Global.abaIEdifactRI90.EDI_RG220.Clear
       Me._realObject.Clear()
   End Sub


   ''' <summary>
   ''' TextCode has no Implements clause. With ClassInterfaceType.None, COM clients therefore cannot
   ''' reach it, and only .NET code holding the EDI_RG220 class type can read or write it.
   ''' </summary>
   Public Property TextCode() As String
       Get
           Return Me._realObject.TextCode
       End Get
       Set(Value As String)
           Me._realObject.TextCode = Value
       End Set
   End Property

   ''' <summary>
   ''' Text1 through Text5 are five independent string slots, each forwarded unchanged. No
   ''' splitting, joining or length handling happens in this wrapper.
   ''' </summary>
   Public Property Text1() As String Implements Global.abaIEdifactRI90.EDI_RG220.Text1
       Get
           Return Me._realObject.Text1
       End Get
       Set(Value As String)
           Me._realObject.Text1 = Value
       End Set
   End Property

   Public Property Text2() As String Implements Global.abaIEdifactRI90.EDI_RG220.Text2
       Get
           Return Me._realObject.Text2
       End Get
       Set(Value As String)
           Me._realObject.Text2 = Value
       End Set
   End Property

   Public Property Text3() As String Implements Global.abaIEdifactRI90.EDI_RG220.Text3
       Get
           Return Me._realObject.Text3
       End Get
       Set(Value As String)
           Me._realObject.Text3 = Value
       End Set
   End Property

   Public Property Text4() As String Implements Global.abaIEdifactRI90.EDI_RG220.Text4
       Get
           Return Me._realObject.Text4
       End Get
       Set(Value As String)
           Me._realObject.Text4 = Value
       End Set
   End Property

   Public Property Text5() As String Implements Global.abaIEdifactRI90.EDI_RG220.Text5
       Get
           Return Me._realObject.Text5
       End Get
       Set(Value As String)
           Me._realObject.Text5 = Value
       End Set
   End Property

   Public Property PosNR() As Integer Implements Global.abaIEdifactRI90.EDI_RG220.PosNR
       Get
           Return Me._realObject.PosNR
       End Get
       Set(Value As Integer)
           Me._realObject.PosNR = Value
       End Set
   End Property

   Public Property Fehlernummer() As Integer Implements Global.abaIEdifactRI90.EDI_RG220.Fehlernummer
       Get
           Return Me._realObject.Fehlernummer
       End Get
       Set(Value As Integer)
           Me._realObject.Fehlernummer = Value
       End Set
   End Property

   Public Property FehlerText() As String Implements Global.abaIEdifactRI90.EDI_RG220.FehlerText
       Get
           ' The wrapped member is spelled Fehlertext. VB's case-insensitive binding maps it to
           ' this FehlerText property.
           Return Me._realObject.Fehlertext
       End Get
       Set(Value As String)
           Me._realObject.Fehlertext = Value
       End Set
   End Property

   Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements Global.abaIEdifactRI90.EDI_RG220.UserProperties
       Get
           ' A read creates a new interop wrapper each time, and Nothing is passed through as
           ' Nothing.
           If Me._realObject.UserProperties Is Nothing Then Return Nothing Else Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(Me._realObject.UserProperties) 
       End Get
       Set
           ' Unwrapping needs the interop UserPropertyCollection class. Assigning Nothing clears
           ' the record's collection.
           If Value Is Nothing Then Me._realObject.UserProperties = Nothing Else Me._realObject.UserProperties = CType(Value,Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject 
       End Set
   End Property

   Default Public Property UserDefinedProperty(name As String) As Object Implements Global.abaIEdifactRI90.EDI_RG220.UserDefinedProperty
       Get
           Return Me._realObject.UserDefinedProperty(name)
       End Get
       Set
           ' As in EDI_RG210, the name is passed to HandleString only on writes. Reads use the
           ' name exactly as given.
           COMInteropHelper.HandleString (name) 
           Me._realObject.UserDefinedProperty(name) = Value 
       End Set
   End Property

End Class

''' <summary>
''' The collection wrapper for EDI_RG220 records. Its structure matches EDI_RG210col.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG220col")> _
<System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.abaIEdifactRI90._EDI_RG220col))> _
<System.Runtime.InteropServices.GuidAttribute("9cd10d42-d740-40fc-80ae-c0396a6b7c40")> _
<System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class EDI_RG220col
   Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_RG220, belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220)
   Implements Global.abaIEdifactRI90.EDI_RG220col



''' <summary>
''' All EDI_RG220 items live in this inner list. This wrapper holds no items of its own.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220col

Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220col)
       MyBase.New
       Me._realObject = realObject
   End Sub
Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220col
	Return _realObject
End Function

   Public Sub New()
       MyBase.New
       _realObject = New belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220col
   End Sub
   ''' <summary>
   ''' The cast accepts only this assembly's EDI_RG220 wrapper, and the unwrapped record is what
   ''' gets stored.
   ''' </summary>
   Public Sub Add(ByRef IVx As Global.abaIEdifactRI90.EDI_RG220) Implements Global.abaIEdifactRI90.EDI_RG220col.Add
       _realObject.Add(CType(IVx, EDI_RG220).GetRealObject)
End Sub
Public Sub Remove(ByVal index As Integer) Implements Global.abaIEdifactRI90.EDI_RG220col.Remove
_realObject.RemoveAt(index)
End Sub
Public Function Count() As Integer Implements Global.abaIEdifactRI90.EDI_RG220col.Count
Return _realObject.Count
End Function
Public Sub Clear() Implements Global.abaIEdifactRI90.EDI_RG220col.Clear
_realObject.Clear()
End Sub
Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220)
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
''' Wraps the list element at Index in a new EDI_RG220 on every read.
''' </summary>
Public ReadOnly Property Item(ByVal Index As Integer) As Global.abaIEdifactRI90.EDI_RG220 Implements Global.abaIEdifactRI90.EDI_RG220col.Item
   Get
       Return New EDI_RG220(_realObject.Item(Index))
   End Get
End Property
Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG220
Get
   Throw New Exception("not implemented")
End Get
End Property
Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements Global.abaIEdifactRI90.EDI_RG220col.vntUniversal
Dim lobjRet As Object

Select Case vlngFunction
' With only Case Else present, any vlngFunction raises error 5 here.
Case Else: Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
End Select

vntUniversal = lobjRet
End Function


   Public Function NewEnum() As Object Implements Global.abaIEdifactRI90.EDI_RG220col.NewEnum
       Return Nothing
   End Function
End Class

''' <summary>
''' This wrapper has no companion collection in this file, so COM code handles EDI_RG300 as a single
''' object.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG300")> _
<System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.abaIEdifactRI90._EDI_RG300))> _
<System.Runtime.InteropServices.GuidAttribute("22cc96ed-5e81-4b8b-9e1b-c97c357a9e39")> _
<System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class EDI_RG300
Implements Global.abaIEdifactRI90.EDI_RG300



''' <summary>
''' The wrapped summary record. All reads and writes are forwarded to it.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG300

Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG300)
       MyBase.New
       Me._realObject = realObject
   End Sub

''' <summary>
''' The COM creation path. It starts a new, empty summary record.
''' </summary>
Public Sub New()
       MyBase.New
       _realObject = New belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG300
   End Sub
Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG300
	Return _realObject
   End Function
''' <summary>
''' Delegates the reset to the wrapped record. Which fields return to which defaults is decided
''' there.
''' </summary>
Public Sub Clear() Implements Global.abaIEdifactRI90.EDI_RG300.Clear
_realObject.Clear()
End Sub
''' <summary>
''' The total quantity and the gross and net totals are plain stored Doubles. Nothing here adds up
''' line items, so they match the positions only if the caller or the wrapped record keeps them in
''' step.
''' </summary>
Public Property Gesamtmenge() As Double Implements Global.abaIEdifactRI90.EDI_RG300.Gesamtmenge
   Get
       Return _realObject.Gesamtmenge
   End Get
   Set
       _realObject.Gesamtmenge = Value
   End Set
End Property

Public Property GesamtbetragBrutto() As Double Implements Global.abaIEdifactRI90.EDI_RG300.GesamtbetragBrutto
   Get
       Return _realObject.GesamtbetragBrutto
   End Get
   Set
       _realObject.GesamtbetragBrutto = Value
   End Set
End Property

Public Property GesamtbetragNetto() As Double Implements Global.abaIEdifactRI90.EDI_RG300.GesamtbetragNetto
   Get
       Return _realObject.GesamtbetragNetto
   End Get
   Set
       _realObject.GesamtbetragNetto = Value
   End Set
End Property

''' <summary>
''' The position count is stored as given. It is not derived from any collection's Count in this
''' file.
''' </summary>
Public Property AnzahlPositionen() As Integer Implements Global.abaIEdifactRI90.EDI_RG300.AnzahlPositionen
   Get
       Return _realObject.AnzahlPositionen
   End Get
   Set
       _realObject.AnzahlPositionen = Value
   End Set
End Property

Public Property Fehlernummer() As Integer Implements Global.abaIEdifactRI90.EDI_RG300.Fehlernummer
   Get
       Return _realObject.Fehlernummer
   End Get
   Set
       _realObject.Fehlernummer = Value
   End Set
End Property

Public Property FehlerText() As String Implements Global.abaIEdifactRI90.EDI_RG300.FehlerText
   Get
       Return _realObject.FehlerText
   End Get
   Set
       _realObject.FehlerText = Value
   End Set
End Property

Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements Global.abaIEdifactRI90.EDI_RG300.UserProperties
   Get
       ' A non-null inner collection is wrapped anew on each read, and a null one is returned as
       ' Nothing.
       If _realObject.UserProperties Is Nothing Then Return Nothing Else Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
   End Get
   Set
       ' Unwraps via CType, so only this library's interop UserPropertyCollection is accepted.
       ' Nothing clears the collection.
       If Value Is Nothing Then _realObject.UserProperties = Nothing Else _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
   End Set
End Property

Default Public Property UserDefinedProperty(ByVal name As String) As Object Implements Global.abaIEdifactRI90.EDI_RG300.UserDefinedProperty
   Get
       Return _realObject.UserDefinedProperty(name)
   End Get
   Set
' Only the write path calls HandleString on the name. The getter above passes the name through
' unchanged.
COMInteropHelper.HandleString(name)
       _realObject.UserDefinedProperty(name) = Value
   End Set
End Property

End Class
''' <summary>
''' The single-object wrapper for the EDI_RG400 record. Its COM identity follows the same pattern as
''' the other classes.
''' </summary>
<System.Runtime.InteropServices.ProgIdAttribute("abaIEdifactRI90.EDI_RG400")> _
<System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.abaIEdifactRI90._EDI_RG400))> _
<System.Runtime.InteropServices.GuidAttribute("fb52a60e-a0fc-4edc-be06-c5bd88ecf4aa")> _
<System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class EDI_RG400
 Implements Global.abaIEdifactRI90.EDI_RG400



''' <summary>
''' The wrapped totals record. All values below are forwarded to it without any arithmetic.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG400

Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG400)
       MyBase.New
       Me._realObject = realObject
   End Sub

''' <summary>
''' Creates a fresh totals record so a COM client can fill it from scratch.
''' </summary>
Public Sub New()
       MyBase.New
       _realObject = New belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG400
   End Sub
Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.RI.EDI_RG400
	Return _realObject
   End Function
Public Sub Clear() Implements Global.abaIEdifactRI90.EDI_RG400.Clear
_realObject.Clear()
End Sub
''' <summary>
''' This position count is stored independently of EDI_RG300.AnzahlPositionen. This wrapper does
''' nothing to keep the two equal.
''' </summary>
Public Property AnzahlPositionen() As Integer Implements Global.abaIEdifactRI90.EDI_RG400.AnzahlPositionen
   Get
       Return _realObject.AnzahlPositionen
   End Get
   Set
       _realObject.AnzahlPositionen = Value
   End Set
End Property

''' <summary>
''' Tax-rate slot 1 groups the rate with five amounts: goods amount, surcharges and discounts,
''' taxable amount, tax amount and total sales value. Slots 2 and 3 follow the same layout. No
''' amount is computed from the rate here.
''' </summary>
Public Property MwStSatz1() As Double Implements Global.abaIEdifactRI90.EDI_RG400.MwStSatz1
   Get
       Return _realObject.MwStSatz1
   End Get
   Set
       _realObject.MwStSatz1 = Value
   End Set
End Property

Public Property WarenbetragMwStSatz1() As Double Implements Global.abaIEdifactRI90.EDI_RG400.WarenbetragMwStSatz1
   Get
       Return _realObject.WarenbetragMwStSatz1
   End Get
   Set
       _realObject.WarenbetragMwStSatz1 = Value
   End Set
End Property

Public Property BetragZuAbschlaegeMwStSatz1() As Double Implements Global.abaIEdifactRI90.EDI_RG400.BetragZuAbschlaegeMwStSatz1
   Get
       Return _realObject.BetragZuAbschlaegeMwStSatz1
   End Get
   Set
       _realObject.BetragZuAbschlaegeMwStSatz1 = Value
   End Set
End Property

Public Property SteuerpflichtigerBetragMwStSatz1() As Double Implements Global.abaIEdifactRI90.EDI_RG400.SteuerpflichtigerBetragMwStSatz1
   Get
       Return _realObject.SteuerpflichtigerBetragMwStSatz1
   End Get
   Set
       _realObject.SteuerpflichtigerBetragMwStSatz1 = Value
   End Set
End Property

Public Property MwStBetrag1() As Double Implements Global.abaIEdifactRI90.EDI_RG400.MwStBetrag1
   Get
       Return _realObject.MwStBetrag1
   End Get
   Set
       _realObject.MwStBetrag1 = Value
   End Set
End Property

Public Property GesamtverkaufswertMwStSatz1() As Double Implements Global.abaIEdifactRI90.EDI_RG400.GesamtverkaufswertMwStSatz1
   Get
       Return _realObject.GesamtverkaufswertMwStSatz1
   End Get
   Set
       _realObject.GesamtverkaufswertMwStSatz1 = Value
   End Set
End Property

''' <summary>
''' Slot 2 has the same six fields as slot 1 and is forwarded to the matching members with suffix 2.
''' </summary>
Public Property MwStSatz2() As Double Implements Global.abaIEdifactRI90.EDI_RG400.MwStSatz2
   Get
       Return _realObject.MwStSatz2
   End Get
   Set
       _realObject.MwStSatz2 = Value
   End Set
End Property

Public Property WarenbetragMwStSatz2() As Double Implements Global.abaIEdifactRI90.EDI_RG400.WarenbetragMwStSatz2
   Get
       Return _realObject.WarenbetragMwStSatz2
   End Get
   Set
       _realObject.WarenbetragMwStSatz2 = Value
   End Set
End Property

Public Property BetragZuAbschlaegeMwStSatz2() As Double Implements Global.abaIEdifactRI90.EDI_RG400.BetragZuAbschlaegeMwStSatz2
   Get
       Return _realObject.BetragZuAbschlaegeMwStSatz2
   End Get
   Set
       _realObject.BetragZuAbschlaegeMwStSatz2 = Value
   End Set
End Property

Public Property SteuerpflichtigerBetragMwStSatz2() As Double Implements Global.abaIEdifactRI90.EDI_RG400.SteuerpflichtigerBetragMwStSatz2
   Get
       Return _realObject.SteuerpflichtigerBetragMwStSatz2
   End Get
   Set
       _realObject.SteuerpflichtigerBetragMwStSatz2 = Value
   End Set
End Property

Public Property MwStBetrag2() As Double Implements Global.abaIEdifactRI90.EDI_RG400.MwStBetrag2
   Get
       Return _realObject.MwStBetrag2
   End Get
   Set
       _realObject.MwStBetrag2 = Value
   End Set
End Property

Public Property GesamtverkaufswertMwStSatz2() As Double Implements Global.abaIEdifactRI90.EDI_RG400.GesamtverkaufswertMwStSatz2
   Get
       Return _realObject.GesamtverkaufswertMwStSatz2
   End Get
   Set
       _realObject.GesamtverkaufswertMwStSatz2 = Value
   End Set
End Property

''' <summary>
''' Slot 3 is the last tax-rate slot, with the same six fields. The interface offers no fourth slot,
''' so a document with more rates cannot be represented fully through this wrapper.
''' </summary>
Public Property MwStSatz3() As Double Implements Global.abaIEdifactRI90.EDI_RG400.MwStSatz3
   Get
       Return _realObject.MwStSatz3
   End Get
   Set
       _realObject.MwStSatz3 = Value
   End Set
End Property

Public Property WarenbetragMwStSatz3() As Double Implements Global.abaIEdifactRI90.EDI_RG400.WarenbetragMwStSatz3
   Get
       Return _realObject.WarenbetragMwStSatz3
   End Get
   Set
       _realObject.WarenbetragMwStSatz3 = Value
   End Set
End Property

Public Property BetragZuAbschlaegeMwStSatz3() As Double Implements Global.abaIEdifactRI90.EDI_RG400.BetragZuAbschlaegeMwStSatz3
   Get
       Return _realObject.BetragZuAbschlaegeMwStSatz3
   End Get
   Set
       _realObject.BetragZuAbschlaegeMwStSatz3 = Value
   End Set
End Property

Public Property SteuerpflichtigerBetragMwStSatz3() As Double Implements Global.abaIEdifactRI90.EDI_RG400.SteuerpflichtigerBetragMwStSatz3
   Get
       Return _realObject.SteuerpflichtigerBetragMwStSatz3
   End Get
   Set
       _realObject.SteuerpflichtigerBetragMwStSatz3 = Value
   End Set
End Property

Public Property MwStBetrag3() As Double Implements Global.abaIEdifactRI90.EDI_RG400.MwStBetrag3
   Get
       Return _realObject.MwStBetrag3
   End Get
   Set
       _realObject.MwStBetrag3 = Value
   End Set
End Property

Public Property GesamtverkaufswertMwStSatz3() As Double Implements Global.abaIEdifactRI90.EDI_RG400.GesamtverkaufswertMwStSatz3
   Get
       Return _realObject.GesamtverkaufswertMwStSatz3
   End Get
   Set
       _realObject.GesamtverkaufswertMwStSatz3 = Value
   End Set
End Property

''' <summary>
''' The overall totals that follow are stored as given. They are not summed from the three slots, so
''' the caller must keep, for example, gesamterMwStBetrag consistent with MwStBetrag1 to
''' MwStBetrag3.
''' </summary>
Public Property Gesamtverkaufswert() As Double Implements Global.abaIEdifactRI90.EDI_RG400.Gesamtverkaufswert
   Get
       Return _realObject.Gesamtverkaufswert
   End Get
   Set
       _realObject.Gesamtverkaufswert = Value
   End Set
End Property

Public Property gesamterMwStBetrag() As Double Implements Global.abaIEdifactRI90.EDI_RG400.gesamterMwStBetrag
   Get
       Return _realObject.gesamterMwStBetrag
   End Get
   Set
       _realObject.gesamterMwStBetrag = Value
   End Set
End Property

''' <summary>
''' The COM name is spelled with "ae", while the wrapped member is GesamtbetragderZuAbschläge with
''' an umlaut. This property maps the ASCII name to it.
''' </summary>
Public Property GesamtbetragderZuAbschlaege() As Double Implements Global.abaIEdifactRI90.EDI_RG400.GesamtbetragderZuAbschlaege
   Get
       Return _realObject.GesamtbetragderZuAbschläge
   End Get
   Set
       _realObject.GesamtbetragderZuAbschläge = Value
   End Set
End Property

Public Property gesamtersteuerpflichtigerBetrag() As Double Implements Global.abaIEdifactRI90.EDI_RG400.gesamtersteuerpflichtigerBetrag
   Get
       Return _realObject.gesamtersteuerpflichtigerBetrag
   End Get
   Set
       _realObject.gesamtersteuerpflichtigerBetrag = Value
   End Set
End Property

Public Property SkontofaehigerBetrag() As Double Implements Global.abaIEdifactRI90.EDI_RG400.SkontofaehigerBetrag
   Get
       Return _realObject.SkontofaehigerBetrag
   End Get
   Set
       _realObject.SkontofaehigerBetrag = Value
   End Set
End Property

Public Property Rechnungsendwert() As Double Implements Global.abaIEdifactRI90.EDI_RG400.Rechnungsendwert
   Get
       Return _realObject.Rechnungsendwert
   End Get
   Set
       _realObject.Rechnungsendwert = Value
   End Set
End Property

Public Property gesamterLeergutbetrag() As Double Implements Global.abaIEdifactRI90.EDI_RG400.gesamterLeergutbetrag
   Get
       Return _realObject.gesamterLeergutbetrag
   End Get
   Set
       _realObject.gesamterLeergutbetrag = Value
   End Set
End Property

''' <summary>
''' The currency is a free string passed through unchanged. No code or format is checked here.
''' </summary>
Public Property Waehrung() As String Implements Global.abaIEdifactRI90.EDI_RG400.Waehrung
   Get
       Return _realObject.Waehrung
   End Get
   Set
       _realObject.Waehrung = Value
   End Set
End Property

''' <summary>
''' The error number and error text are forwarded like the other fields. This wrapper neither sets
''' nor clears them on its own.
''' </summary>
Public Property Fehlernummer() As Integer Implements Global.abaIEdifactRI90.EDI_RG400.Fehlernummer
   Get
       Return _realObject.Fehlernummer
   End Get
   Set
       _realObject.Fehlernummer = Value
   End Set
End Property

Public Property FehlerText() As String Implements Global.abaIEdifactRI90.EDI_RG400.FehlerText
   Get
       Return _realObject.FehlerText
   End Get
   Set
       _realObject.FehlerText = Value
   End Set
End Property

Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements Global.abaIEdifactRI90.EDI_RG400.UserProperties
   Get
       ' Builds a new interop wrapper on each read when the record has a user-property collection.
       ' Otherwise it returns Nothing.
       If _realObject.UserProperties Is Nothing Then Return Nothing Else Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
   End Get
   Set
       ' The setter accepts only the interop UserPropertyCollection class, which the CType
       ' requires. Nothing clears the record's collection.
       If Value Is Nothing Then _realObject.UserProperties = Nothing Else _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
   End Set
End Property

Default Public Property UserDefinedProperty(ByVal name As String) As Object Implements Global.abaIEdifactRI90.EDI_RG400.UserDefinedProperty
   Get
       Return _realObject.UserDefinedProperty(name)
   End Get
   Set
' HandleString is applied to the name only before a write, matching the other record wrappers in
' this file.
COMInteropHelper.HandleString(name)
       _realObject.UserDefinedProperty(name) = Value
   End Set
End Property

End Class
