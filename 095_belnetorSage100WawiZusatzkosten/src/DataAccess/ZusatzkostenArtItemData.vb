Imports Sagede.OfficeLine.Engine
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

    ''' <summary>Load, save and delete of cost types (abaZkArten), keyed by Kostenart.</summary>
    Public Class ZusatzkostenArtItemData

        Public Const Table As String = "abaZkArten"

        Public Shared Function [Get](man As Mandant, kostenart As String) As ZusatzkostenArtItem
            Return Read(Of ZusatzkostenArtItem)(man, Table, "Mandant = @p0 AND Kostenart = @p1", man.Id, kostenart).FirstOrDefault()
        End Function

        ''' <summary>The cost type that stands for an article (an invoice line of that article is this cost).</summary>
        Public Shared Function GetKostenartByArtikelnummer(man As Mandant, artikelnummer As String) As ZusatzkostenArtItem
            Return Read(Of ZusatzkostenArtItem)(man, Table, "Mandant = @p0 AND Artikelnummer = @p1", man.Id, artikelnummer).FirstOrDefault()
        End Function

        ''' <summary>Inserts the cost type or replaces the one with its Kostenart.</summary>
        Public Shared Sub Upsert(man As Mandant, item As ZusatzkostenArtItem)
            item.Mandant = man.Id
            Delete(man, item.Kostenart)
            Insert(man, Table, item)
            item.Dirty = False
        End Sub

        Public Shared Sub Delete(man As Mandant, kostenart As String)
            Execute(man, "DELETE FROM " & Table & " WHERE Mandant = @p0 AND Kostenart = @p1", man.Id, kostenart)
        End Sub

    End Class

    Partial Public Class ZusatzkostenKreditorZonenPreislistenItemData

        ''' <summary>Copies the price list with its tiers under a new name; returns the id of the copy.</summary>
        Public Shared Function CopyPreisliste(man As Mandant, id As Integer, bezeichnungNeu As String) As Integer
            Dim liste = [Get](man, id)
            If liste Is Nothing Then Return 0
            Dim positionen = Read(Of ZusatzkostenKreditorZonenPreislistenPosItem)(man, ZusatzkostenKreditorZonenPreislistenPosItemData.Table, "Mandant = @p0 AND PreislistenId = @p1", man.Id, id)
            liste.SetId(0)
            liste.Bezeichnung = bezeichnungNeu
            Save(man, liste)
            For Each p In positionen
                p.SetId(0)
                p.PreislistenId = liste.Id
                ZusatzkostenKreditorZonenPreislistenPosItemData.Save(man, p)
            Next
            Return liste.Id
        End Function

    End Class

    ''' <summary>Lookups in the host's tables.</summary>
    Public Class ZusatzkostenDivData

        ''' <summary>The carrier (Versender) of a shipping type (KHKVersandarten); "" when there is none.</summary>
        Public Shared Function LookupVersandartVersender(man As Mandant, versandart As String) As String
            Return Sagede.Core.Tools.ConversionHelper.ToString(Command(man, "SELECT Versender FROM KHKVersandarten WHERE Mandant = @p0 AND Versandart = @p1", man.Id, versandart).ExecuteScalar())
        End Function

    End Class

End Namespace
