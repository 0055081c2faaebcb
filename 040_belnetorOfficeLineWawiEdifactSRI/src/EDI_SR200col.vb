' Exposes a list of EDI_SR200 position records to COM by wrapping one inner belnetor EDI_SR200col.
' Items are unwrapped on Add and re-wrapped in a new EDI_SR200 on each Item read. Remove, Count
' and Clear forward directly to the inner list. The overrides give VBCollectionBase that same
' inner list and its enumerator, so the base class and this wrapper work on one store.
Imports Sagede.OfficeLine.Interop90

Imports abaIEDIFACTSR90

<System.Runtime.InteropServices.ProgId("abaIEdifactSR90.EDI_SR200col"), System.Runtime.InteropServices.ComDefaultInterface(GetType(abaIEDIFACTSR90._EDI_SR200col)), System.Runtime.InteropServices.Guid("d113804c-2083-444f-a40e-1fe983eccd30"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
 Public Class EDI_SR200col
   Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_SR200, belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200)
   Implements abaIEDIFACTSR90.EDI_SR200col

   Private _realObject As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200col

	Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200col)
     Me._realObject = realObject
   End Sub

   Public Sub New()
     Me._realObject = New belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200col()
   End Sub

	Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200col
     Return Me._realObject
   End Function

   ''' <summary>
   ''' CType requires IVx to be this library's own EDI_SR200 class; any other implementation of the
   ''' interface throws InvalidCastException. The ByRef argument is never written back.
   ''' </summary>
   Public Sub Add(ByRef IVx As abaIEDIFACTSR90.EDI_SR200) Implements abaIEDIFACTSR90.EDI_SR200col.Add
           Me._realObject.Add((CType(IVx, EDI_SR200)).GetRealObject())
       End Sub

	Public Sub Remove(ByVal index As Integer) Implements abaIEDIFACTSR90.EDI_SR200col.Remove
     Me._realObject.RemoveAt(index)
   End Sub

	Public Function Count() As Integer Implements abaIEDIFACTSR90.EDI_SR200col.Count
     Return Me._realObject.Count
   End Function

   Public Sub Clear() Implements abaIEDIFACTSR90.EDI_SR200col.Clear
     Me._realObject.Clear()
   End Sub

	Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200)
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
	''' Each call wraps the entry in a fresh EDI_SR200, so repeated reads of one index are never the
	''' same object by reference.
	''' </summary>
	Public ReadOnly Property Item(ByVal Index As Integer) As abaIEDIFACTSR90.EDI_SR200 Implements abaIEDIFACTSR90.EDI_SR200col.Item
		Get
       Return New EDI_SR200(Me._realObject.Item(Index))
     End Get
   End Property

	Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.SR.EDI_SR200
		Get
       Throw New System.Exception("not implemented")
     End Get
   End Property

   ''' <summary>
   ''' There is no supported function code: every value reaches Case Else and raises error 5, whose
   ''' message carries the code with Str's leading space removed by LTrim, so 7 gives "Nicht
   ''' unterstützte Funktion 7!".
   ''' </summary>
   Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements abaIEDIFACTSR90.EDI_SR200col.vntUniversal
     vntUniversal = Nothing

     Select Case vlngFunction
       Case Else
         Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
     End Select
   End Function

   Public Function NewEnum() As Object Implements abaIEDIFACTSR90.EDI_SR200col.NewEnum
     Return Nothing
   End Function
 End Class
