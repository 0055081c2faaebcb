' Presents an underlying EDI_ZA200Col list to COM as zalbeDex.EDI_ZA200Col. Three overrides give
' the inherited VBCollectionBase the real list and enumerator. The COM-facing members convert in
' both directions: Add unwraps an EDI_ZA200 to its record before storing it, Item wraps a stored
' record in a new EDI_ZA200, and Remove, Count and Clear pass straight through. The list itself
' lives only in _realObject.
Option Explicit On
Option Strict On

Namespace belnetor.OfficeLine.Wawi.Edifact.ZA.Interop

    <System.Runtime.InteropServices.ProgId("zalbeDex.EDI_ZA200Col")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(zalbeDex._EDI_ZA200Col))> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("0dbfcc4a-a161-4a4d-9723-3c79fea369fe")> _
    Public Class EDI_ZA200Col
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_ZA200, belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200)
        Implements zalbeDex.EDI_ZA200Col

        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200Col

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200Col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200Col()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200Col
            Return _realObject
        End Function

        ''' <summary>
        ''' IVx must be an EDI_ZA200 wrapper from this namespace. CType throws InvalidCastException
        ''' for any other implementation, and Nothing fails with NullReferenceException at
        ''' GetRealObject. The record is stored, not the wrapper.
        ''' </summary>
        Public Shadows Sub Add(ByRef IVx As zalbeDex.EDI_ZA200) Implements zalbeDex.EDI_ZA200Col.Add
            _realObject.Add(CType(IVx, EDI_ZA200).GetRealObject)
        End Sub

        Public Shadows Sub Remove(ByVal index As Integer) Implements zalbeDex.EDI_ZA200Col.Remove
            ' The index goes to RemoveAt unchanged, so it follows the underlying list's numbering;
            ' no shift from one-based COM numbering is applied.
            _realObject.RemoveAt(index)
        End Sub

        Public Function Count() As Integer Implements zalbeDex.EDI_ZA200Col.Count
            Return _realObject.Count
        End Function

        Public Shadows Sub Clear() Implements zalbeDex.EDI_ZA200Col.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' The base class works on the list through this property.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200)
            Get
                Return _realObject
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator()
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As zalbeDex.EDI_ZA200 Implements zalbeDex.EDI_ZA200Col.Item
            Get
                ' Every call builds a new wrapper, so reading the same index twice gives two
                ' distinct COM objects.
                Return New EDI_ZA200(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA200
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
            Select Case vlngFunction
                Case Else
                    ' The Select has only Case Else, so every code raises VB error 5. Str puts a
                    ' space before non-negative numbers and LTrim removes it, so 7 gives " 7" and
                    ' then "7".
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
            End Select
            Return Nothing
        End Function

        Public Function NewEnum() As Object Implements zalbeDex.EDI_ZA200Col.NewEnum
            Return Nothing
        End Function
    End Class
End Namespace
