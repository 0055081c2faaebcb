' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: stock of one pallet line (and batch) on a
' bin, and how much of it a booking or document reserved.
Imports Sagede.OfficeLine.Wawi.LagerEngine
Imports belnetor.OfficeLine.Integration
Imports belnetor.OfficeLine.Integration.Paletten

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    ''' <summary>
    ''' Stock of one pallet line for one batch, with the part of it already reserved. It is
    ''' identified by Versandeinheit, BelegJahr, StId and Charge.
    ''' </summary>
    Public Class PalettePosReference
        Implements IPalettePosReference

        Public Sub New(versandeinheit As String, belegjahr As Short, stId As Integer, artikelnummer As String, auspraegungId As Integer, charge As String)
            Me.Versandeinheit = versandeinheit
            Me.BelegJahr = belegjahr
            Me.StId = stId
            Me.Artikelnummer = artikelnummer
            Me.AuspraegungId = auspraegungId
            ' A Nothing batch becomes "", so the key and every Charge <> "" test treat a missing
            ' batch the same as an empty one.
            Me.Charge = If(charge, "")
        End Sub

        ''' <summary>
        ''' Bin and manufacture date come from the parent pallet. Without a parent they stay 0 and
        ''' 1/1/1900, so such references come first in a FIFO sort.
        ''' </summary>
        Public Sub New(pos As PalettePosition, charge As String, mengeBasis As Decimal)
            Me.New(pos.Versandeinheit, pos.Belegjahr, pos.StID, pos.Artikelnummer, pos.AuspraegungID, charge)
            MengeBasisBestand = mengeBasis
            If pos.ParentPalette IsNot Nothing Then
                PlatzId = pos.ParentPalette.LagerplatzID
                HerstellungsDatum = pos.ParentPalette.Herstellungsdatum
            End If
        End Sub

        Public Property Versandeinheit As String Implements IPalettePosReference.Versandeinheit
        Public Property BelegJahr As Short Implements IPalettePosReference.BelegJahr
        Public Property StId As Integer
        Public Property Artikelnummer As String
        Public Property AuspraegungId As Integer
        Public Property BewegungsId As Integer
        Public Property Charge As String
        Public Property HerstellungsDatum As Date = #1/1/1900#
        Public Property MHD As Date = #1/1/1900#
        Public Property PlatzId As Integer
        Public Property MengeBasisBestand As Decimal Implements IPalettePosReference.MengeBasisBestand
        Public Property MengeBasisReserviert As Decimal
        Public Property SerienNrEintraege As New SeriennummernEintragCollection
        Public Property MengeCalculator As New MengeCalculator

        Public ReadOnly Property CollectionKey As String Implements IPalettePosReference.CollectionKey
            Get
                Return GetCollectionKey(Versandeinheit, BelegJahr, StId, Charge)
            End Get
        End Property

        Public Shared Function GetCollectionKey(versandeinheit As String, belegjahr As Short, stId As Integer, charge As String) As String
            ' Example: "A", 24, 3 and no batch give "A|24|3|". A line without a batch therefore
            ' never shares a key with one of its batch references.
            Return versandeinheit & "|" & belegjahr & "|" & stId & "|" & charge
        End Function

        ''' <summary>The batch of this reference with the stock quantity.</summary>
        Public ReadOnly Property Chargen As ChargenEintragCollection
            Get
                Dim col As New ChargenEintragCollection()
                ' The collection is empty when the reference has no batch.
                If Charge <> "" Then col.Add(New ChargenEintrag() With {.Charge = Charge, .Menge = MengeBasisBestand})
                Return col
            End Get
        End Property

        Public Function Clone() As PalettePosReference
            ' MemberwiseClone shares MengeCalculator with the source. The serial number list is
            ' new, but its entries are the same objects as in the source.
            Dim c = DirectCast(MemberwiseClone(), PalettePosReference)
            c.SerienNrEintraege = New SeriennummernEintragCollection()
            c.SerienNrEintraege.AddRange(SerienNrEintraege)
            Return c
        End Function

        ''' <summary>Adds the other reference's reservation (and stock, when mergeBestand).</summary>
        Public Sub Merge(other As PalettePosReference, mergeBestand As Boolean)
            ' Keys are not compared here; the collection's Merge pairs references by CollectionKey
            ' before calling this.
            MengeBasisReserviert += other.MengeBasisReserviert
            If mergeBestand Then MengeBasisBestand += other.MengeBasisBestand
        End Sub

        ''' <summary>Reserves up to the free stock; returns the quantity reserved.</summary>
        Public Function Reserve(mengeBasis As Decimal) As Decimal
            ' frei can be negative when more is reserved than is in stock, and the Max clamps it
            ' to 0. Example: stock 10, reserved 7, request 5 gives r = 3 and a reservation of 10.
            Dim frei = MengeBasisBestand - MengeBasisReserviert
            Dim r = Math.Min(Math.Max(frei, 0D), mengeBasis)
            MengeBasisReserviert += r
            Return r
        End Function

        ''' <summary>
        ''' Reserves the booking's base quantity and ignores how much of it could be reserved.
        ''' </summary>
        Public Sub Reserve(lagerPos As LagerPosition)
            Reserve(lagerPos.MengeBasis)
        End Sub

        Private Function LagerPos(menge As Decimal) As LagerPosition
            ' Menge equals MengeBasis, so every position built here is in base units. A batch
            ' entry is added only for a non-empty batch.
            Dim lp As New LagerPosition() With {.PlatzId = PlatzId, .MengeBasis = menge, .Menge = menge}
            If Charge <> "" Then lp.Chargen.Add(New ChargenEintrag() With {.Charge = Charge, .Menge = menge})
            Return lp
        End Function

        Public ReadOnly Property ReservedLagerPos As LagerPosition
            Get
                Return LagerPos(MengeBasisReserviert)
            End Get
        End Property

        Public Function GetNotReserved() As LagerPosition
            ' The part of the stock that is still free, as a stock position on the reference's
            ' bin.
            Return LagerPos(MengeBasisBestand - MengeBasisReserviert)
        End Function

        Public Function ToLagerPos() As LagerPosition
            Return LagerPos(MengeBasisBestand)
        End Function

    End Class

    ''' <summary>
    ''' Keyed list of references, where the key of each item is its CollectionKey.
    ''' </summary>
    Public Class PalettePosReferenceCollection
        Inherits SchluesselListe(Of IPalettePosReference)

        Protected Overrides Function Schluessel(item As IPalettePosReference) As String
            Return item.CollectionKey
        End Function

        Public Property IstManuell As Boolean

        Private ReadOnly Property Referenzen As IEnumerable(Of PalettePosReference)
            Get
                ' Only PalettePosReference items take part in Reserve, MengeBasisReserved and
                ' Sort; other IPalettePosReference items are skipped.
                Return OfType(Of PalettePosReference)()
            End Get
        End Property

        Public Sub Merge(other As PalettePosReferenceCollection, mergeBestand As Boolean)
            For Each r In other.OfType(Of PalettePosReference)()
                ' A reference with a new key is added as a clone, so later reservations leave the
                ' other collection's object unchanged. A reference with an existing key adds its
                ' quantities to the one found.
                Dim vorhanden = TryCast(Item(r.CollectionKey), PalettePosReference)
                If vorhanden Is Nothing Then Add(r.Clone()) Else vorhanden.Merge(r, mergeBestand)
            Next
        End Sub

        ''' <summary>Reserves the quantity over the references in their order.</summary>
        Public Sub Reserve(mengeBasis As Decimal)
            ' Reserves greedily in list order, so a prior Sort decides which references are used.
            ' Example: references of 4 and 10 with a request of 6 reserve 4, then 2.
            Dim rest = mengeBasis
            For Each r In Referenzen
                If rest <= 0D Then Exit For
                rest -= r.Reserve(rest)
            Next
        End Sub

        Public Sub Reserve(chargen As ChargenEintragCollection)
            For Each c In chargen
                Dim rest = c.Menge
                ' Each batch quantity is reserved only on references with the same batch name.
                ' What those cannot cover is not moved to other batches.
                For Each r In Referenzen.Where(Function(x) x.Charge = c.Charge)
                    If rest <= 0D Then Exit For
                    rest -= r.Reserve(rest)
                Next
            Next
        End Sub

        Public Sub Reserve(serienNrn As SeriennummernEintragCollection)
            For Each s In serienNrn
                ' Each serial number reserves one unit on the first reference that lists it. A
                ' serial number held by no reference reserves nothing.
                Dim r = Referenzen.FirstOrDefault(Function(x) x.SerienNrEintraege.Any(Function(e) e.Seriennummer = s.Seriennummer))
                If r IsNot Nothing Then r.Reserve(1D)
            Next
        End Sub

        Public Function MengeBasisReserved() As Decimal
            Return Referenzen.Sum(Function(r) r.MengeBasisReserviert)
        End Function

        ''' <summary>Sorts by the sort mode (abaEnumPal.PalettenPosRefSortEnum).</summary>
        Public Overloads Sub Sort(sortBy As Integer)
            Dim list As List(Of PalettePosReference)
            ' An unknown sort mode returns before Clear, so the order stays as it was. Any other
            ' mode rebuilds the list from PalettePosReference items only.
            Select Case CType(sortBy, abaEnumPal.PalettenPosRefSortEnum)
                ' OrderBy is stable, so references with equal dates keep their current order.
                Case abaEnumPal.PalettenPosRefSortEnum.FIFO : list = Referenzen.OrderBy(Function(r) r.HerstellungsDatum).ToList()
                Case abaEnumPal.PalettenPosRefSortEnum.LIFO : list = Referenzen.OrderByDescending(Function(r) r.HerstellungsDatum).ToList()
                Case abaEnumPal.PalettenPosRefSortEnum.MengeAufsteigend : list = Referenzen.OrderBy(Function(r) r.MengeBasisBestand).ToList()
                Case abaEnumPal.PalettenPosRefSortEnum.MengeAbsteigend : list = Referenzen.OrderByDescending(Function(r) r.MengeBasisBestand).ToList()
                Case abaEnumPal.PalettenPosRefSortEnum.ByPosition : list = Referenzen.OrderBy(Function(r) r.Versandeinheit).ThenBy(Function(r) r.StId).ToList()
                Case Else : Return
            End Select
            Clear()
            AddRange(list)
        End Sub
    End Class

End Namespace
