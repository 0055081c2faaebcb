Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.Helper

    ''' <summary>
    ''' Costs charged from a source document (e.g. a freight invoice) to target documents: reads what a
    ''' source charged where, charges a cost to a target document, and holds the target documents it loaded
    ''' and locked.
    ''' </summary>
    Public Class BelegReferenzenHelper

        ''' <summary>
        ''' Target documents loaded by this helper, keyed "type|document id" by Schluessel.
        ''' Initialize shares this dictionary with a child helper.
        ''' </summary>
        Private _geladen As New Dictionary(Of String, Beleg)
        ''' <summary>
        ''' Semaphores held for documents, using the same keys as _geladen and also shared through
        ''' Initialize.
        ''' </summary>
        Private _sperren As New Dictionary(Of String, Sagede.Core.MultiUser.Semaphore)

        ''' <summary>
        ''' AddZusatzkostenToBeleg appends the reason here when a target document cannot be loaded.
        ''' </summary>
        Public Property Errors As New ApplicationStateInfo
        Public Property Properties As New ParameterBag
        Public Property ErfassungId As Integer
        ''' <summary>
        ''' Filled by ReadZusatzkostenReferenzen. The matching Load property gets a clone, so edits
        ''' to the working collection leave the read state untouched.
        ''' </summary>
        Public Property ZkReferenzen As ZusatzkostenReferenzCollection
        Public Property ZkReferenzenLoad As ZusatzkostenReferenzCollection
        Public Property ZkReferenzErfassungCollection As ZusatzkostenReferenzErfassungCollection
        Public Property ZkReferenzErfassungCollectionLoad As ZusatzkostenReferenzErfassungCollection

        ''' <summary>Works with the documents and locks of the parent helper.</summary>
        Public Sub Initialize(parent As BelegReferenzenHelper)
            ' The child gets the parent's dictionary instances, not copies, so loads, closes and
            ' lock releases in either helper affect both. ErfassungId is copied as a value, so
            ' IncrementErfassungId in one helper does not change the other.
            _geladen = parent._geladen
            _sperren = parent._sperren
            ErfassungId = parent.ErfassungId
        End Sub

        Public Sub IncrementErfassungId()
            ErfassungId += 1
        End Sub

        ''' <summary>
        ''' The semaphore name includes the company id. For company 1, type text "EK" and document
        ''' 4711, it is "Beleg.1.EK.4711".
        ''' </summary>
        Friend Shared Function SperrName(man As Mandant, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As String
            Return "Beleg." & man.Id & "." & BasicFunctions.ReferenzTyp(erfassungsart) & "." & belId
        End Function

        ''' <summary>
        ''' Local dictionary key without the company id: type text and document id, for example
        ''' "EK|4711".
        ''' </summary>
        Private Shared Function Schluessel(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As String
            Return BasicFunctions.ReferenzTyp(erfassungsart) & "|" & belId
        End Function

        Public Shared Sub FillZusatzkostenReferenz(man As Mandant, zr As ZusatzkostenReferenz, beleg As Beleg)
            zr.Mandant = man.Id
            zr.ReferenzTyp = BasicFunctions.ReferenzTyp(beleg.Erfassungsart)
            zr.ReferenzBelId = beleg.Handle
            ' Line id 0 marks a reference to the whole document.
            zr.ReferenzBelPosId = 0
            zr.ReferenzBelegnummer = beleg.Belegnummer.ToString()
            ' The display text is the document's Kennzeichen and number, then "vom" and the
            ' document date formatted as dd.MM.yyyy.
            zr.ReferenzText = beleg.Kennzeichen & " " & beleg.Belegnummer & " vom " & beleg.Belegdatum.ToString("dd.MM.yyyy")
        End Sub

        Public Shared Sub FillZusatzkostenReferenz(man As Mandant, zr As ZusatzkostenReferenz, pos As BelegPosition)
            ' Starts from the parent document's reference and then sets the line id, and appends
            ' ", Pos." with the position and article number to the text.
            FillZusatzkostenReferenz(man, zr, pos.Parent)
            zr.ReferenzBelPosId = pos.Handle
            zr.ReferenzText &= ", Pos. " & pos.Position & " " & pos.Artikelnummer
        End Sub

        ''' <summary>The target documents (or lines) the source document (or line) charged costs to.</summary>
        Public Sub ReadZusatzkostenReferenzen(man As Mandant, beleg As Beleg, pos As BelegPosition)
            ' Fills ZkReferenzErfassungCollection and its Load copy first, which the loop below
            ' reads.
            ReadZusatzkostenReferenzErfassung(man, beleg, pos)
            ZkReferenzen = New ZusatzkostenReferenzCollection
            For Each r In ZkReferenzErfassungCollection
                ' The cast makes the base Clone run instead of the shadowing one, so ZkReferenzen
                ' holds plain target references without cost amounts.
                ZkReferenzen.Add(CType(r, ZusatzkostenReferenz).Clone())
            Next
            ZkReferenzenLoad = ZkReferenzen.Clone()
        End Sub

        ''' <summary>Per target document (or line) the cost amounts the source document (or line) charged to it.</summary>
        Public Sub ReadZusatzkostenReferenzErfassung(man As Mandant, beleg As Beleg, pos As BelegPosition)
            ' When beleg is Nothing, pos must be set. When pos is set, the source reference is
            ' built from pos and its parent, and beleg is not used.
            If beleg Is Nothing Then beleg = pos.Parent
            Dim col As New ZusatzkostenReferenzErfassungCollection
            Dim quelle As New ZusatzkostenReferenz
            If pos Is Nothing Then FillZusatzkostenReferenz(man, quelle, beleg) Else FillZusatzkostenReferenz(man, quelle, pos)
            For Each item In ZusatzkostenData.LoadByReferenz(man, True, quelle.ReferenzTyp, quelle.ReferenzBelId, quelle.ReferenzBelPosId)
                ' A cost without a stored target reference gets one built from its own BelId and
                ' BelPosId, with the source's type and empty number and text.
                Dim ziel = If(item.ZusatzkostenReferenzZiel, New ZusatzkostenReferenz With {.Mandant = man.Id, .ReferenzTyp = quelle.ReferenzTyp, .ReferenzBelId = item.BelId, .ReferenzBelPosId = item.BelPosId})
                ' The first cost for a target key creates that target's group, and later costs
                ' with the same key join it.
                If Not col.Contains(ziel.ReferenzKey) Then
                    Dim erf As New ZusatzkostenReferenzErfassungItem
                    ziel.CopyTo(erf)
                    col.Add(erf)
                End If
                ' GesamtBetrag and GesamtBetragLoad both start as the stored home-currency total.
                ' IstBetragManuell takes IstEinzelpreisManuell, and the source reference is the
                ' cost's own instance, not a clone.
                col(ziel.ReferenzKey).Zusatzkosten.Add(New ZusatzkostenReferenzErfassungZkItem With {
                    .ZkUuid = item.Uuid, .ZkId = item.Id, .Kostenart = item.Kostenart, .Bezeichnung = item.ZusatzkostenArt.Bezeichnung,
                    .Betrag = item.Betrag, .Prozentsatz = item.Prozentsatz, .GesamtBetrag = item.GesamtBetragEw, .GesamtBetragLoad = item.GesamtBetragEw,
                    .IstGesamtBetragManuell = item.IstGesamtBetragManuell, .IstManuell = item.IstManuell, .IstBetragManuell = item.IstEinzelpreisManuell,
                    .IstGesamtpreisAenderbar = True, .ZusatzkostenReferenzQuelle = item.ZusatzkostenReferenzQuelle, .ZusatzkostenReferenzZiel = ziel})
            Next
            ZkReferenzErfassungCollection = col
            ' Clone is deep here, so edits to the working amounts do not reach the Load copy.
            ZkReferenzErfassungCollectionLoad = col.Clone()
        End Sub

        ''' <summary>
        ''' Keeps only target groups with at least one matching amount. Each kept group is a new
        ''' object holding the filtered amount items and a copy of the group's reference fields.
        ''' </summary>
        Private Shared Function FilterCollection(col As ZusatzkostenReferenzErfassungCollection, bedingung As Func(Of ZusatzkostenReferenzErfassungZkItem, Boolean)) As ZusatzkostenReferenzErfassungCollection
            Dim result As New ZusatzkostenReferenzErfassungCollection
            For Each erf In col
                Dim zk = erf.Filter(bedingung)
                ' Groups with no matching amount are left out, so the result can be empty.
                If zk.Count = 0 Then Continue For
                Dim copy As New ZusatzkostenReferenzErfassungItem With {.Zusatzkosten = zk}
                CType(erf, ZusatzkostenReferenz).CopyTo(copy)
                result.Add(copy)
            Next
            Return result
        End Function

        Public Shared Function GetZusatzkostenReferenzErfassungCollectionByQuellReferenz(col As ZusatzkostenReferenzErfassungCollection, quelle As ZusatzkostenReferenz) As ZusatzkostenReferenzErfassungCollection
            Return FilterCollection(col, Function(z) ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzQuelle, quelle))
        End Function

        Public Shared Function GetZusatzkostenReferenzErfassungCollectionByZielReferenz(col As ZusatzkostenReferenzErfassungCollection, ziel As ZusatzkostenReferenz) As ZusatzkostenReferenzErfassungCollection
            Return FilterCollection(col, Function(z) ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzZiel, ziel))
        End Function

        Public Shared Function GetZusatzkostenReferenzErfassungCollectionByQuellUndZielReferenz(col As ZusatzkostenReferenzErfassungCollection, quelle As ZusatzkostenReferenz, ziel As ZusatzkostenReferenz) As ZusatzkostenReferenzErfassungCollection
            Return FilterCollection(col, Function(z) ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzQuelle, quelle) AndAlso ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzZiel, ziel))
        End Function

        ''' <summary>
        ''' Charges an amount of the cost type from the source to the target document: updates the target's cost
        ''' with the id (or the one of this type from this source), else adds one, then recalculates and stores
        ''' the target's costs. False (reason in Errors) when the target cannot be loaded.
        ''' </summary>
        Public Function AddZusatzkostenToBeleg(man As Mandant, quelle As ZusatzkostenReferenz, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, kostenart As String, zkItemId As Integer, betrag As Decimal) As Boolean
            ' Reuses a document that was already loaded. Otherwise it loads the document and keeps
            ' it in _geladen until CloseReferenzBeleg or Dispose. No lock is taken here.
            Dim ziel = If(GetLoadedReferenzBeleg(belId, erfassungsart), LoadReferenzBeleg(man, belId, erfassungsart))
            If ziel Is Nothing Then
                Errors.AppendError(25120, "Beleg " & belId & " nicht gefunden")
                Return False
            End If
            Dim zk As New ZusatzkostenCollection
            ZusatzkostenData.LoadZusatzkosten(man, zk, ziel, False)
            ' With a non-zero zkItemId, only the id is matched and kostenart and quelle are
            ' ignored. With 0, the first cost of this type whose source matches quelle by type,
            ' document and line is used.
            Dim item = zk.FirstOrDefault(Function(z) If(zkItemId <> 0, z.Id = zkItemId, z.Kostenart = kostenart AndAlso ZusatzkostenReferenz.EqualsReferenz(z.ZusatzkostenReferenzQuelle, quelle)))
            If item Is Nothing Then
                item = ZusatzkostenManager.AddBelegZusatzkostenItem(man, kostenart, ziel, New List(Of Integer) From {0}, zk)
                ' A new cost gets its own copy of the source, and its target is the whole document
                ' with line id 0.
                item.ZusatzkostenReferenzQuelle = quelle.Clone()
                item.SetZkReferenzZiel(ziel)
            End If
            ' The amount replaces the cost's total instead of being added to it, and it is flagged
            ' as manual before the recalculation runs.
            item.GesamtBetragEw = betrag
            item.IstGesamtBetragManuell = True
            ZusatzkostenManager.RecalcZusatzkosten(man, zk, ziel, False)
            ' Only the target's costs are stored; the target document object itself is not saved
            ' here.
            ZusatzkostenData.SaveZusatzkosten(man, zk, ziel, SaveMode.Aendern)
            Return True
        End Function

        ''' <summary>Locks the document for this helper; False with the reason in msg when another holds it.</summary>
        Public Function LockBeleg(man As Mandant, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart, ByRef msg As String) As Boolean
            Dim key = Schluessel(belId, erfassungsart)
            ' A lock already held by this helper, or by one sharing its dictionary, counts as
            ' success without taking a second semaphore.
            If _sperren.ContainsKey(key) Then Return True
            Dim sperre = man.MultiUserServiceMain.AquireSemaphore(SperrName(man, belId, erfassungsart), man.Benutzer.Name, Sagede.Core.MultiUser.SemaphoreLockMode.Instant)
            ' On failure nothing is stored and msg is set. On success msg is left unchanged.
            If sperre.Failed Then
                msg = "Der Beleg " & belId & " wird gerade bearbeitet."
                Return False
            End If
            _sperren(key) = sperre
            Return True
        End Function

        Public Function ReleaseBelegLock(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
            Dim key = Schluessel(belId, erfassungsart)
            ' False when this helper holds no lock for the document.
            If Not _sperren.ContainsKey(key) Then Return False
            _sperren(key).Dispose()
            _sperren.Remove(key)
            Return True
        End Function

        Public Sub ReleaseBelegLocks()
            ' Releases every held lock, including those taken through helpers that share this
            ' dictionary.
            For Each s In _sperren.Values
                s.Dispose()
            Next
            _sperren.Clear()
        End Sub

        Public Function ReferenzBelegLoaded(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
            Return _geladen.ContainsKey(Schluessel(belId, erfassungsart))
        End Function

        Public Function GetLoadedReferenzBeleg(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Beleg
            Dim beleg As Beleg = Nothing
            ' TryGetValue leaves Nothing when the document is not loaded.
            _geladen.TryGetValue(Schluessel(belId, erfassungsart), beleg)
            Return beleg
        End Function

        Public Function LoadReferenzBeleg(man As Mandant, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Beleg
            ' Creates a new Beleg each time and replaces any document already stored under the
            ' same key. A failed Load returns Nothing and stores nothing.
            Dim beleg As New Beleg(man, erfassungsart)
            If Not beleg.Load(belId) Then Return Nothing
            _geladen(Schluessel(belId, erfassungsart)) = beleg
            Return beleg
        End Function

        Public Function CloseReferenzBeleg(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
            ' False when the document was not loaded. The document is only forgotten here, not
            ' saved.
            Return _geladen.Remove(Schluessel(belId, erfassungsart))
        End Function

        ''' <summary>
        ''' Drops the four reference collections but keeps the loaded documents and the locks.
        ''' </summary>
        Public Sub Clear()
            ZkReferenzen = Nothing
            ZkReferenzenLoad = Nothing
            ZkReferenzErfassungCollection = Nothing
            ZkReferenzErfassungCollectionLoad = Nothing
        End Sub

        Public Sub Dispose()
            ' Releases the locks, then forgets the loaded documents, then drops the collections.
            ' Because the dictionaries may be shared through Initialize, helpers that share them
            ' lose their locks and documents too.
            ReleaseBelegLocks()
            _geladen.Clear()
            Clear()
        End Sub

    End Class

End Namespace
