' Presents an underlying EDI_ZA250Col list to COM as zalbeDex.EDI_ZA250Col. Overrides give the
' inherited VBCollectionBase the real list and enumerator. Add unwraps each EDI_ZA250 to its
' record before storing it, Item wraps stored records in new EDI_ZA250 objects, and Remove, Count
' and Clear pass through to _realObject, which alone holds the items.
Option Explicit On
Option Strict On

Namespace belnetor.OfficeLine.Wawi.Edifact.ZA.Interop
    <System.Runtime.InteropServices.ProgId("zalbeDex.EDI_ZA250Col")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(zalbeDex._EDI_ZA250Col))> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("e62ffde8-3303-4689-b71f-07202c86e02e")> _
    Public Class EDI_ZA250Col
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_ZA250, belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250)
        Implements zalbeDex.EDI_ZA250Col

        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250Col

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250Col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250Col()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250Col
            Return _realObject
        End Function

        Public Shadows Sub Add(ByRef IVx As zalbeDex.EDI_ZA250) Implements zalbeDex.EDI_ZA250Col.Add
            ' Only this namespace's EDI_ZA250 wrapper gets past the CType; another implementation
            ' throws InvalidCastException, and Nothing throws NullReferenceException at
            ' GetRealObject. The record is stored, not the wrapper.
            _realObject.Add(CType(IVx, EDI_ZA250).GetRealObject)
        End Sub

        Public Shadows Sub Remove(ByVal index As Integer) Implements zalbeDex.EDI_ZA250Col.Remove
            ' The index reaches RemoveAt as given, with no conversion from one-based COM
            ' numbering.
            _realObject.RemoveAt(index)
        End Sub

        Public Function Count() As Integer Implements zalbeDex.EDI_ZA250Col.Count
            Return _realObject.Count
        End Function

        Public Shadows Sub Clear() Implements zalbeDex.EDI_ZA250Col.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' The base class reaches the list's items through this override.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250)
            Get
                Return _realObject
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator()
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As zalbeDex.EDI_ZA250 Implements zalbeDex.EDI_ZA250Col.Item
            Get
                ' A new wrapper is created per read, so two reads of one index are different COM
                ' objects.
                Return New EDI_ZA250(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
            Select Case vlngFunction
                Case Else
                    ' Every code falls to Case Else and raises error 5. LTrim strips the space Str
                    ' adds before non-negative numbers, so 12 appears as "12".
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
            End Select
            Return Nothing
        End Function

        Public Function NewEnum() As Object Implements zalbeDex.EDI_ZA250Col.NewEnum
            Return Nothing
        End Function
    End Class
End Namespace
