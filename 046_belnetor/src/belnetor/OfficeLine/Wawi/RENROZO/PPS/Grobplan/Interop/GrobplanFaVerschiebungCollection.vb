' Exposes a collection of GrobplanFaVerschiebung entities to COM clients as GrobplanFaVerschiebung
' wrappers around the entity collection in _realObject. Add, Count, Clear, Exists and RemoveByItem
' work on that collection directly. Enumeration, Item and removal by index run through the
' VBCollectionBase members, which this class serves through its GetReal overrides. Items are
' unwrapped with GetRealObject, so the collection stores whichever entity the wrapper held at the
' time of the call.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>
    ''' Stellt eine Klasse zum Aufruf der belnetor.OfficeLine.Wawi.RENROZO.PPS.Entity
    ''' aus den COM-Anwendungen zur Verfügung.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("4be09c59-ce97-4d28-82c4-4ac63adf8b44")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(selveZo._GrobplFaVerschiebungCol))> _
    <System.Runtime.InteropServices.ProgId("selveZo.GrobplFaVerschiebungCol")> _
    Public Class GrobplanFaVerschiebungCollection
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of GrobplanFaVerschiebung, Entity.Grobplan.GrobplanFaVerschiebung)
        Implements selveZo.GrobplFaVerschiebungCol

        ''' <summary>
        ''' Entity collection from the parent namespace, fully qualified because it has the same
        ''' simple name as this wrapper class.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanFaVerschiebungCollection

        Public Sub New()
            ' For COM activation by ProgId; gives the wrapper its own new entity collection.
            _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanFaVerschiebungCollection()
        End Sub

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanFaVerschiebungCollection)
            ' Keeps the caller's reference, so additions and removals made here change that
            ' collection.
            _realObject = realObject
        End Sub

        Public Function GetEnumerator1() As System.Collections.IEnumerator
            Return MyBase.GetEnumerator
        End Function

        Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator1
        End Function

        ''' <summary>
        ''' Not bound to the COM interface. Like the other two enumerator members, it returns the
        ''' base enumerator.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Me.GetEnumerator1
        End Function

        Public Shadows ReadOnly Property Item(ByVal Index As Integer) As selveZo.GrobplFaVerschiebung Implements selveZo.GrobplFaVerschiebungCol.Item
            Get
                Return MyBase.Item(Index)
            End Get
        End Property

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanFaVerschiebungCollection
            Return _realObject
        End Function

        Public Sub Add(ByVal oItem As selveZo.GrobplFaVerschiebung) Implements selveZo.GrobplFaVerschiebungCol.Add
            ' Stores the entity the wrapper holds right now. A later Initialize on the same
            ' wrapper does not change what this collection holds. Arguments that are not
            ' GrobplanFaVerschiebung instances make CType throw InvalidCastException.
            _realObject.Add(CType(oItem, GrobplanFaVerschiebung).GetRealObject)
        End Sub

        Public ReadOnly Property Count() As Integer Implements selveZo.GrobplFaVerschiebungCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property

        Public Shadows Sub Remove(ByVal index As Integer) Implements selveZo.GrobplFaVerschiebungCol.Remove
            ' Removes by position through the base RemoveAt, whereas RemoveByItem removes by
            ' entity on _realObject.
            MyBase.RemoveAt(index)
        End Sub


        Public Shadows Function Exists(ByVal key As String) As Boolean Implements selveZo.GrobplFaVerschiebungCol.Exists
            ' The key goes through HandleString before the entity collection checks whether it is
            ' present.
            Sagede.Core.Tools.COMInteropHelper.HandleString(key)
            Return _realObject.Exists(key)
        End Function

        Public Shadows Sub RemoveByItem(ByVal oItem As selveZo.GrobplFaVerschiebung) Implements selveZo.GrobplFaVerschiebungCol.RemoveByItem
            ' Removes the wrapper's current entity. If Initialize has replaced that entity since
            ' Add, this targets the new entity, not the stored one.
            _realObject.Remove(CType(oItem, GrobplanFaVerschiebung).GetRealObject)
        End Sub

        Public Shadows Sub Clear() Implements selveZo.GrobplFaVerschiebungCol.Clear
            _realObject.Clear()
        End Sub

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As Entity.Grobplan.GrobplanFaVerschiebung
            Get
                ' CInt converts the string index, throwing InvalidCastException for non-numeric
                ' text and rounding half values to even ("0.5" becomes 0).
                Sagede.Core.Tools.COMInteropHelper.HandleString(index)
                Return _realObject.Item(CInt(index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of Entity.Grobplan.GrobplanFaVerschiebung)
            Get
                If _realObject Is Nothing Then _realObject = Nothing
                Return Me._realObject
            End Get
        End Property

    End Class

End Namespace
