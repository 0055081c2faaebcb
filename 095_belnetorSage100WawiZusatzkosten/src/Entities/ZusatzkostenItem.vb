Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Zusatzkosten.Helper

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Entities

    ''' <summary>
    ''' One additional cost of a document (Position Nothing) or of one document line: its cost type, creditor,
    ''' unit price per Preisquotient units of the allocation base or percentage, and the total in the home
    ''' currency, split over the lines it covers.
    ''' </summary>
    Public Class ZusatzkostenItem
        Implements IKeyedItem

        Public Property Uuid As String = Guid.NewGuid().ToString()
        Public Property Id As Integer
        Public Property Beleg As Beleg
        Public Property Position As BelegPosition
        ''' <summary>The ids of the document and line the cost is stored for (BelPosId 0: the document).</summary>
        Public Property BelId As Integer
        Public Property BelPosId As Integer
        Public Property ParentCollection As ZusatzkostenCollection
        Public Property ZusatzkostenArt As New ZusatzkostenArtItem
        Public Property Kreditor As String = ""
        Public Property Betrag As Decimal
        Public Property Prozentsatz As Decimal
        Public Property Preiseinheit As Short
        Public Property GesamtBetragEw As Decimal
        Public Property IstEinzelpreisManuell As Boolean
        Public Property IstGesamtBetragManuell As Boolean
        Public Property IstManuell As Boolean
        Public Property ZusatzkostenKontoId As Integer
        Public Property Dirty As Boolean = True
        Public Property MitRahmenvertrag As Boolean
        Public Property UmlageBasis As Decimal
        Public Property UmlageBasisME As String = ""
        Public Property ZusatzkostenReferenzQuelle As ZusatzkostenReferenz
        Public Property ZusatzkostenReferenzZiel As ZusatzkostenReferenz
        Public Property ZusatzkostenSplit As New ZusatzkostenSplit

        Public ReadOnly Property CollectionKey As String Implements IKeyedItem.CollectionKey
            Get
                Return Uuid
            End Get
        End Property

        Public ReadOnly Property Kostenart As String
            Get
                Return ZusatzkostenArt.Kostenart
            End Get
        End Property

        ''' <summary>The quantity of the allocation base the unit price is given for: 10 to the power of Preiseinheit.</summary>
        Public ReadOnly Property Preisquotient As Integer
            Get
                Return CInt(10 ^ Preiseinheit)
            End Get
        End Property

        Public ReadOnly Property KostenCalculator As ZusatzkostenCalculator
            Get
                Return New ZusatzkostenCalculator(Me)
            End Get
        End Property

        ''' <summary>Takes the cost type with its settings from the master data; False when there is no such type.</summary>
        Public Function SetKostenart(man As Mandant, kostenart As String) As Boolean
            Dim art = DataAccess.ZusatzkostenArtItemData.Get(man, kostenart)
            If art Is Nothing Then Return False
            ZusatzkostenArt = art
            Dirty = True
            Return True
        End Function

        Public Sub SetZkReferenzQuelle(quelle As Beleg)
            ZusatzkostenReferenzQuelle = New ZusatzkostenReferenz()
            BelegReferenzenHelper.FillZusatzkostenReferenz(quelle.Mandant, ZusatzkostenReferenzQuelle, quelle)
        End Sub

        Public Sub SetZkReferenzQuelle(quelle As BelegPosition)
            ZusatzkostenReferenzQuelle = New ZusatzkostenReferenz()
            BelegReferenzenHelper.FillZusatzkostenReferenz(quelle.Parent.Mandant, ZusatzkostenReferenzQuelle, quelle)
        End Sub

        Public Sub SetZkReferenzZiel(ziel As Beleg)
            ZusatzkostenReferenzZiel = New ZusatzkostenReferenz()
            BelegReferenzenHelper.FillZusatzkostenReferenz(ziel.Mandant, ZusatzkostenReferenzZiel, ziel)
        End Sub

        Public Sub SetZkReferenzZiel(ziel As BelegPosition)
            ZusatzkostenReferenzZiel = New ZusatzkostenReferenz()
            BelegReferenzenHelper.FillZusatzkostenReferenz(ziel.Parent.Mandant, ZusatzkostenReferenzZiel, ziel)
        End Sub

        ''' <summary>
        ''' Same cost: cost type, creditor, line and references; with mitId also the same record, with
        ''' mitWerten also the same prices and total.
        ''' </summary>
        Public Overloads Function Equals(other As ZusatzkostenItem, mitId As Boolean, mitWerten As Boolean) As Boolean
            If other Is Nothing Then Return False
            If Kostenart <> other.Kostenart OrElse Kreditor <> other.Kreditor OrElse Position IsNot other.Position Then Return False
            If Not ZusatzkostenReferenz.Equals(ZusatzkostenReferenzQuelle, other.ZusatzkostenReferenzQuelle) Then Return False
            If Not ZusatzkostenReferenz.Equals(ZusatzkostenReferenzZiel, other.ZusatzkostenReferenzZiel) Then Return False
            If mitId AndAlso Id <> other.Id Then Return False
            If mitWerten AndAlso (Betrag <> other.Betrag OrElse Prozentsatz <> other.Prozentsatz OrElse Preiseinheit <> other.Preiseinheit OrElse GesamtBetragEw <> other.GesamtBetragEw) Then Return False
            Return True
        End Function

        ''' <summary>A copy with the same Uuid that belongs to the target collection.</summary>
        Public Function Clone(target As ZusatzkostenCollection) As ZusatzkostenItem
            Dim copy = DirectCast(MemberwiseClone(), ZusatzkostenItem)
            copy.ParentCollection = target
            copy.ZusatzkostenArt = ZusatzkostenArt.Clone()
            copy.ZusatzkostenSplit = ZusatzkostenSplit.Clone()
            If ZusatzkostenReferenzQuelle IsNot Nothing Then copy.ZusatzkostenReferenzQuelle = ZusatzkostenReferenzQuelle.Clone()
            If ZusatzkostenReferenzZiel IsNot Nothing Then copy.ZusatzkostenReferenzZiel = ZusatzkostenReferenzZiel.Clone()
            Return copy
        End Function

        Public Overrides Function ToString() As String
            Return Kostenart & " " & Kreditor & " " & GesamtBetragEw.ToString("0.00")
        End Function

        Public Sub Dispose()
            ZusatzkostenSplit.Clear()
        End Sub

    End Class

    ''' <summary>The share of one document line in a cost: its allocation base and amount.</summary>
    Public Class ZusatzkostenSplitItem
        Public Property Position As BelegPosition
        Public Property BelPosId As Integer
        Public Property Basis As Decimal
        Public Property Betrag As Decimal
    End Class

    ''' <summary>How a cost's total is split over the document lines it covers.</summary>
    Public Class ZusatzkostenSplit
        Inherits List(Of ZusatzkostenSplitItem)

        Public ReadOnly Property Summe As Decimal
            Get
                Return Me.Sum(Function(s) s.Betrag)
            End Get
        End Property

        ''' <summary>The amount of the line with the id; 0 when the cost does not cover it.</summary>
        Public Function GetBetrag(belPosId As Integer) As Decimal
            Return Me.Where(Function(s) If(s.Position IsNot Nothing, s.Position.Handle, s.BelPosId) = belPosId).Sum(Function(s) s.Betrag)
        End Function

        Public Function Clone() As ZusatzkostenSplit
            Dim copy As New ZusatzkostenSplit
            copy.AddRange(Me.Select(Function(s) New ZusatzkostenSplitItem With {.Position = s.Position, .BelPosId = s.BelPosId, .Basis = s.Basis, .Betrag = s.Betrag}))
            Return copy
        End Function

    End Class

    ''' <summary>The costs of one document with the footprint of the document values they were computed for.</summary>
    Public Class ZusatzkostenCollection
        Inherits KeyedItemCollection(Of ZusatzkostenItem)

        Public Property Footprint As String = ""
        Public Property Dirty As Boolean

        Protected Overrides Sub InsertItem(index As Integer, item As ZusatzkostenItem)
            item.ParentCollection = Me
            MyBase.InsertItem(index, item)
            Dirty = True
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Dirty = True
        End Sub

        Public Sub Initialize()
            Clear()
            Footprint = ""
            Dirty = False
        End Sub

        ''' <summary>The document values the costs depend on (lines, quantities, values, weights) as text.</summary>
        Public Function GetFootprint(man As Mandant, beleg As Beleg) As String
            Return String.Join(";", beleg.Positionen.Select(Function(p) String.Join("|", p.Handle, p.MengeBasis, p.Gesamtpreis, p.Gewicht)))
        End Function

        Public Sub SetFootprint(man As Mandant, beleg As Beleg)
            Footprint = GetFootprint(man, beleg)
        End Sub

    End Class

    ''' <summary>A document line as the cost dialogs show it.</summary>
    Public Class ZusatzkostenPositionsInfo
        Public Property PosKey As String = ""
        Public Property PosHandle As Integer
        Public Property PosHandleNew As Integer
        Public Property Position As String = ""
        Public Property Artikelnummer As String = ""
        Public Property Bezeichnung1 As String = ""

        Public Sub Initialize(pos As BelegPosition)
            PosHandle = pos.Handle
            PosKey = pos.Handle.ToString()
            Position = pos.Position.ToString()
            Artikelnummer = pos.Artikelnummer
            Bezeichnung1 = pos.Langtext
        End Sub
    End Class

End Namespace
