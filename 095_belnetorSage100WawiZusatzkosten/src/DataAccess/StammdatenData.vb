Imports Sagede.OfficeLine.Engine
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

    ''' <summary>Load, save and delete of one kind of master data by id, in its table.</summary>
    Public Class StammdatenItemData(Of T As {StammdatenItem, New})

        ''' <summary>
        ''' Each entity type is mapped to its table; Table looks up GetType(T), so a T without an
        ''' entry here throws KeyNotFoundException as soon as Get, Save or Delete is called.
        ''' </summary>
        Private Shared ReadOnly _tables As New Dictionary(Of Type, String) From {
            {GetType(ZusatzkostenBereichItem), "abaZkBereiche"},
            {GetType(ZusatzkostenBereicheBelegartenItem), "abaZkBerBelegarten"},
            {GetType(ZusatzkostenBereicheLieferbedingungenItem), "abaZkBerLieferbedingungen"},
            {GetType(ZusatzkostenBereicheVersandartenItem), "abaZkBerVersandarten"},
            {GetType(ZusatzkostenKontoItem), "abaZkKonten"},
            {GetType(ZusatzkostenKontoArtikelItem), "abaZkKontenArtikel"},
            {GetType(ZusatzkostenKreditorZonenItem), "abaZkKredZonen"},
            {GetType(ZusatzkostenKreditorZonenPlzItem), "abaZkKredZonenPlz"},
            {GetType(ZusatzkostenKreditorZonenPreislistenItem), "abaZkKredZonenPreislisten"},
            {GetType(ZusatzkostenKreditorZonenPreislistenPosItem), "abaZkKredZonenPreislistenPos"}}

        ''' <summary>
        ''' The lookup runs on every call, and each closed generic type reads its own entry.
        ''' </summary>
        Public Shared ReadOnly Property Table As String
            Get
                Return _tables(GetType(T))
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when the company has no row with this id, because GetItem takes the
        ''' first match or the default.
        ''' </summary>
        Public Shared Function [Get](man As Mandant, id As Integer) As T
            Return GetItem(Of T)(man, Table, id)
        End Function

        ''' <summary>
        ''' SaveItem sets the company, assigns an id when it is 0 and replaces the whole row, so the
        ''' item's Id is set after the call.
        ''' </summary>
        Public Shared Sub Save(man As Mandant, item As T)
            SaveItem(man, Table, item)
        End Sub

        ''' <summary>
        ''' Deleting an id that has no row affects nothing and raises no error.
        ''' </summary>
        Public Shared Sub Delete(man As Mandant, id As Integer)
            DeleteItem(man, Table, id)
        End Sub

    End Class

    ''' <summary>
    ''' Each subclass fixes T, so callers reach the inherited shared members through a name such as
    ''' ZusatzkostenBereichItemData.Get without type arguments.
    ''' </summary>
    Public Class ZusatzkostenBereichItemData
        Inherits StammdatenItemData(Of ZusatzkostenBereichItem)
    End Class

    Public Class ZusatzkostenBereicheBelegartenItemData
        Inherits StammdatenItemData(Of ZusatzkostenBereicheBelegartenItem)
    End Class

    Public Class ZusatzkostenBereicheLieferbedingungenItemData
        Inherits StammdatenItemData(Of ZusatzkostenBereicheLieferbedingungenItem)
    End Class

    Public Class ZusatzkostenBereicheVersandartenItemData
        Inherits StammdatenItemData(Of ZusatzkostenBereicheVersandartenItem)
    End Class

    Public Class ZusatzkostenKontoItemData
        Inherits StammdatenItemData(Of ZusatzkostenKontoItem)
    End Class

    Public Class ZusatzkostenKontoArtikelItemData
        Inherits StammdatenItemData(Of ZusatzkostenKontoArtikelItem)
    End Class

    Public Class ZusatzkostenKreditorZonenItemData
        Inherits StammdatenItemData(Of ZusatzkostenKreditorZonenItem)
    End Class

    Public Class ZusatzkostenKreditorZonenPlzItemData
        Inherits StammdatenItemData(Of ZusatzkostenKreditorZonenPlzItem)
    End Class

    Partial Public Class ZusatzkostenKreditorZonenPreislistenItemData
        Inherits StammdatenItemData(Of ZusatzkostenKreditorZonenPreislistenItem)
    End Class

    ''' <summary>
    ''' Its Table (abaZkKredZonenPreislistenPos) and Save are used by CopyPreisliste to read and
    ''' copy the tiers of a price list.
    ''' </summary>
    Public Class ZusatzkostenKreditorZonenPreislistenPosItemData
        Inherits StammdatenItemData(Of ZusatzkostenKreditorZonenPreislistenPosItem)
    End Class

End Namespace
