' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: copying, merging and subtracting the host's
' batch and serial number entries and stock positions; a pallet line as stock position.
Imports System.Runtime.CompilerServices
Imports Sagede.OfficeLine.Wawi.LagerEngine

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    ''' <summary>
    ''' Gives the host's batch entries, serial number entries and stock positions copy, merge and
    ''' subtract operations, and turns a pallet line into a stock position. Clone makes deep copies,
    ''' so Substruct and LagerPosition.Merge return results that share no entries with their inputs.
    ''' The collection Merge methods, by contrast, add into the list they are called on. Batches are
    ''' matched by exact batch text and summed or subtracted by quantity; serial numbers are matched
    ''' by number and only added or removed.
    ''' </summary>
    Public Module ChargenEintragExtensions
        <Extension()>
        Public Function Clone(c As ChargenEintrag) As ChargenEintrag
            Return New ChargenEintrag() With {.Charge = c.Charge, .Menge = c.Menge, .BestandsId = c.BestandsId}
        End Function
    End Module

    Public Module ChargenEintragCollectionExtensions
        <Extension()>
        Public Function Clone(col As ChargenEintragCollection) As ChargenEintragCollection
            Dim c As New ChargenEintragCollection()
            ' Each entry is cloned, so changing a quantity in the copy leaves the original entries
            ' unchanged.
            c.AddRange(col.Select(Function(x) x.Clone()))
            Return c
        End Function

        <Extension()>
        Public Function GetCharge(col As ChargenEintragCollection, charge As String) As ChargenEintrag
            ' The first entry with exactly this batch text, or Nothing when there is none.
            Return col.FirstOrDefault(Function(x) x.Charge = charge)
        End Function

        ''' <summary>Adds the quantities of the other batches into the list (same batch summed).</summary>
        <Extension()>
        Public Function Merge(col As ChargenEintragCollection, others As IEnumerable(Of ChargenEintrag)) As ChargenEintragCollection
            ' others is copied first, so entries added to col while merging do not disturb the
            ' loop.
            For Each o In others.ToList()
                col.Merge(o)
            Next
            Return col
        End Function

        <Extension()>
        Public Function Merge(col As ChargenEintragCollection, other As ChargenEintrag) As ChargenEintragCollection
            Dim c = col.GetCharge(other.Charge)
            ' Example: {A 3} merged with A 2 gives {A 5}; merged with B 1 it adds a copy of B 1,
            ' never the caller's entry.
            If c Is Nothing Then col.Add(other.Clone()) Else c.Menge += other.Menge
            Return col
        End Function

        ''' <summary>
        ''' A copy less the other batches' quantities. A batch not held fails unless allowNotExisting;
        ''' a quantity below zero fails unless allowNegativ (InvalidOperationException).
        ''' </summary>
        <Extension()>
        Public Function Substruct(col As ChargenEintragCollection, others As ChargenEintragCollection, allowNegativ As Boolean, allowNotExisting As Boolean) As ChargenEintragCollection
            ' Works on a copy, so col is unchanged when an exception is thrown.
            Dim result = col.Clone()
            For Each o In others
                Dim c = result.GetCharge(o.Charge)
                If c Is Nothing Then
                    If Not allowNotExisting Then Throw New InvalidOperationException("Charge " & o.Charge & " nicht vorhanden")
                    ' An unheld batch is added with quantity 0 and then goes below zero, which
                    ' allowNegativ must also permit.
                    c = New ChargenEintrag() With {.Charge = o.Charge}
                    result.Add(c)
                End If
                c.Menge -= o.Menge
                ' Checked after each batch, so the first batch that goes below zero stops the
                ' whole subtraction.
                If c.Menge < 0D AndAlso Not allowNegativ Then Throw New InvalidOperationException("Menge der Charge " & o.Charge & " wird negativ")
            Next
            ' Example: {A 5, B 2} less {A 5, C 1} with both flags set gives {B 2, C -1}; A reaches
            ' zero and is dropped.
            result.RemoveAll(Function(x) x.Menge = 0D)
            Return result
        End Function
    End Module

    Public Module SerienNummerExtensions
        <Extension()>
        Public Function Clone(s As SeriennummernEintrag) As SeriennummernEintrag
            Return New SeriennummernEintrag() With {.Seriennummer = s.Seriennummer, .BestandsId = s.BestandsId}
        End Function
    End Module

    Public Module SerienNummernCollectionExtensions
        <Extension()>
        Public Function Clone(col As SeriennummernEintragCollection) As SeriennummernEintragCollection
            Dim c As New SeriennummernEintragCollection()
            c.AddRange(col.Select(Function(x) x.Clone()))
            Return c
        End Function

        <Extension()>
        Public Function GetSerienNr(col As SeriennummernEintragCollection, serNr As String) As SeriennummernEintrag
            Return col.FirstOrDefault(Function(x) x.Seriennummer = serNr)
        End Function

        <Extension()>
        Public Function Merge(col As SeriennummernEintragCollection, others As SeriennummernEintragCollection) As SeriennummernEintragCollection
            For Each o In others
                ' A union by number: a number already present is skipped.
                If col.GetSerienNr(o.Seriennummer) Is Nothing Then col.Add(o.Clone())
            Next
            Return col
        End Function

        <Extension()>
        Public Function Substruct(col As SeriennummernEintragCollection, others As SeriennummernEintragCollection) As SeriennummernEintragCollection
            Dim result = col.Clone()
            ' Removes every number that also appears in others; numbers found only in others are
            ' ignored.
            result.RemoveAll(Function(x) others.Any(Function(o) o.Seriennummer = x.Seriennummer))
            Return result
        End Function
    End Module

    Public Module LagerPositionExtensions
        <Extension()>
        Public Function Clone(lp As LagerPosition) As LagerPosition
            Return New LagerPosition() With {.PlatzId = lp.PlatzId, .Lagerkennung = lp.Lagerkennung, .Menge = lp.Menge, .MengeBasis = lp.MengeBasis, .Chargen = lp.Chargen.Clone(), .Seriennummern = lp.Seriennummern.Clone()}
        End Function

        <Extension()>
        Public Function Merge(lp As LagerPosition, other As LagerPosition) As LagerPosition
            ' Returns a new position, leaving lp as it was; bin and storage come from lp.
            Dim r = lp.Clone()
            r.Menge += other.Menge
            r.MengeBasis += other.MengeBasis
            r.Chargen.Merge(other.Chargen)
            r.Seriennummern.Merge(other.Seriennummern)
            Return r
        End Function

        <Extension()>
        Public Function Substruct(lp As LagerPosition, other As LagerPosition, allowNegativ As Boolean, allowNotExisting As Boolean) As LagerPosition
            Dim r = lp.Clone()
            r.Menge -= other.Menge
            r.MengeBasis -= other.MengeBasis
            ' Only MengeBasis is checked against zero; Menge may go below zero without an
            ' exception.
            If r.MengeBasis < 0D AndAlso Not allowNegativ Then Throw New InvalidOperationException("Menge der Lagerposition wird negativ")
            ' Batches and serial numbers are subtracted from lp's own lists, which gives fresh
            ' copies for the result.
            r.Chargen = lp.Chargen.Substruct(other.Chargen, allowNegativ, allowNotExisting)
            r.Seriennummern = lp.Seriennummern.Substruct(other.Seriennummern)
            Return r
        End Function
    End Module

    Public NotInheritable Class PalettenConvertor
        Private Sub New()
        End Sub

        ''' <summary>The pallet line as stock position on the pallet's bin.</summary>
        Public Shared Function ToLagerPosition(pos As PalettePosition) As LagerPosition
            Dim lp As New LagerPosition() With {.Menge = pos.Menge, .MengeBasis = pos.MengeBasis}
            ' PlatzId comes from the parent pallet's bin when there is a parent; Lagerkennung is
            ' not set.
            If pos.ParentPalette IsNot Nothing Then lp.PlatzId = pos.ParentPalette.LagerplatzID
            lp.Chargen.AddRange(pos.Chargen.Select(Function(c) c.Clone()))
            lp.Seriennummern.AddRange(pos.Seriennummern.Select(Function(s) s.Clone()))
            Return lp
        End Function
    End Class

End Namespace
