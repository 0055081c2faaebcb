Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

    ''' <summary>The costs of documents and their split over the lines (abaZusatzkosten, abaZusatzkostenSplit).</summary>
    Public Class ZusatzkostenData

        ''' <summary>
        ''' The values in SaveZusatzkosten must follow this order: 19 cost columns, then 5 source
        ''' and 5 target reference columns, 29 in total.
        ''' </summary>
        Private Const Spalten As String = "Mandant, ID, Erfassungsart, BelID, BelPosID, Uuid, Kostenart, Kreditor, Betrag, Prozentsatz, Preiseinheit, GesamtBetragEw, UmlageBasis, UmlageBasisME, IstEinzelpreisManuell, IstGesamtBetragManuell, IstManuell, MitRahmenvertrag, ZusatzkostenKontoID, " &
            "QuelleTyp, QuelleBelID, QuelleBelPosID, QuelleBelegnummer, QuelleText, ZielTyp, ZielBelID, ZielBelPosID, ZielBelegnummer, ZielText"

        ''' <summary>Replaces the stored costs of the document by the collection; SaveMode Loeschen only deletes them.</summary>
        Public Shared Sub SaveZusatzkosten(man As Mandant, zk As ZusatzkostenCollection, beleg As Beleg, saveMode As SaveMode)
            ' The document's costs and splits are deleted on every save mode, so saving replaces
            ' them and Loeschen leaves none.
            DeleteZusatzkosten(man, beleg.Handle, beleg.Erfassungsart, saveMode, 0)
            If saveMode = SaveMode.Loeschen Then Return
            ' Splitting Spalten gives 29 names, so this builds "@p0, @p1, …, @p28"; only the count
            ' of names matters here.
            Dim werte = String.Join(", ", Spalten.Split(","c).Select(Function(s, i) "@p" & i))
            For Each item In zk
                ' A new cost gets its id before its row is written, because its split rows store
                ' it as ZkID.
                If item.Id = 0 Then item.Id = man.GetTan("abaZusatzkosten")
                item.BelId = beleg.Handle
                ' A cost without a line is stored with BelPosID 0; Load turns 0 back into no
                ' Position.
                item.BelPosId = If(item.Position Is Nothing, 0, item.Position.Handle)
                Dim belPosId = item.BelPosId
                ' A missing reference is written with the values of an empty ZusatzkostenReferenz,
                ' so the ten reference columns are always given a value.
                Dim q = If(item.ZusatzkostenReferenzQuelle, New ZusatzkostenReferenz)
                Dim z = If(item.ZusatzkostenReferenzZiel, New ZusatzkostenReferenz)
                Execute(man, "INSERT INTO abaZusatzkosten (" & Spalten & ") VALUES (" & werte & ")",
                        man.Id, item.Id, CInt(beleg.Erfassungsart), beleg.Handle, belPosId, item.Uuid, item.Kostenart, item.Kreditor, item.Betrag, item.Prozentsatz, item.Preiseinheit, item.GesamtBetragEw,
                        item.UmlageBasis, item.UmlageBasisME, item.IstEinzelpreisManuell, item.IstGesamtBetragManuell, item.IstManuell, item.MitRahmenvertrag, item.ZusatzkostenKontoId,
                        q.ReferenzTyp, q.ReferenzBelId, q.ReferenzBelPosId, q.ReferenzBelegnummer, q.ReferenzText, z.ReferenzTyp, z.ReferenzBelId, z.ReferenzBelPosId, z.ReferenzBelegnummer, z.ReferenzText)
                ' The split row takes the handle of its line when one is attached, and otherwise
                ' the BelPosId it already has.
                For Each s In item.ZusatzkostenSplit
                    Execute(man, "INSERT INTO abaZusatzkostenSplit (Mandant, Erfassungsart, BelID, ZkID, BelPosID, Basis, Betrag) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                            man.Id, CInt(beleg.Erfassungsart), beleg.Handle, item.Id, If(s.Position Is Nothing, s.BelPosId, s.Position.Handle), s.Basis, s.Betrag)
                Next
                ' Items and then the collection are marked unchanged only after their rows were
                ' written.
                item.Dirty = False
            Next
            zk.Dirty = False
        End Sub

        ''' <summary>Deletes the stored costs of a document.</summary>
        Public Shared Sub DeleteZusatzkosten(man As Mandant, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, saveMode As SaveMode, aenderungsNummer As Integer)
            ' The split rows are removed before the cost rows and match the whole document, not
            ' one ZkID.
            Execute(man, "DELETE FROM abaZusatzkostenSplit WHERE Mandant = @p0 AND Erfassungsart = @p1 AND BelID = @p2", man.Id, CInt(erfassungsart), belId)
            Execute(man, "DELETE FROM abaZusatzkosten WHERE Mandant = @p0 AND Erfassungsart = @p1 AND BelID = @p2", man.Id, CInt(erfassungsart), belId)
        End Sub

        ''' <summary>Loads the stored costs of the document (all of them, also those of its lines) into the collection.</summary>
        Public Shared Sub LoadZusatzkosten(man As Mandant, zk As ZusatzkostenCollection, beleg As Beleg, anhaengen As Boolean)
            Load(man, zk, beleg, Nothing, anhaengen)
        End Sub

        ''' <summary>Loads the stored costs of one document line into the collection.</summary>
        Public Shared Sub LoadZusatzkosten(man As Mandant, zk As ZusatzkostenCollection, pos As BelegPosition, anhaengen As Boolean)
            Load(man, zk, pos.Parent, pos, anhaengen)
        End Sub

        ''' <summary>
        ''' Both LoadZusatzkosten overloads come here; pos Nothing loads every cost of the document,
        ''' including those of its lines.
        ''' </summary>
        Private Shared Sub Load(man As Mandant, zk As ZusatzkostenCollection, beleg As Beleg, pos As BelegPosition, anhaengen As Boolean)
            ' With anhaengen True the loaded costs are added to what the collection already holds.
            If Not anhaengen Then zk.Clear()
            ' @p3 is always passed, but the condition only uses it for a single line; ordering by
            ' ID keeps the order in which the costs were created.
            Dim sql = "SELECT * FROM abaZusatzkosten WHERE Mandant = @p0 AND Erfassungsart = @p1 AND BelID = @p2" & If(pos Is Nothing, "", " AND BelPosID = @p3") & " ORDER BY ID"
            For Each item In ReadItems(man, Command(man, sql, man.Id, CInt(beleg.Erfassungsart), beleg.Handle, If(pos Is Nothing, 0, pos.Handle)))
                item.Beleg = beleg
                ' BelPosId 0 never matches, so a document-level cost keeps Position Nothing; an id
                ' with no matching line also leaves it Nothing.
                item.Position = beleg.Positionen.FirstOrDefault(Function(p) p.Handle = item.BelPosId AndAlso p.Handle <> 0)
                For Each s In item.ZusatzkostenSplit
                    ' Split lines are resolved by handle without the 0 guard; a handle no line has
                    ' leaves Position Nothing.
                    s.Position = beleg.Positionen.FirstOrDefault(Function(p) p.Handle = s.BelPosId)
                Next
                zk.Add(item)
                ' Dirty is cleared after Add, so being added does not leave the item marked as
                ' changed.
                item.Dirty = False
            Next
            zk.Dirty = False
        End Sub

        ''' <summary>The stored costs the command selects, with their cost type and split.</summary>
        Friend Shared Function ReadItems(man As Mandant, cmd As IGenericCommand) As List(Of ZusatzkostenItem)
            ' Works in two passes: the rows are read first, and the cost type and split are
            ' fetched only after that reader is disposed, so no two readers are open at once.
            Dim result As New List(Of ZusatzkostenItem)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim item As New ZusatzkostenItem With {
                        .Id = r.GetInt32("ID"), .Uuid = r.GetString("Uuid"), .Kreditor = r.GetString("Kreditor"), .Betrag = r.GetDecimal("Betrag"),
                        .Prozentsatz = r.GetDecimal("Prozentsatz"), .Preiseinheit = r.GetInt16("Preiseinheit"), .GesamtBetragEw = r.GetDecimal("GesamtBetragEw"),
                        .UmlageBasis = r.GetDecimal("UmlageBasis"), .UmlageBasisME = r.GetString("UmlageBasisME"), .IstEinzelpreisManuell = r.GetBoolean("IstEinzelpreisManuell"),
                        .IstGesamtBetragManuell = r.GetBoolean("IstGesamtBetragManuell"), .IstManuell = r.GetBoolean("IstManuell"), .MitRahmenvertrag = r.GetBoolean("MitRahmenvertrag"),
                        .ZusatzkostenKontoId = r.GetInt32("ZusatzkostenKontoID"),
                        .ZusatzkostenReferenzQuelle = ReadReferenz(man, r, "Quelle"), .ZusatzkostenReferenzZiel = ReadReferenz(man, r, "Ziel")}
                    ' Only the cost type's code is known here; the full cost type is looked up in
                    ' the second pass.
                    item.ZusatzkostenArt.Kostenart = r.GetString("Kostenart")
                    ' BelID is kept on the item because the split query below filters on it.
                    item.BelId = r.GetInt32("BelID")
                    item.BelPosId = r.GetInt32("BelPosID")
                    result.Add(item)
                End While
            End Using
            For Each item In result
                ' When abaZkArten has no such cost type, a placeholder carrying only the code
                ' keeps the code on the item.
                item.ZusatzkostenArt = If(ZusatzkostenArtItemData.Get(man, item.Kostenart), New ZusatzkostenArtItem With {.Kostenart = item.Kostenart})
                ' Split rows are matched by company, cost id and document; Erfassungsart is not
                ' part of this filter.
                Using r = Command(man, "SELECT * FROM abaZusatzkostenSplit WHERE Mandant = @p0 AND ZkID = @p1 AND BelID = @p2", man.Id, item.Id, item.BelId).ExecuteReader()
                    While r.Read()
                        item.ZusatzkostenSplit.Add(New ZusatzkostenSplitItem With {.BelPosId = r.GetInt32("BelPosID"), .Basis = r.GetDecimal("Basis"), .Betrag = r.GetDecimal("Betrag")})
                    End While
                End Using
            Next
            Return result
        End Function

        Private Shared Function ReadReferenz(man As Mandant, r As IGenericReader, art As String) As ZusatzkostenReferenz
            ' An empty type means no reference, which mirrors the empty reference SaveZusatzkosten
            ' writes for Nothing.
            If r.GetString(art & "Typ") = "" Then Return Nothing
            Return New ZusatzkostenReferenz With {.Mandant = man.Id, .ReferenzTyp = r.GetString(art & "Typ"), .ReferenzBelId = r.GetInt32(art & "BelID"),
                .ReferenzBelPosId = r.GetInt32(art & "BelPosID"), .ReferenzBelegnummer = r.GetString(art & "Belegnummer"), .ReferenzText = r.GetString(art & "Text")}
        End Function

        ''' <summary>The stored costs whose source (quelle True) or target reference is the document, or the line when belPosId is not 0.</summary>
        Public Shared Function LoadByReferenz(man As Mandant, quelle As Boolean, typ As String, belId As Integer, belPosId As Integer) As List(Of ZusatzkostenItem)
            ' The prefix picks the column set, e.g. quelle True filters QuelleTyp, QuelleBelID and
            ' QuelleBelPosID.
            Dim art = If(quelle, "Quelle", "Ziel")
            ' With belPosId 0 no line filter is added, so costs of the document and of all its
            ' lines are returned.
            Return ReadItems(man, Command(man, "SELECT * FROM abaZusatzkosten WHERE Mandant = @p0 AND " & art & "Typ = @p1 AND " & art & "BelID = @p2" &
                                                If(belPosId = 0, "", " AND " & art & "BelPosID = @p3") & " ORDER BY ID", man.Id, typ, belId, belPosId))
        End Function

    End Class

End Namespace
