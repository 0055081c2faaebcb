Imports Sagede.OfficeLine.Rewe.Buchungsautomat

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Entities

    ''' <summary>
    ''' An accrual (abaZkRueckstellungen): a cost of a purchase document owed to a creditor, booked on the
    ''' cost account (Sachkonto) against the accrual account (Gegenkonto) until the creditor's invoice
    ''' releases it.
    ''' </summary>
    Public Class ZusatzkostenRueckstellungenItem
        Inherits StammdatenItem
        Implements IKeyedItem

        Public Property ZkId As Integer
        Public Property BelId As Integer
        Public Property Kreditor As String = ""
        Public Property Kostenart As String = ""
        Public Property Sachkonto As String = ""
        Public Property Gegenkonto As String = ""
        Public Property Datum As Date = Date.Today
        Public Property Betrag As Decimal
        ''' <summary>Betrag less the release bookings.</summary>
        Public Property BetragOffen As Decimal
        Public Property Ausgebucht As Boolean

        Public ReadOnly Property CollectionKey As String Implements IKeyedItem.CollectionKey
            Get
                Return Id.ToString()
            End Get
        End Property

    End Class

    Public Class ZusatzkostenRueckstellungenCollection
        Inherits KeyedItemCollection(Of ZusatzkostenRueckstellungenItem)
    End Class

    ''' <summary>A release booking of an accrual entered in a posting entry (abaZkRueckstBuchungen).</summary>
    Public Class ZusatzkostenRueckstellungsBuchungenItem
        Inherits StammdatenItem
        Implements IKeyedItem

        Private ReadOnly _key As String = Guid.NewGuid().ToString()
        Public Property RueckstellungId As Integer
        Public Property ErfassungTan As Integer
        Public Property ErfassungsId As Integer
        Public Property BetragEw As Decimal
        Public Property Buchungsdatum As Date = Date.Today
        ''' <summary>The accrual is closed with this booking, whatever stays open.</summary>
        Public Property Ausbuchen As Boolean

        Public ReadOnly Property CollectionKey As String Implements IKeyedItem.CollectionKey
            Get
                Return RueckstellungId & "|" & _key
            End Get
        End Property

    End Class

    Public Class ZusatzkostenRueckstellungsBuchungenCollection
        Inherits KeyedItemCollection(Of ZusatzkostenRueckstellungsBuchungenItem)
    End Class

    ''' <summary>A posting of the accounting's posting entry.</summary>
    Public Class BuchungsItem
        Implements IKeyedItem

        Private ReadOnly _key As String = Guid.NewGuid().ToString()
        Public Property Buchung As Buchung

        Public ReadOnly Property CollectionKey As String Implements IKeyedItem.CollectionKey
            Get
                Return _key
            End Get
        End Property

        Public Sub Initialize(buchung As Buchung)
            Me.Buchung = buchung
        End Sub

        Public Overrides Function ToString() As String
            If Buchung Is Nothing Then Return ""
            Return Buchung.Buchungsdatum.ToString("dd.MM.yyyy") & " " & Buchung.Konto & " an " & Buchung.Gegenkonto & " " & Buchung.BetragEw.ToString("0.00") & " " & Buchung.Buchungstext
        End Function

        Public Sub Dispose()
            Buchung = Nothing
        End Sub

    End Class

    Public Class Buchungen
        Inherits KeyedItemCollection(Of BuchungsItem)
    End Class

End Namespace
