' Presents the underlying position list to COM as a collection. Add unwraps EDI_BestPos wrappers
' and stores their real objects, while Item wraps a stored object in a new EDI_BestPos on each
' access. Remove, Count and Clear forward directly. VBCollectionBase reaches the same list through
' GetRealList and GetRealEnumerator, so COM access and base-class operations work on one list.
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung
Imports Sagede.OfficeLine.Interop90

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

    <System.Runtime.InteropServices.ProgId("selviMex.EDI_BestPosCol")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
     <System.Runtime.InteropServices.ComDefaultInterface(GetType(selviMex._EDI_BestPosCol))> _
    <System.Runtime.InteropServices.Guid("c76629e7-c0f9-4da1-b78a-98c32b34b86a")> _
    Public Class EDI_BestPosCol
        Inherits VBCollectionBase(Of EDI_BestPos, belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPos)
        Implements selviMex.EDI_BestPosCol

        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosCol

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosCol)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosCol()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosCol
            Return _realObject
        End Function

        ''' <summary>
        ''' The CType succeeds only for this assembly's EDI_BestPos wrapper; any other COM
        ''' implementation of the interface raises InvalidCastException before anything is added.
        ''' </summary>
        Public Sub Add(ByRef IVx As selviMex.EDI_BestPos) Implements selviMex.EDI_BestPosCol.Add
            _realObject.Add(CType(IVx, EDI_BestPos).GetRealObject)
        End Sub

        ''' <summary>
        ''' Index goes to RemoveAt unchanged, so it follows the base of the underlying list, and an
        ''' out-of-range index fails there.
        ''' </summary>
        Public Sub Remove(Index As Integer) Implements selviMex.EDI_BestPosCol.Remove
            _realObject.RemoveAt(Index)
        End Sub

        Public Function Count() As Integer Implements selviMex.EDI_BestPosCol.Count
            Return _realObject.Count()
        End Function

        Public Sub Clear() Implements selviMex.EDI_BestPosCol.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Shadows hides the base Item so that COM gets a selviMex.EDI_BestPos. Each call builds a
        ''' new wrapper, so two reads of one index are different COM objects.
        ''' </summary>
        Shadows ReadOnly Property Item(Index As Integer) As selviMex.EDI_BestPos Implements selviMex.EDI_BestPosCol.Item
            Get
                Return New EDI_BestPos(Me._realObject(Index))
            End Get
        End Property

        ''' <summary>
        ''' Returns the field itself, not a copy, so list operations in the base class act on the
        ''' same list that Add and Remove change.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPos)
            Get
                Return Me._realObject
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return Me._realObject.GetEnumerator
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPos
            Get
                Throw New Exception("not implemented")
            End Get
        End Property


        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object
            vntUniversal = Nothing

            Select Case vlngFunction

                ' With no other branches, every function number raises VB error 5. For
                ' vlngFunction = 7, Str gives " 7" and LTrim drops the space, so the message ends
                ' in "Funktion 7!".
                Case Else
                    Err.Raise(5, "solnoLin (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")
            End Select
        End Function

        Public Function NewEnum() As Object
            Return Nothing
        End Function

    End Class
End Namespace
