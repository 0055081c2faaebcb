' Presents the collection of GrobplanAp entities from the parent namespace to COM clients as
' GrobplanAp wrappers. It also exposes the collection's quantity totals and its bill-of-material
' helpers. Each member passes its work to the wrapped collection in _realObject: string arguments
' first pass through COMInteropHelper.HandleString, and wrapper arguments are unwrapped with
' GetRealObject. Enumeration, Item and Remove run through the VBCollectionBase members and this
' class's GetReal overrides. The Verpackungslinie variants of the totals call the two-argument
' overloads with a date, while the plain variants call the single-argument ones.
Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("d1c0f748-34a7-44ca-b225-cc30e56bb469")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(selveZo._GrobplApCol))> _
    <System.Runtime.InteropServices.ProgId("selveZo.GrobplApCol")> _
    Public Class GrobplanApCollection
        Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of GrobplanAp, Entity.Grobplan.GrobplanAp)
        Implements selveZo.GrobplApCol

        ''' <summary>
        ''' Fully qualified because the entity collection has the same simple name as this wrapper
        ''' class. Inside this namespace, the short name would refer to the wrapper itself.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanApCollection

        Public Sub New()
            ' COM activation by ProgId uses this constructor, which starts from a new entity
            ' collection of its own.
            _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanApCollection()
        End Sub

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanApCollection)
            ' Stores the caller's reference, so Add and the Refresh and Init calls act on that
            ' same collection.
            _realObject = realObject
        End Sub


        Public Function GetEnumerator1() As System.Collections.IEnumerator
            Return MyBase.GetEnumerator
        End Function

        Private Function GetEnumerator2() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator1
        End Function

        ''' <summary>
        ''' This GetEnumerator has no Implements clause, so only .NET callers reach it through the
        ''' class. With ClassInterfaceType.None, COM sees only the members that belong to
        ''' implemented interfaces.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Me.GetEnumerator1
        End Function

        ''' <summary>
        ''' Indexer für die Collection
        ''' </summary>
        ''' <param name="Index">Index</param>
        ''' <returns>entsprechendes GrobplanAp</returns>
        Public Shadows ReadOnly Property Item(ByVal Index As Integer) As selveZo.GrobplAp Implements selveZo.GrobplApCol.Item
            Get
                Return MyBase.Item(Index)
            End Get
        End Property

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.GrobplanApCollection
            Return _realObject
        End Function

        Public Shadows Sub Add(ByVal oItem As selveZo.GrobplAp) Implements selveZo.GrobplApCol.Add
            ' The argument must be a GrobplanAp wrapper instance. Another implementation makes
            ' CType throw InvalidCastException, and Nothing fails on GetRealObject.
            _realObject.Add(CType(oItem, GrobplanAp).GetRealObject)
        End Sub

        Public ReadOnly Property Count As Integer Implements selveZo.GrobplApCol.Count
            Get
                Return _realObject.Count
            End Get
        End Property

        Public Shadows Sub Remove(ByVal index As Integer) Implements selveZo.GrobplApCol.Remove
            ' Removal by index is delegated to the base RemoveAt rather than made on _realObject.
            MyBase.RemoveAt(index)
        End Sub

        ''' <param name="Arbeitsplatz">Name des Arbeitsplatzes zur Mengenabfrage</param>
        ''' <returns>Menge der dem Arbeitsplatz zugeordneten Ap's</returns>
        Public ReadOnly Property FertigungsmengeGesamt(ByVal Arbeitsplatz As String) As Decimal Implements selveZo.GrobplApCol.FertigungsmengeGesamt
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(Arbeitsplatz)
                Return _realObject.FertigungsmengeGesamt(Arbeitsplatz)
            End Get
        End Property

        ''' <param name="Verpackungslinie">Name der Verpackungslinie zur Mengenabfrage</param>
        ''' <returns>Menge der der Verpackungslinie zugeordneten Ap's</returns>
        Public ReadOnly Property FertigungsmengeGesamtVerpackungslinie(ByVal Verpackungslinie As String, ByVal intervall As System.DateTime) As Decimal
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(Verpackungslinie)
                Return _realObject.FertigungsmengeGesamt(Verpackungslinie, intervall)
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As Entity.Grobplan.GrobplanAp
            Get
                ' The string index is converted with CInt, which throws InvalidCastException for
                ' non-numeric text and uses banker's rounding ("1.5" becomes 2, "2.5" becomes 2).
                Sagede.Core.Tools.COMInteropHelper.HandleString(index)
                Return _realObject.Item(CInt(index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of Entity.Grobplan.GrobplanAp)
            Get
                If _realObject Is Nothing Then _realObject = Nothing
                Return Me._realObject
            End Get
        End Property

        Public ReadOnly Property Dirty() As Boolean Implements selveZo.GrobplApCol.Dirty
            Get
                ' Reports the entity collection's Dirty flag directly, so it reflects changes made
                ' through any holder of that collection.
                Return _realObject.Dirty
            End Get
        End Property

        Public ReadOnly Property RestmengeGesamt(ByVal Arbeitsplatz As String) As Decimal Implements selveZo.GrobplApCol.RestmengeGesamt
            Get
                ' Same pattern as FertigungsmengeGesamt, but returns the single-argument
                ' RestmengeGesamt of the entity collection.
                Sagede.Core.Tools.COMInteropHelper.HandleString(Arbeitsplatz)
                Return _realObject.RestmengeGesamt(Arbeitsplatz)
            End Get
        End Property

        Public ReadOnly Property RestmengeGesamtVerpackungslinie(ByVal Verpackungslinie As String, ByVal intervall As System.DateTime) As Decimal
            Get
                ' Not bound to the COM interface. It calls the RestmengeGesamt overload that takes
                ' the line name and the interval date.
                Sagede.Core.Tools.COMInteropHelper.HandleString(Verpackungslinie)
                Return _realObject.RestmengeGesamt(Verpackungslinie, intervall)
            End Get
        End Property

        Public Sub RefreshStuecklistenArtikelInklElemente(ByVal grobPlanApArtikelIvFaPslElement As selveZo.GrobplApArtikelIvFa) Implements selveZo.GrobplApCol.RefreshStuecklistenArtikelInklElemente
            ' The argument must be a GrobplanApArtikelIvFa wrapper. Its entity is passed to the
            ' collection, so the refresh acts on the very entity the COM client holds.
            _realObject.RefreshStuecklistenArtikelInklElemente(CType(grobPlanApArtikelIvFaPslElement, GrobplanApArtikelIvFa).GetRealObject)
        End Sub

        ''' <param name="Key">Schlüssel des Eintrags</param>
        Public ReadOnly Property ItemByKey(ByVal Key As String) As selveZo.GrobplAp Implements selveZo.GrobplApCol.ItemByKey
            Get
                ' The key goes through HandleString before the lookup. A miss returns Nothing, and
                ' a hit returns a new GrobplanAp wrapper on each call.
                Sagede.Core.Tools.COMInteropHelper.HandleString(Key)
                Dim val As Entity.Grobplan.GrobplanAp = _realObject.ItemByKey(Key)
                If val Is Nothing Then
                    Return Nothing
                Else
                    Return New GrobplanAp(val)
                End If
            End Get
        End Property

        ''' <param name="grobPlanApArtikelKwFaPslElement">Ein Grobplan-Artikel mit Stückliste.</param>
        Public Function InitStuecklistenArtikelByElement(ByVal grobPlanApArtikelKwFaPslElement As selveZo.GrobplApArtikelIvFa) As selveZo.GrobplApArtikelIvFa Implements selveZo.GrobplApCol.InitStuecklistenArtikelByElement
            ' Unwraps the given element, lets the entity collection produce the matching
            ' StuecklistenArtikel entity, and wraps that entity in a new GrobplanApArtikelIvFa. A
            ' Nothing result is passed on as Nothing.
            Dim val As Entity.Grobplan.GrobplanApArtikelIntervallFa = _realObject.InitStuecklistenArtikelByElement(CType(grobPlanApArtikelKwFaPslElement, GrobplanApArtikelIvFa).GetRealObject)
            If val Is Nothing Then
                Return Nothing
            Else
                Return New GrobplanApArtikelIvFa(val)
            End If
        End Function

        Public ReadOnly Property FertigungsmengeFaMengeneinheitGesamt(ByVal arbeitsplatz As String) As Decimal Implements selveZo.GrobplApCol.FertigungsmengeFaMengeneinheitGesamt
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(arbeitsplatz)
                ' Totals in the FA unit of measure for one Arbeitsplatz, taken from the
                ' single-argument FertigungsmengeFaMengeneinheitGesamt.
                Return _realObject.FertigungsmengeFaMengeneinheitGesamt(arbeitsplatz)
            End Get
        End Property

        Public ReadOnly Property FertigungsmengeFaMengeneinheitGesamtVerpackungslinie(ByVal Verpackungslinie As String, ByVal intervall As System.DateTime) As Decimal
            Get
                Sagede.Core.Tools.COMInteropHelper.HandleString(Verpackungslinie)
                ' Not bound to the COM interface. It calls the two-argument
                ' FertigungsmengeFaMengeneinheitGesamt with the line name and the interval date.
                Return _realObject.FertigungsmengeFaMengeneinheitGesamt(Verpackungslinie, intervall)
            End Get
        End Property

    End Class

End Namespace
