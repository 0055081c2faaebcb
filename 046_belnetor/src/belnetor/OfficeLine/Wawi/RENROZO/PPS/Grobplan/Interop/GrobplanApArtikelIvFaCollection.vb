' Exposes a collection of GrobplanApArtikelIntervallFa entities to COM clients as
' GrobplanApArtikelIvFa wrappers around the collection held in _realObject. Add, Count, Clear and
' the key lookup work on that collection directly. Enumeration, Item and Remove go through the
' VBCollectionBase members, which this class serves through its GetRealEnumerator, GetRealItem and
' GetRealList overrides. Items passed in are unwrapped with GetRealObject, and a found entity
' comes back inside a new wrapper.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.Grobplan

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>
    ''' Stellt eine Klasse zum Aufruf der belnetor.OfficeLine.Wawi.RENROZO.PPS.Entity
    '''  aus den COM-Anwendungen zur Verfügung.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("d4cf29eb-1ee2-47ff-b568-5c8b9c5f4da8")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(selveZo._GrobplApArtikelIvFaCol))> _
    <System.Runtime.InteropServices.ProgId("selveZo.GrobplApArtikelIvFaCol")> _
    Public Class GrobplanApArtikelIvFaCollection
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of GrobplanApArtikelIvFa, GrobplanApArtikelIntervallFa)
        Implements selveZo.GrobplApArtikelIvFaCol

        ''' <summary>
        ''' Entity collection shared by all members. It is assigned in the constructors, and Add,
        ''' Count, Clear and ItemByKey use it without a Nothing check.
        ''' </summary>
        Private _realObject As GrobplanApArtikelIntervallFaCollection

        Public Sub New()
            ' Gives the wrapper a new entity collection of its own, for COM activation by ProgId.
            _realObject = New GrobplanApArtikelIntervallFaCollection()
        End Sub

        Public Sub New(ByVal realObject As GrobplanApArtikelIntervallFaCollection)
            ' Keeps the caller's reference, so changes made through this wrapper land in that same
            ' collection.
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' All three GetEnumerator members end in the base enumerator, so enumeration from .NET and
        ''' from COM behaves the same.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator
            Return MyBase.GetEnumerator
        End Function

        Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator1
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements selveZo._GrobplApArtikelIvFaCol.GetEnumerator
            Return Me.GetEnumerator1
        End Function


        Public Shadows ReadOnly Property Item(ByVal Index As Integer) As selveZo.GrobplApArtikelIvFa Implements selveZo.GrobplApArtikelIvFaCol.Item
            Get
                ' Shadows hides the base Item for callers typed as this class. The base result is
                ' returned as the COM interface type.
                Return MyBase.Item(Index)
            End Get
        End Property

        Public Function GetRealObject() As GrobplanApArtikelIntervallFaCollection
            Return _realObject
        End Function

        Public Sub Add(ByVal oItem As selveZo.GrobplApArtikelIvFa) Implements selveZo.GrobplApArtikelIvFaCol.Add
            ' Only a GrobplanApArtikelIvFa instance is accepted: another implementation of the
            ' interface makes CType throw InvalidCastException, and Nothing fails on
            ' GetRealObject.
            _realObject.Add(CType(oItem, GrobplanApArtikelIvFa).GetRealObject)
        End Sub

        Public ReadOnly Property Count() As Integer Implements selveZo.GrobplApArtikelIvFaCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property

        Public Shadows Sub Remove(ByVal index As Integer) Implements selveZo.GrobplApArtikelIvFaCol.Remove
            ' Removal by index is delegated to the base RemoveAt, while Clear works on _realObject
            ' directly.
            MyBase.RemoveAt(index)
        End Sub


        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As GrobplanApArtikelIntervallFa
            Get
                ' The string index is converted with CInt, which throws InvalidCastException for
                ' non-numeric text and rounds half values to even, so "4.5" becomes 4.
                Sagede.Core.Tools.COMInteropHelper.HandleString(index)
                Return _realObject.Item(CInt(index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of GrobplanApArtikelIntervallFa)
            Get
                If _realObject Is Nothing Then
                    _realObject = Nothing
                End If
                Return Me._realObject
            End Get
        End Property

        Public Shadows Sub Clear() Implements selveZo.GrobplApArtikelIvFaCol.Clear
            _realObject.Clear()
        End Sub

        Public ReadOnly Property ItemByKey(ByVal Key As String) As selveZo.GrobplApArtikelIvFa Implements selveZo.GrobplApArtikelIvFaCol.ItemByKey
            Get
                ' The key string is passed on as it is, without the COMInteropHelper.HandleString
                ' call that GetRealItem makes. A miss yields Nothing, and each hit yields a new
                ' wrapper object.
                Dim val As GrobplanApArtikelIntervallFa = _realObject.ItemByKey(Key)
                If val Is Nothing Then
                    Return Nothing
                Else
                    Return New GrobplanApArtikelIvFa(val)
                End If
            End Get
        End Property

    End Class

End Namespace
