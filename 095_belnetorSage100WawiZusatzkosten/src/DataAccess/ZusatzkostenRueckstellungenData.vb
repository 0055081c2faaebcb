Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.Tools
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

    ''' <summary>A SELECT statement as text, for the host to run in its own list.</summary>
    Public Class DynamicSqlCommand
        Public Sub New(sql As String)
            DynamicSql = sql
        End Sub
        Public ReadOnly Property DynamicSql As String
    End Class

    ''' <summary>Accruals (abaZkRueckstellungen) and their release bookings (abaZkRueckstBuchungen).</summary>
    Public Class ZusatzkostenRueckstellungenData

        Public Const Table As String = "abaZkRueckstellungen"
        Public Const TableBuchungen As String = "abaZkRueckstBuchungen"

        ''' <summary>
        ''' The accrual with the id or Nothing. istBuchungserfassung: the open amount is taken live from the
        ''' release bookings entered so far instead of the stored one.
        ''' </summary>
        Public Shared Function [Get](Of T As {ZusatzkostenRueckstellungenItem, New})(man As Mandant, id As Integer, istBuchungserfassung As Boolean) As T
            Dim item = GetItem(Of T)(man, Table, id)
            If item IsNot Nothing AndAlso istBuchungserfassung Then item.BetragOffen = item.Betrag - SummeBuchungen(man, id)
            Return item
        End Function

        ''' <summary>
        ''' Writes the accrual. istBuchungserfassung: its open amount and closed flag are first taken from the
        ''' release bookings stored for it.
        ''' </summary>
        Public Shared Sub Save(man As Mandant, item As ZusatzkostenRueckstellungenItem, istBuchungserfassung As Boolean)
            If istBuchungserfassung Then
                item.BetragOffen = item.Betrag - SummeBuchungen(man, item.Id)
                item.Ausgebucht = item.BetragOffen <= 0 OrElse ReadBuchungen(man, "RueckstellungId = @p1 AND Ausbuchen = 1", item.Id).Count > 0
            End If
            SaveItem(man, Table, item)
        End Sub

        Public Shared Function SummeBuchungen(man As Mandant, rueckstellungId As Integer) As Decimal
            Return ReadBuchungen(man, "RueckstellungId = @p1", rueckstellungId).Sum(Function(b) b.BetragEw)
        End Function

        ''' <summary>The release bookings of the company that fit the condition (values from @p1 on).</summary>
        Public Shared Function ReadBuchungen(man As Mandant, condition As String, ParamArray values As Object()) As List(Of ZusatzkostenRueckstellungsBuchungenItem)
            Return Read(Of ZusatzkostenRueckstellungsBuchungenItem)(man, TableBuchungen, "Mandant = @p0 AND " & condition, {CObj(man.Id)}.Concat(values).ToArray())
        End Function

        ''' <summary>The accruals of the company that fit the condition (values from @p1 on).</summary>
        Public Shared Function ReadRueckstellungen(man As Mandant, condition As String, ParamArray values As Object()) As List(Of ZusatzkostenRueckstellungenItem)
            Return Read(Of ZusatzkostenRueckstellungenItem)(man, Table, "Mandant = @p0 AND " & condition, {CObj(man.Id)}.Concat(values).ToArray())
        End Function

        Public Shared Function KreditorZusatzkostenRueckstellungen(man As Mandant, kreditor As String, auchAusgebuchte As Boolean) As List(Of ZusatzkostenRueckstellungenItem)
            Return ReadRueckstellungen(man, "Kreditor = @p1" & If(auchAusgebuchte, "", " AND Ausgebucht = 0") & " ORDER BY Datum, Id", kreditor)
        End Function

        Public Shared Function KreditorZusatzkostenRueckstellungenExists(man As Mandant, kreditor As String, auchAusgebuchte As Boolean) As Boolean
            Return KreditorZusatzkostenRueckstellungen(man, kreditor, auchAusgebuchte).Count > 0
        End Function

        ''' <summary>The SELECT of the creditor's accruals as text; the values stand in it as SQL literals.</summary>
        Public Shared Function KreditorZusatzkostenRueckstellungenSelectCommand(man As Mandant, kreditor As String, auchAusgebuchte As Boolean) As DynamicSqlCommand
            Return New DynamicSqlCommand("SELECT * FROM " & Table & " WHERE Mandant = " & man.Id & " AND Kreditor = " & SqlStrings.ToSqlString(kreditor) &
                                         If(auchAusgebuchte, "", " AND Ausgebucht = 0") & " ORDER BY Datum, Id")
        End Function

        ''' <summary>Replaces the release bookings stored for the posting entry (tan and entry id) by the given ones.</summary>
        Public Shared Sub SaveBuchungen(man As Mandant, erfassungTan As Integer, erfassungsId As Integer, buchungen As IEnumerable(Of ZusatzkostenRueckstellungsBuchungenItem))
            Execute(man, "DELETE FROM " & TableBuchungen & " WHERE Mandant = @p0 AND ErfassungTan = @p1 AND ErfassungsId = @p2", man.Id, erfassungTan, erfassungsId)
            For Each b In buchungen
                b.ErfassungTan = erfassungTan
                b.ErfassungsId = erfassungsId
                SaveItem(man, TableBuchungen, b)
            Next
        End Sub

    End Class

End Namespace
