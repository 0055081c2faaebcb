' Exposes a collection of GrobplanApArtikelIntervall entities to COM clients as
' GrobplanApArtikelIv wrappers, and keeps the entity collection in _realObject. Add, Count and
' Clear work directly on that collection. Enumeration, indexed access and Remove go through the
' VBCollectionBase members, and this class feeds those members through its GetRealEnumerator,
' GetRealItem and GetRealList overrides. Items passed in from COM are unwrapped with GetRealObject
' before they are stored. A lookup by date builds a new GrobplanApArtikelIv around the entity it
' finds.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.Grobplan

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>
    ''' Stellt eine Klasse zum Aufruf der belnetor.OfficeLine.Wawi.RENROZO.PPS.Entity
    ''' aus den COM-Anwendungen zur Verfügung.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("ba5382a9-fdfe-47c1-acd0-f69aa0b9303d")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(selveZo._GrobplApArtikelIvCol))> _
    <System.Runtime.InteropServices.ProgId("selveZo.GrobplApArtikelIvCol")> _
    Public Class GrobplanApArtikelIvCollection
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of GrobplanApArtikelIv, GrobplanApArtikelIntervall)
        Implements selveZo.GrobplApArtikelIvCol

        ''' <summary>
        ''' Entity collection that every member here works on. It is assigned in the constructors,
        ''' and Add, Count and Clear dereference it without a check.
        ''' </summary>
        Private _realObject As GrobplanApArtikelIntervallCollection

        Public Sub New()
            ' The parameterless constructor is the one COM activation by ProgId uses, and it gives
            ' the wrapper a new entity collection of its own.
            _realObject = New GrobplanApArtikelIntervallCollection()
        End Sub

        Public Sub New(ByVal realObject As GrobplanApArtikelIntervallCollection)
            ' Stores the reference, not a copy, so anything added or cleared through this wrapper
            ' also changes the caller's collection. If Nothing is passed here, Add, Count and
            ' Clear throw NullReferenceException.
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' All three GetEnumerator members return the VBCollectionBase enumerator, so the .NET
        ''' IEnumerable path and the COM interface path walk the items the same way.
        ''' </summary>
        Public Function GetEnumerator1() As System.Collections.IEnumerator
            Return MyBase.GetEnumerator
        End Function

        Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator1
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements selveZo._GrobplApArtikelIvCol.GetEnumerator
            Return Me.GetEnumerator1
        End Function

        Public Function GetRealObject() As GrobplanApArtikelIntervallCollection
            Return _realObject
        End Function

        Public Sub Add(ByVal oItem As selveZo.GrobplApArtikelIv) Implements selveZo.GrobplApArtikelIvCol.Add
            ' The argument must be a GrobplanApArtikelIv instance. CType throws
            ' InvalidCastException for any other implementation of the interface. Nothing passes
            ' the cast and then fails on GetRealObject with NullReferenceException.
            _realObject.Add(CType(oItem, GrobplanApArtikelIv).GetRealObject)
        End Sub

        Public ReadOnly Property Count() As Integer Implements selveZo.GrobplApArtikelIvCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property

        Public Shadows Sub Remove(ByVal index As Integer) Implements selveZo.GrobplApArtikelIvCol.Remove
            ' Shadows hides the base Remove. Removal by index goes to the base RemoveAt, not to
            ' _realObject directly as Add and Clear do.
            MyBase.RemoveAt(index)
        End Sub

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As GrobplanApArtikelIntervall
            Get
                ' The index arrives as a string and CInt converts it, which throws
                ' InvalidCastException for non-numeric text. CInt uses banker's rounding: "2.5"
                ' becomes 2 and "3.5" becomes 4 before the entity collection's Item is called.
                Sagede.Core.Tools.COMInteropHelper.HandleString(index)
                Return _realObject.Item(CInt(index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of GrobplanApArtikelIntervall)
            Get
                If _realObject Is Nothing Then
                    _realObject = Nothing
                End If
                Return Me._realObject
            End Get
        End Property

        Public Shadows Sub Clear() Implements selveZo.GrobplApArtikelIvCol.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Being Private, this member is reachable only through the selveZo interface it
        ''' implements. It returns what the base Item gives for the index, typed as the COM
        ''' interface.
        ''' </summary>
        Private ReadOnly Property Item(ByVal index As Integer) As selveZo.GrobplApArtikelIv Implements selveZo._GrobplApArtikelIvCol.Item
            Get
                Return MyBase.Item(index)
            End Get
        End Property

        Public ReadOnly Property ItemByKey(ByVal [key] As System.DateTime) As selveZo.GrobplApArtikelIv Implements selveZo._GrobplApArtikelIvCol.ItemByKey
            Get
                ' The lookup is by date. A miss returns Nothing rather than a wrapper around
                ' Nothing. Each hit builds a new wrapper, so two lookups of the same key give
                ' objects that are not equal under Is.
                Dim val As GrobplanApArtikelIntervall = _realObject.ItemByKey([key])
                If val Is Nothing Then
                    Return Nothing
                Else
                    Return New GrobplanApArtikelIv(val)
                End If
            End Get
        End Property

    End Class

End Namespace
