' Exposes a list of EDI_SR120 records to COM by wrapping one inner belnetor EDI_SR120col and
' converting between wrappers and inner objects at the boundary. Add unwraps an EDI_SR120 and
' stores its inner object, while Item wraps a stored entry in a new EDI_SR120 on each read.
' Remove, Count and Clear forward to the inner list. The VBCollectionBase overrides give the base
' class that same inner list and its enumerator.
Imports Sagede.OfficeLine.Interop90

Imports abaIEDIFACTSR90

<System.Runtime.InteropServices.ProgId("abaIEdifactSR90.EDI_SR120col"), System.Runtime.InteropServices.ComDefaultInterface(GetType(abaIEDIFACTSR90._EDI_SR120col)), System.Runtime.InteropServices.Guid("49ceded0-0c55-4491-93ca-ecb90fbb4924"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
 Public Class EDI_SR120col
   Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_SR120, belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120)

   Implements abaIEDIFACTSR90.EDI_SR120col

   Private _realObject As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120col

	Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120col)
     Me._realObject = realObject
   End Sub

   Public Sub New()
     Me._realObject = New belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120col()
   End Sub

	Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120col
     Return Me._realObject
   End Function

   ''' <summary>
   ''' IVx must be this library's own EDI_SR120 class, not just any implementation of the interface,
   ''' or CType throws InvalidCastException. Although IVx is passed ByRef, nothing is written back
   ''' to it.
   ''' </summary>
   Public Sub Add(ByRef IVx As abaIEDIFACTSR90.EDI_SR120) Implements abaIEDIFACTSR90.EDI_SR120col.Add
           Me._realObject.Add((CType(IVx, EDI_SR120)).GetRealObject())
       End Sub

	Public Sub Remove(ByVal index As Integer) Implements abaIEDIFACTSR90.EDI_SR120col.Remove
     Me._realObject.RemoveAt(index)
   End Sub

	Public Function Count() As Integer Implements abaIEDIFACTSR90.EDI_SR120col.Count
     Return Me._realObject.Count
   End Function

   Public Sub Clear() Implements abaIEDIFACTSR90.EDI_SR120col.Clear
     Me._realObject.Clear()
   End Sub

	Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120)
		Get
			Return Me._realObject
		End Get
	End Property

	Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
		Get
			Return Me._realObject.GetEnumerator()
		End Get
	End Property

	''' <summary>
	''' Every call creates a new wrapper, so two reads of the same index are different objects when
	''' compared by reference.
	''' </summary>
	Public ReadOnly Property Item(ByVal Index As Integer) As abaIEDIFACTSR90.EDI_SR120 Implements abaIEDIFACTSR90.EDI_SR120col.Item
		Get
       Return New EDI_SR120(Me._realObject.Item(Index))
     End Get
   End Property

	Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR120
		Get
       Throw New System.Exception("not implemented")
     End Get
   End Property

   ''' <summary>
   ''' Every function code falls through to Case Else and raises error 5. For vlngFunction = 3, Str
   ''' gives " 3", and LTrim removes the leading space, so the message reads "Nicht unterstützte
   ''' Funktion 3!".
   ''' </summary>
   Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements abaIEDIFACTSR90.EDI_SR120col.vntUniversal
     vntUniversal = Nothing

     Select Case vlngFunction
       Case Else
         Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
     End Select
   End Function

   Public Function NewEnum() As Object Implements abaIEDIFACTSR90.EDI_SR120col.NewEnum
     Return Nothing
   End Function
 End Class
