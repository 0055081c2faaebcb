' Presents the underlying list of position texts to COM as a collection. Add stores the real
' object unwrapped from an EDI_BestPosText, and Item wraps a stored object again on every read.
' Remove, Count and Clear forward directly. The base VBCollectionBase works on the same list
' through GetRealList and GetRealEnumerator.
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung
Imports Sagede.OfficeLine.Interop90

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

    <System.Runtime.InteropServices.ProgId("selviMex.EDI_BestPosTextCol")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
  <System.Runtime.InteropServices.ComDefaultInterface(GetType(selviMex._EDI_BestPosTextCol))> _
    <System.Runtime.InteropServices.Guid("033055f8-02ee-4343-ac58-0351bc83981f")> _
    Public Class EDI_BestPosTextCol
        Inherits VBCollectionBase(Of EDI_BestPosText, belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosText)
        Implements selviMex.EDI_BestPosTextCol

        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosTextCol

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosTextCol)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosTextCol()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosTextCol
            Return _realObject
        End Function

        ''' <summary>
        ''' The cast accepts only this assembly's EDI_BestPosText wrapper; another implementation of
        ''' the COM interface raises InvalidCastException and nothing is added.
        ''' </summary>
        Public Sub Add(ByRef IVx As selviMex.EDI_BestPosText) Implements selviMex.EDI_BestPosTextCol.Add
            _realObject.Add(CType(IVx, EDI_BestPosText).GetRealObject)
        End Sub

        ''' <summary>
        ''' The index is handed to RemoveAt unchanged and follows the underlying list's base.
        ''' </summary>
        Public Sub Remove(Index As Integer) Implements selviMex.EDI_BestPosTextCol.Remove
            _realObject.RemoveAt(Index)
        End Sub

        Public Function Count() As Integer Implements selviMex.EDI_BestPosTextCol.Count
            Return _realObject.Count()
        End Function

        Public Sub Clear() Implements selviMex.EDI_BestPosTextCol.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Shadows replaces the base Item for COM. Each read returns a new wrapper, so reads of one
        ''' index are not the same COM object.
        ''' </summary>
        Shadows ReadOnly Property Item(Index As Integer) As selviMex.EDI_BestPosText Implements selviMex.EDI_BestPosTextCol.Item
            Get
                Return New EDI_BestPosText(Me._realObject(Index))
            End Get
        End Property


        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosText)
            Get
                Return Me._realObject
            End Get
        End Property

        ''' <summary>
        ''' Enumeration yields the underlying real objects, not EDI_BestPosText wrappers.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return Me._realObject.GetEnumerator
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosText
            Get
                Throw New Exception("not implemented")
            End Get
        End Property

        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
            vntUniversal = Nothing

            Select Case vlngFunction

                ' Every function number reaches Case Else and raises VB error 5. Str(12) gives "
                ' 12" and LTrim removes the space, so the message reads "Nicht unterstützte
                ' Funktion 12!".
                Case Else
                    Err.Raise(5, "solnoLin (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
            End Select
        End Function

        Public Function NewEnum() As Object
            Return Nothing
        End Function

    End Class
End Namespace
