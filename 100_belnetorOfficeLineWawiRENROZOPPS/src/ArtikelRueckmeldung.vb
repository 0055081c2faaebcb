' Stock-count driven material feedback of one article: the stock at the last count, the stock by the
' books, the newly counted stock; the difference is the consumption, proposed onto the open production
' orders that use the article as material.
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag
Imports Sagede.OfficeLine.Shared

''' <summary>A list whose items carry a key (AddWithKey); Item(key As String) finds by it.</summary>
Public Class KeyedList(Of T As KeyedItem)
    Inherits List(Of T)
    ''' <summary>
    ''' Overloads hides the index-based Item only for this signature. The search is linear, the
    ''' first match wins when keys repeat, and Nothing is returned when no key matches.
    ''' </summary>
    Public Overloads Function Item(key As String) As T
        Return Me.FirstOrDefault(Function(x) CStr(x.CollectionKey) = key)
    End Function
End Class

Public MustInherit Class KeyedItem
    ''' <summary>
    ''' Typed as Object, but Item(key) compares it by its string form.
    ''' </summary>
    Public Property CollectionKey As Object
End Class

Public Class ArtikelRueckmeldung
    Inherits KeyedItem

    ''' <summary>
    ''' Set only by Initialize; until then it is Nothing, and every query helper here receives it.
    ''' </summary>
    Private _mandant As Mandant

    Public Sub New()
    End Sub

    Public ReadOnly Property Mandant As Mandant
        Get
            Return _mandant
        End Get
    End Property
    Public ReadOnly Property Errors As New ApplicationStateInfo
    Public Property LowerDateLimit As Date
    Public Property UpperLimit As Date
    Public Property NeueManuelleErfassung As Boolean
    ''' <summary>
    ''' Tells apart the row kinds of this file: 0 for the article, 1 for orders, 2 for batches and 3
    ''' for serial numbers.
    ''' </summary>
    Public ReadOnly Property PosType As Integer = 0
    Public Property Artikelnummer As String = ""
    Public Property AuspraegungID As Integer
    Public Property Matchcode As String = ""
    Public Property PlatzID As Integer
    Public Property HistorieID As Integer
    Public Property Kurzbezeichnung As String = ""
    Public Property Lagermengeneinheit As String = ""
    Public Property Basismengeneinheit As String = ""
    Public Property BestandAlt As Decimal
    Public Property BestandAltBerechnet As Decimal
    Public Property BestandNeu As Decimal
    Public Property DezimalstellenLager As Short
    Public Property DezimalstellenBasis As Short
    ''' <summary>
    ''' Converts storage units to base units. Initialize makes both units equal and does not change
    ''' this factor, so it stays 1 unless set from outside.
    ''' </summary>
    Public Property UmrechnungsfaktorLME As Decimal = 1D
    Public Property Chargenpflicht As Boolean
    Public Property Nachweispflicht As Boolean
    Public Property Fertigungsauftraege As New ArtikelRueckmeldungFaCol
    Public ReadOnly Property LagerbestaendeHistorieBuchungen As New LagerbestaendeHistorieBuchungCol
    Public ReadOnly Property Chargen As New ArtikelRueckmeldungChCol
    Public ReadOnly Property Seriennummern As New ArtikelRueckmeldungSnCol

    Public ReadOnly Property BestandNeuBasis As Decimal
        Get
            ' For example, a counted 12 with factor 2.5 is 30 in base units.
            Return BestandNeu * UmrechnungsfaktorLME
        End Get
    End Property

    ''' <summary>Consumption since the last count: stock by the books less the counted stock (never below 0).</summary>
    Public ReadOnly Property MengeRM As Decimal
        Get
            ' For example, 50 by the books and 42 counted gives 8; a count of 55 gives 0, so a
            ' surplus is never fed back.
            Return Math.Max(0D, BestandAltBerechnet - BestandNeu)
        End Get
    End Property

    Public ReadOnly Property MengeBasisRM As Decimal
        Get
            Return MengeRM * UmrechnungsfaktorLME
        End Get
    End Property

    Public ReadOnly Property FertigungsauftraegeText As String
        Get
            ' Order ids in list order, separated by ", ".
            Return String.Join(", ", Fertigungsauftraege.Select(Function(f) CStr(f.FaBelID)))
        End Get
    End Property

    ''' <summary>The article's names and units; with a stock count (HistorieID) its bin and counted stock.</summary>
    Public Sub Initialize(man As Mandant, artikelnummer As String, auspraegungId As Integer, historieId As Integer)
        ' The key fields are stored before the lookup, so they are set even when the article is
        ' missing.
        _mandant = man
        Me.Artikelnummer = artikelnummer
        Me.AuspraegungID = auspraegungId
        Me.HistorieID = historieId
        Using r = SqlPps.Command(man, "SELECT Bezeichnung1, Lagermengeneinheit FROM KHKArtikel WHERE Mandant = @Mandant AND Artikelnummer = @Art", "Art", artikelnummer).ExecuteReader()
            If Not r.Read() Then
                Errors.AppendError(1, "Artikel " & artikelnummer & " nicht vorhanden")
                ' Leaving early skips the stock count and the bin stock, so BestandAltBerechnet
                ' keeps its previous value.
                Return
            End If
            Matchcode = r.GetString("Bezeichnung1")
            Kurzbezeichnung = Matchcode
            ' The base unit is taken to be the storage unit, which matches the factor of 1.
            Lagermengeneinheit = r.GetString("Lagermengeneinheit")
            Basismengeneinheit = Lagermengeneinheit
        End Using
        If historieId <> 0 Then
            Using r = SqlPps.Command(man, "SELECT PlatzID, Bestand, Datum FROM abaLagerbestaendeHistorie WHERE Mandant = @Mandant AND HistorieID = @ID", "ID", historieId).ExecuteReader()
                ' When no history row is found, PlatzID, BestandAlt and LowerDateLimit keep their
                ' current values.
                If r.Read() Then
                    PlatzID = r.GetInt32("PlatzID")
                    BestandAlt = r.GetDecimal("Bestand")
                    LowerDateLimit = r.GetDateTime("Datum")
                End If
            End Using
            ' Runs whether or not the history row was found.
            LagerbestaendeHistorieBuchungen.Load(Me)
        End If
        InitializeLagerplatzDetails(PlatzID)
    End Sub

    ''' <summary>The stock by the books at the bin (all bins for 0).</summary>
    Public Sub InitializeLagerplatzDetails(platzId As Integer)
        Me.PlatzID = platzId
        ' Overwrites any value given earlier through SetBestandAlt.
        BestandAltBerechnet = SqlPps.Bestand(_mandant, Artikelnummer, AuspraegungID, platzId)
    End Sub

    ''' <summary>
    ''' The open production orders using the article as material (at the bin, or at any bin with bAllLager),
    ''' each with its open material; the consumption goes to them in proportion to it (MitMengenAufteilung)
    ''' or wholly to the first.
    ''' </summary>
    Public Sub ProposeFertigungsauftraege(letzteLeerung As Date, aktuelleLeerung As Date, allLager As Boolean, mitMengenAufteilung As Boolean)
        LowerDateLimit = letzteLeerung
        UpperLimit = aktuelleLeerung
        ' Earlier proposals are discarded, including orders chosen by hand.
        Fertigungsauftraege.Clear()
        ' Only orders with status 0 and lines with material still open are included, with the open
        ' quantity summed per order.
        Dim sql = "SELECT p.FaBelID, SUM(p.Menge - p.Istmenge) AS Offen FROM KHKPpsFaPositionen p JOIN KHKPpsFertigungsauftraege f ON f.Mandant = p.Mandant AND f.FaBelID = p.FaBelID " &
                  "WHERE p.Mandant = @Mandant AND p.Artikelnummer = @Art AND p.AuspraegungID = @Ausp AND f.Status = 0 AND p.Menge > p.Istmenge"
        If Not allLager Then sql &= " AND p.PlatzID = @Platz"
        sql &= " GROUP BY p.FaBelID ORDER BY p.FaBelID"
        Dim offen As New Dictionary(Of Integer, Decimal)
        ' The bin parameter is always passed, even when the bin condition was left out of the
        ' query.
        Using r = SqlPps.Command(_mandant, sql, "Art", Artikelnummer, "Ausp", AuspraegungID, "Platz", PlatzID).ExecuteReader()
            While r.Read()
                offen.Add(r.GetInt32("FaBelID"), r.GetDecimal("Offen"))
            End While
        End Using
        For Each kv In offen
            ' Each new entry loads its order through the constructor, so this is one extra read
            ' per order.
            Fertigungsauftraege.Add(New ArtikelRueckmeldungFa(Me, kv.Key) With {.MengeRmMaterialGesamt = kv.Value})
        Next
        Dim gesamtOffen = Fertigungsauftraege.Sum(Function(f) f.MengeRmMaterialGesamt)
        Dim rest = MengeRM
        For Each fa In Fertigungsauftraege
            ' With 10 to assign over open quantities of 1, 1 and 1 and 0 decimals, each share
            ' rounds to 3. Min keeps any share from going beyond what is left. Without splitting,
            ' the first order takes everything and the others get 0.
            Dim anteil = If(mitMengenAufteilung AndAlso gesamtOffen > 0, Math.Round(MengeRM * fa.MengeRmMaterialGesamt / gesamtOffen, DezimalstellenLager), rest)
            fa.MengeRM = Math.Min(anteil, rest)
            rest -= fa.MengeRM
        Next
        ' The remainder left by rounding down goes to the last order, which gets 4 in the example.
        ' Without orders, the consumption stays unassigned.
        If rest > 0 AndAlso Fertigungsauftraege.Count > 0 Then Fertigungsauftraege.Last().MengeRM += rest
    End Sub

    Public Sub SetBestandAlt(bestandAlt As Decimal, bestandAltBerechnet As Decimal)
        ' Both values are replaced; a later InitializeLagerplatzDetails recomputes
        ' BestandAltBerechnet.
        Me.BestandAlt = bestandAlt
        Me.BestandAltBerechnet = bestandAltBerechnet
    End Sub

    ''' <summary>Whether the batch of the article (received in the date range, when it has a date) is released and exists.</summary>
    Public Function CanPullCharge(charge As String, menge As Decimal, dateFrom As Date, dateTo As Date) As Boolean
        ' A batch counts when its FreigabeStatus is not 2 and it has no expiry date or one on or
        ' after dateFrom. The quantity must also be positive.
        Dim n = CInt(SqlPps.Command(_mandant, "SELECT COUNT(*) FROM KHKChargen WHERE Mandant = @Mandant AND Artikel = @Art AND AuspraegungID = @Ausp AND Charge = @Charge AND FreigabeStatus <> 2 AND (Verfallsdatum IS NULL OR Verfallsdatum >= @Von)",
                                   "Art", Artikelnummer, "Ausp", AuspraegungID, "Charge", charge, "Von", dateFrom).ExecuteScalar())
        Return n > 0 AndAlso menge > 0
    End Function

    ''' <summary>The later of the given limit and the last count.</summary>
    Public Function GetLowerLimit(lastLowerLimit As Date) As Date
        ' For example, a given limit of the 5th against a last count on the 3rd returns the 5th.
        Return If(lastLowerLimit > LowerDateLimit, lastLowerLimit, LowerDateLimit)
    End Function

    ''' <summary>The date of the last stock count of the article before the upper limit (the limit itself when there is none).</summary>
    Public Function GetMinimalLowerLimit(upperLimit As Date) As Date
        Dim o = SqlPps.Command(_mandant, "SELECT MAX(Datum) FROM abaLagerbestaendeHistorie WHERE Mandant = @Mandant AND Artikelnummer = @Art AND AuspraegungID = @Ausp AND Datum < @Bis",
                               "Art", Artikelnummer, "Ausp", AuspraegungID, "Bis", upperLimit).ExecuteScalar()
        ' MAX over no rows returns NULL, read here as DBNull, so the upper limit itself is
        ' returned; counts on that exact date are not included.
        Return If(o Is Nothing OrElse IsDBNull(o), upperLimit, CDate(o))
    End Function

End Class

Public Class ArtikelRueckmeldungCol
    Inherits KeyedList(Of ArtikelRueckmeldung)
End Class

''' <summary>A production order proposed for the article's consumption.</summary>
Public Class ArtikelRueckmeldungFa
    Inherits KeyedItem
    Public Sub New()
    End Sub
    Public Sub New(parent As ArtikelRueckmeldung, faBelId As Integer)
        Me.Parent = parent
        Me.FaBelID = faBelId
        ' When the order cannot be loaded, FaBelID is still set while the article and quantities
        ' keep their defaults.
        Dim fa As New Beleg(parent.Mandant)
        If fa.Load(faBelId) Then
            Artikelnummer = fa.Artikelnummer
            Fertigungsmenge = fa.Menge
            IstMenge = fa.Istmenge
        End If
    End Sub
    Public ReadOnly Property Parent As ArtikelRueckmeldung
    Public ReadOnly Property PosType As Integer = 1
    Public ReadOnly Property FaBelID As Integer
    Public ReadOnly Property Artikelnummer As String = ""
    Public ReadOnly Property Matchcode As String = ""
    Public ReadOnly Property Fertigungsmenge As Decimal
    Public ReadOnly Property IstMenge As Decimal
    ''' <summary>
    ''' The order's open material for the article, which ProposeFertigungsauftraege uses as the
    ''' weight of its share.
    ''' </summary>
    Public Property MengeRmMaterialGesamt As Decimal
    Public Property MengeRM As Decimal
    Public Property AuswahlManuell As Boolean
End Class

Public Class ArtikelRueckmeldungFaCol
    Inherits KeyedList(Of ArtikelRueckmeldungFa)
    Public Function GesamtmengeRM() As Decimal
        Return Me.Sum(Function(f) f.MengeRM)
    End Function
    Public Overrides Function ToString() As String
        ' Pairs of order id and assigned quantity, in list order.
        Return String.Join(", ", Me.Select(Function(f) f.FaBelID & ": " & f.MengeRM))
    End Function
End Class

''' <summary>A batch of the article with its counted stock.</summary>
Public Class ArtikelRueckmeldungCharge
    Inherits KeyedItem
    Public Sub New()
    End Sub
    Public Sub New(parent As ArtikelRueckmeldung, charge As String)
        Me.Parent = parent
        Me.Charge = charge
        Using r = SqlPps.Command(parent.Mandant, "SELECT Verfallsdatum FROM KHKChargen WHERE Mandant = @Mandant AND Artikel = @Art AND AuspraegungID = @Ausp AND Charge = @Charge", "Art", parent.Artikelnummer, "Ausp", parent.AuspraegungID, "Charge", charge).ExecuteReader()
            ' When the batch is not found, Verfallsdatum keeps the default Date value.
            If r.Read() Then Verfallsdatum = r.GetDateTime("Verfallsdatum")
        End Using
    End Sub
    Public ReadOnly Property Parent As ArtikelRueckmeldung
    Public ReadOnly Property PosType As Integer = 2
    Public ReadOnly Property Charge As String = ""
    Public ReadOnly Property Verfallsdatum As Date
    Public Property BestandAlt As Decimal
    Public Property BestandAltBerechnet As Decimal
    Public Property BestandNeu As Decimal
    Public Property BestandAktuell As Decimal
    Public ReadOnly Property MengeBasisRM As Decimal
        Get
            ' The same rule as MengeRM at article level. A batch built without a parent uses
            ' factor 1.
            Return Math.Max(0D, BestandAltBerechnet - BestandNeu) * If(Parent Is Nothing, 1D, Parent.UmrechnungsfaktorLME)
        End Get
    End Property
    Public ReadOnly Property Basismengeneinheit As String
        Get
            Return If(Parent Is Nothing, "", Parent.Basismengeneinheit)
        End Get
    End Property
End Class

Public Class ArtikelRueckmeldungChCol
    Inherits KeyedList(Of ArtikelRueckmeldungCharge)
End Class

''' <summary>A serial number of the article: present (1) or not (0).</summary>
Public Class ArtikelRueckmeldungSerienNr
    Inherits KeyedItem
    Public Sub New()
    End Sub
    Public Sub New(parent As ArtikelRueckmeldung, serienNr As String)
        Me.Parent = parent
        Me.SerienNr = serienNr
    End Sub
    Public ReadOnly Property Parent As ArtikelRueckmeldung
    Public ReadOnly Property PosType As Integer = 3
    Public ReadOnly Property SerienNr As String = ""
    Public Property BestandAlt As Short
    Public Property BestandAltBerechnet As Short
    Public Property BestandNeu As Short
    Public Property BestandAktuell As Short
    Public ReadOnly Property MengeBasisRM As Short
        Get
            ' For example, 1 by the books and 0 counted gives 1, a missing serial number; 0 and 1
            ' gives 0.
            Return CShort(Math.Max(0, BestandAltBerechnet - BestandNeu))
        End Get
    End Property
End Class

Public Class ArtikelRueckmeldungSnCol
    Inherits KeyedList(Of ArtikelRueckmeldungSerienNr)
End Class
