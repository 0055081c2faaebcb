' Presents an underlying EDI_ZA300Col list to COM as zalbeDex.EDI_ZA300Col. Overrides give the
' inherited VBCollectionBase the real list and enumerator. Add stores the record unwrapped from an
' EDI_ZA300, Item returns each stored record in a new EDI_ZA300, and Remove, Count and Clear
' forward to _realObject, the only holder of the items.
Option Explicit On
Option Strict On

Namespace belnetor.OfficeLine.Wawi.Edifact.ZA.Interop
    <System.Runtime.InteropServices.ProgId("zalbeDex.EDI_ZA300Col")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(zalbeDex._EDI_ZA300Col))> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("759eac27-785a-473d-b405-9229e54a85c6")> _
    Public Class EDI_ZA300Col
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_ZA300, belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300)
        Implements zalbeDex.EDI_ZA300Col

        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300Col

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300Col)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300Col()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300Col
            Return _realObject
        End Function

        Public Shadows Sub Add(ByRef IVx As zalbeDex.EDI_ZA300) Implements zalbeDex.EDI_ZA300Col.Add
            ' The argument must be an EDI_ZA300 wrapper from this namespace; any other
            ' implementation throws InvalidCastException and Nothing throws
            ' NullReferenceException. The list receives the record, not the wrapper.
            _realObject.Add(CType(IVx, EDI_ZA300).GetRealObject)
        End Sub

        Public Shadows Sub Remove(ByVal index As Integer) Implements zalbeDex.EDI_ZA300Col.Remove
            ' The index is not translated from one-based COM numbering; RemoveAt receives it as
            ' given.
            _realObject.RemoveAt(index)
        End Sub

        Public Function Count() As Integer Implements zalbeDex.EDI_ZA300Col.Count
            Return _realObject.Count
        End Function

        Public Shadows Sub Clear() Implements zalbeDex.EDI_ZA300Col.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' The inherited base class reaches the items through this override.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300)
            Get
                Return _realObject
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator()
            End Get
        End Property

        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As zalbeDex.EDI_ZA300 Implements zalbeDex.EDI_ZA300Col.Item
            Get
                ' Each call builds a new wrapper, so identical reads return distinct COM objects.
                Return New EDI_ZA300(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
            Select Case vlngFunction
                Case Else
                    ' The only branch is Case Else, so every code raises error 5. Str gives " 3"
                    ' for 3, and LTrim leaves "3" in the message.
                    Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
            End Select
            Return Nothing
        End Function

        Public Function NewEnum() As Object Implements zalbeDex.EDI_ZA300Col.NewEnum
            Return Nothing
        End Function
    End Class
End Namespace
