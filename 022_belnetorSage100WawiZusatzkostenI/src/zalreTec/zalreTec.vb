' Own COM type library zalreTec (additional costs and accruals) as plain .NET interfaces: each
' coclass interface X inherits its default interface _X, which holds the members the classes implement.
Namespace Global.zalreTec

    ''' <summary>
    ''' Read-only view of one document calculation: two totals and a landed unit price per document
    ''' line id. There are no setters, so COM clients can read a calculation through it but not
    ''' alter it; BelegHelper implements it by forwarding to Helper.BelegCalculator.
    ''' </summary>
    Public Interface _ZkBelegCalculator
        ReadOnly Property cWarenwert() As Decimal
        ReadOnly Property cSummeZusatzkosten() As Decimal
        Function cEinstandspreis(lBelPosID As Integer) As Decimal
    End Interface
    ''' <summary>
    ''' Adds no members, so a class implementing ZkBelegCalculator names its members as
    ''' ZkBelegCalculator.cWarenwert and so on, and they resolve to the declarations inherited from
    ''' _ZkBelegCalculator.
    ''' </summary>
    Public Interface ZkBelegCalculator
        Inherits _ZkBelegCalculator
    End Interface

    ''' <summary>
    ''' Reference helper for a document and its lines: reads references and their capture
    ''' collections, picks subsets of them, adds costs to other documents under locks, keeps loaded
    ''' reference documents and holds a capture id counter.
    ''' </summary>
    Public Interface _ZkBelegRefHelper
        ''' <summary>
        ''' Takes a parent of its own coclass type, so one helper can be set up under another.
        ''' </summary>
        Sub Initialize(oParentBelegReferenzenHelper As ZkBelegRefHelper)
        ''' <summary>
        ''' Document-level and line-level variants come in pairs: the Read methods end in ByBeleg or
        ''' ByPos and take an AbfBeleg or an AbfBelegPosition, and the Fill pair marks the line
        ''' variant with the suffix 2 instead of an overload.
        ''' </summary>
        Sub ReadZusatzkostenReferenzenByBeleg(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub ReadZusatzkostenReferenzenByPos(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition)
        Sub Clear()
        Sub Dispose()
        ''' <summary>
        ''' Each reference collection has a plain and a Load-suffixed property of the same type; all
        ''' four are read-only, so callers change their contents through the collections' own
        ''' members or the Read methods, never by assigning a new collection.
        ''' </summary>
        ReadOnly Property ZkReferenzen() As abaZkReferenzCol
        ReadOnly Property ZkReferenzenLoad() As abaZkReferenzCol
        ReadOnly Property ZkReferenzErfassungCollection() As abaZkRefErfCol
        ReadOnly Property ZkReferenzErfassungCollectionLoad() As abaZkRefErfCol
        Sub FillZusatzkostenReferenz(oMan As OLSysIInterop90.Mandant, oZkReferenz As abaZkReferenz, oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub FillZusatzkostenReferenz2(oMan As OLSysIInterop90.Mandant, oZkReferenz As abaZkReferenz, oPos As OLAbfIBeleg90.AbfBelegPosition)
        Sub ReadZusatzkostenReferenzErfassungByBeleg(oMan As OLSysIInterop90.Mandant, beleg As OLAbfIBeleg90.AbfBeleg)
        Sub ReadZusatzkostenReferenzErfassungByPos(oMan As OLSysIInterop90.Mandant, pos As OLAbfIBeleg90.AbfBelegPosition)
        ''' <summary>
        ''' The three filters take the collection to search as an argument instead of reading one of
        ''' the four properties, so the same call works on ZkReferenzErfassungCollection or on its
        ''' Load variant; they match on the source reference, the target reference, or both.
        ''' </summary>
        Function GetZusatzkostenReferenzErfassungCollectionByZkReferenzQuelle(oZkCol As abaZkRefErfCol, oZkReferenz As abaZkReferenz) As abaZkRefErfCol
        Function GetZusatzkostenReferenzErfassungCollectionByZkReferenzZiel(oZkCol As abaZkRefErfCol, oZkReferenz As abaZkReferenz) As abaZkRefErfCol
        Function GetZusatzkostenReferenzErfassungCollectionByZkReferenzQuelleUndZiel(oZkCol As abaZkRefErfCol, oZkReferenzQuelle As abaZkReferenz, oZkReferenzZiel As abaZkReferenz) As abaZkRefErfCol
        ''' <summary>
        ''' Adds one cost of type sKostenart with item id lZkItemId and amount cBetrag to the
        ''' document named by lBelId and lErfassungsart, and reports the outcome as a Boolean.
        ''' </summary>
        Function AddZusatzkostenToBeleg(oMan As OLSysIInterop90.Mandant, oZkReferenzQuelle As abaZkReferenz, lBelId As Integer, lErfassungsart As OLAbfITool90.AbfErfassungsart, sKostenart As String, lZkItemId As Integer, cBetrag As Decimal) As Boolean
        ''' <summary>
        ''' A document lock is named by the pair lBelId and lErfassungsart, and ReleaseBelegLock
        ''' takes the same pair, while ReleaseBelegLocks takes no arguments; LockBeleg returns a
        ''' Boolean and passes a text back through the ByRef sMsg.
        ''' </summary>
        Function LockBeleg(oMan As OLSysIInterop90.Mandant, lBelId As Integer, lErfassungsart As OLAbfITool90.AbfErfassungsart, ByRef sMsg As String) As Boolean
        Function ReleaseBelegLock(lBelId As Integer, lErfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
        Sub ReleaseBelegLocks()
        ''' <summary>
        ''' oErrors and oProperties have setters, so a caller can hand in its own ErrorCollection
        ''' and ParameterBag.
        ''' </summary>
        Property oErrors() As OLSysIInterop90.ErrorCollection
        Property oProperties() As OLSysIInterop90.ParameterBag
        ''' <summary>
        ''' Loaded reference documents are addressed by document id plus Erfassungsart:
        ''' ReferenzBelegLoaded tests the pair, GetLoadedReferenzBeleg returns the held document,
        ''' LoadReferenzBeleg also needs the Mandant, and CloseReferenzBeleg returns a Boolean for
        ''' the same pair.
        ''' </summary>
        Function ReferenzBelegLoaded(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
        Function GetLoadedReferenzBeleg(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As OLAbfIBeleg90.AbfBeleg
        Function LoadReferenzBeleg(man As OLSysIInterop90.Mandant, belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As OLAbfIBeleg90.AbfBeleg
        Function CloseReferenzBeleg(belId As Integer, erfassungsart As OLAbfITool90.AbfErfassungsart) As Boolean
        ''' <summary>
        ''' The capture id can be set directly through lErfassungId or advanced with
        ''' IncrementErfassungId.
        ''' </summary>
        Sub IncrementErfassungId()
        Property lErfassungId() As Integer
    End Interface
    Public Interface ZkBelegRefHelper
        Inherits _ZkBelegRefHelper
    End Interface

    ''' <summary>
    ''' Same member list as _BelegZrdngPpsHelper below; as separate interfaces, an object
    ''' implementing one cannot be passed where the other is expected.
    ''' </summary>
    Public Interface _BelegZrdngChargeHlpr
        ''' <summary>
        ''' CreateErfassungsId needs only the Mandant and the Get method only the line, while Set
        ''' and Prepare need both.
        ''' </summary>
        Function CreateErfassungsId(oMan As OLSysIInterop90.Mandant) As Integer
        Function GetBelegPositionErfassungsId(oPos As OLAbfIBeleg90.AbfBelegPosition) As Integer
        Sub SetBelegPositionErfassungsId(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition)
        Sub PrepareBelegPositionErfassungSitzung(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition)
    End Interface
    Public Interface BelegZrdngChargeHlpr
        Inherits _BelegZrdngChargeHlpr
    End Interface

    ''' <summary>
    ''' A caller that needs both this and the helper above has to hold two references, one typed per
    ''' interface.
    ''' </summary>
    Public Interface _BelegZrdngPpsHelper
        Function CreateErfassungsId(oMan As OLSysIInterop90.Mandant) As Integer
        Function GetBelegPositionErfassungsId(oPos As OLAbfIBeleg90.AbfBelegPosition) As Integer
        Sub SetBelegPositionErfassungsId(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition)
        Sub PrepareBelegPositionErfassungSitzung(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition)
    End Interface
    Public Interface BelegZrdngPpsHelper
        Inherits _BelegZrdngPpsHelper
    End Interface

    ''' <summary>
    ''' Booking collection. Item is overloaded by argument type: an Integer selects by position and
    ''' a String by key, so Item(3) and Item("3") are different lookups; Add returns a BuchungsItem,
    ''' and removal is split into RemoveByIndex and RemoveByKey.
    ''' </summary>
    Public Interface _Buchungen
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(lIndex As Integer) As BuchungsItem
        ReadOnly Property Item(sKey As String) As BuchungsItem
        Function Add(oBuchung As BuchungsItem) As BuchungsItem
        Sub Clear()
        Sub Dispose()
        Sub RemoveByIndex(lIndex As Integer)
        Sub RemoveByKey(sKey As String)
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface
    Public Interface Buchungen
        Inherits _Buchungen
    End Interface

    ''' <summary>
    ''' Wraps one OLReweIBuchung90.Buchung, which both Initialize and the writable Buchung property
    ''' supply; CollectionKey has no setter.
    ''' </summary>
    Public Interface _BuchungsItem
        Sub Initialize(oBuchung As OLReweIBuchung90.Buchung)
        Function ToString() As String
        Sub Dispose()
        Property Buchung() As OLReweIBuchung90.Buchung
        ReadOnly Property CollectionKey() As String
    End Interface
    Public Interface BuchungsItem
        Inherits _BuchungsItem
    End Interface

    ''' <summary>
    ''' Manager for release bookings of cost accruals: it is set up with a Mandant, a booking and a
    ''' capture object, holds accruals and releases as two Buchungen collections, creates release
    ''' bookings, and turns its state into the COM collection types.
    ''' </summary>
    Public Interface _BuchungsManager
        Sub Dispose()
        ''' <summary>
        ''' oBuchung and oZkBuchungsErfassung are read-only, so Initialize is the member of this
        ''' interface that supplies them.
        ''' </summary>
        Sub Initialize(oMan As OLSysIInterop90.Mandant, oBuchung As OLReweIBuchung90.Buchung, oZkBuchungsErfassung As abaZkBuchungsErfassg)
        Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property oBuchung() As OLReweIBuchung90.Buchung
        ReadOnly Property oZkBuchungsErfassung() As abaZkBuchungsErfassg
        ReadOnly Property oRueckstellungen() As Buchungen
        ReadOnly Property oAufloesungen() As Buchungen
        ''' <summary>
        ''' The plural Sub works from an open-item id and takes an opAusbuchen flag; the singular
        ''' Function takes an accrual id, has no such flag and returns the booking as
        ''' abaZkRueckstBuItem, whose bAusbuchen is writable.
        ''' </summary>
        Sub CreateAufloesungsBuchungen(rueckstellungsOpId As Integer, betragEw As Decimal, buchungsdatum As Date, opAusbuchen As Boolean)
        Function CreateAufloesungsBuchung(rueckstellungId As Integer, betragEw As Decimal, buchungsdatum As Date) As abaZkRueckstBuItem
        ''' <summary>
        ''' Overloaded by a kreditor argument; both forms take auchAusgebuchte, like the
        ''' bAuchAusgebuchte flag of the query methods in _abaZkRueckstItemDP.
        ''' </summary>
        Sub ReadKreditorRueckstellungen(auchAusgebuchte As Boolean)
        Sub ReadKreditorRueckstellungen(auchAusgebuchte As Boolean, kreditor As String)
        ''' <summary>
        ''' These return the COM collection interfaces; abaZkRueckstBuCol is the one
        ''' ZusatzkostenRueckstellungsBuchungenCollection implements.
        ''' </summary>
        Function ToZusatzkostenRueckstellungenCollection() As abaZkRueckstCol
        Function ToZusatzkostenRueckstellungsBuchungenCollection() As abaZkRueckstBuCol
        ''' <summary>
        ''' Reading and saving take an erfassungTan Integer, the same type as
        ''' abaZkBuchungsErfassg.hTan; validation takes no arguments and returns a Boolean.
        ''' </summary>
        Function ValidateAufloesungsbuchungenToBuchungserfassung() As Boolean
        Sub ReadAufloesungsbuchungenFromBuchungserfassung(erfassungTan As Integer)
        Sub SaveAufloesungsbuchungenToBuchungserfassung(erfassungTan As Integer)
        ''' <summary>
        ''' The capture id has a Sub that creates it and a Function that returns it.
        ''' </summary>
        Sub CreateBuchungsErfassungsId()
        Function GetBuchungsErfassungsId() As Integer
        ''' <summary>
        ''' Removal takes the COM item interfaces abaZkRueckstBuItem and abaZkRueckstItem, not ids.
        ''' </summary>
        Sub RemoveRueckstellungsBuchungsItem(oItem As abaZkRueckstBuItem)
        Sub RemoveRueckstellungsOpItem(oItem As abaZkRueckstItem)
    End Interface
    Public Interface BuchungsManager
        Inherits _BuchungsManager
    End Interface

    ''' <summary>
    ''' Collection of capture references. Contains tests the triple typ, belId, belPosId, the same
    ''' values abaZkRefErfItem holds as sReferenzTyp, lReferenzBelId and lReferenzBelPosId;
    ''' enumeration is exposed as NewEnum besides the inherited IEnumerable.GetEnumerator.
    ''' </summary>
    Public Interface _abaZkRefErfCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(lIndex As Integer) As abaZkRefErfItem
        ReadOnly Property Item(sKey As String) As abaZkRefErfItem
        Sub Add(oItem As abaZkRefErfItem)
        Sub Clear()
        Sub Remove(lIndex As Integer)
        Sub Remove(sKey As String)
        Function Contains(typ As String, belId As Integer, belPosId As Integer) As Boolean
        Sub Dispose()
        Function NewEnum() As System.Collections.IEnumerator
    End Interface
    Public Interface abaZkRefErfCol
        Inherits _abaZkRefErfCol
    End Interface

    ''' <summary>
    ''' One captured reference with its costs in oZusatzkosten. CopyTo writes into an item the
    ''' caller supplies and takes a bDeep flag, while Clone returns an item.
    ''' </summary>
    Public Interface _abaZkRefErfItem
        Property sReferenzTyp() As String
        Property lReferenzBelPosId() As Integer
        Property lReferenzBelId() As Integer
        Property sReferenzBelegnummer() As String
        Property sReferenzText() As String
        ReadOnly Property ReferenzKey() As String
        ReadOnly Property oZusatzkosten() As abaZkRefErfZkCol
        Sub CopyTo(oDest As abaZkRefErfItem, bDeep As Boolean)
        Function Clone() As abaZkRefErfItem
    End Interface
    Public Interface abaZkRefErfItem
        Inherits _abaZkRefErfItem
    End Interface

    ''' <summary>
    ''' Costs of one reference; unlike _abaZkRefErfCol it has separate Contains tests for the source
    ''' and the target reference, each on the same typ, belId, belPosId triple.
    ''' </summary>
    Public Interface _abaZkRefErfZkCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(lIndex As Integer) As abaZkRefErfZkItem
        ReadOnly Property Item(sKey As String) As abaZkRefErfZkItem
        Sub Add(oItem As abaZkRefErfZkItem)
        Sub Clear()
        Sub Remove(lIndex As Integer)
        Sub Remove(sKey As String)
        Sub Dispose()
        Function ContainsReferenzQuelle(typ As String, belId As Integer, belPosId As Integer) As Boolean
        Function ContainsReferenzZiel(typ As String, belId As Integer, belPosId As Integer) As Boolean
        Function NewEnum() As System.Collections.IEnumerator
    End Interface
    Public Interface abaZkRefErfZkCol
        Inherits _abaZkRefErfZkCol
    End Interface

    ''' <summary>
    ''' One cost on a reference, linking a source and a target abaZkReferenz. sCollectionKey has no
    ''' setter, while the amounts and the manual flags all have one.
    ''' </summary>
    Public Interface _abaZkRefErfZkItem
        ReadOnly Property sCollectionKey() As String
        Property bDirty() As Boolean
        Property sZkUuid() As String
        Property lZkID() As Integer
        Property lZkSplitID() As Integer
        Property sKostenart() As String
        Property sBezeichnung() As String
        ''' <summary>
        ''' bHatGesamtBetragBeleg stands beside cGesamtBetragBeleg, and cGesamtBetrag has a Load
        ''' counterpart in cGesamtBetragLoad, like the plain and Load pairs of _ZkBelegRefHelper.
        ''' </summary>
        Property bHatGesamtBetragBeleg() As Boolean
        Property cGesamtBetragBeleg() As Decimal
        Property cBetrag() As Decimal
        Property cProzentsatz() As Decimal
        Property cGesamtBetrag() As Decimal
        Property cGesamtBetragLoad() As Decimal
        Property bIstGesamtBetragManuell() As Boolean
        Property bIstManuell() As Boolean
        Property bIstBetragManuell() As Boolean
        Property bIstGesamtpreisAenderbar() As Boolean
        Property oZkReferenzQuelle() As abaZkReferenz
        Property oZkReferenzZiel() As abaZkReferenz
        Sub CopyTo(oDest As abaZkRefErfZkItem, bDeep As Boolean)
        Function Clone() As abaZkRefErfZkItem
    End Interface
    Public Interface abaZkRefErfZkItem
        Inherits _abaZkRefErfZkItem
    End Interface

    ''' <summary>
    ''' Accrual collection; unlike Buchungen.Add, Add here is a Sub and returns nothing, and removal
    ''' is an overloaded Remove by Integer index or String key.
    ''' </summary>
    Public Interface _abaZkRueckstCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(lIndex As Integer) As abaZkRueckstItem
        ReadOnly Property Item(sKey As String) As abaZkRueckstItem
        Sub Add(oItem As abaZkRueckstItem)
        Sub Clear()
        Sub Remove(lIndex As Integer)
        Sub Remove(sKey As String)
        Sub Dispose()
        Function NewEnum() As System.Collections.IEnumerator
    End Interface
    Public Interface abaZkRueckstCol
        Inherits _abaZkRueckstCol
    End Interface

    ''' <summary>
    ''' Data provider for accruals. LoadItem and SaveItem both take istBuchungserfassung; the
    ''' existence test and the select-command builder take the same three arguments, one returning a
    ''' Boolean, the other the command text as String.
    ''' </summary>
    Public Interface _abaZkRueckstItemDP
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer, istBuchungserfassung As Boolean) As abaZkRueckstItem
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkRueckstItem, istBuchungserfassung As Boolean)
        Function gbKreditorZusatzkostenRueckstellungenExists(oMan As OLSysIInterop90.Mandant, sKreditor As String, bAuchAusgebuchte As Boolean) As Boolean
        Function gsKreditorZusatzkostenRueckstellungenSelectCommand(oMan As OLSysIInterop90.Mandant, sKreditor As String, bAuchAusgebuchte As Boolean) As String
    End Interface
    Public Interface abaZkRueckstItemDP
        Inherits _abaZkRueckstItemDP
    End Interface

    ''' <summary>
    ''' Master data item pattern repeated by several interfaces below: Initialize takes the Mandant
    ''' id, which then has no setter; lID is read-only and changes only through SetId; bDirty is
    ''' writable.
    ''' </summary>
    Public Interface _abaZkBereichItem
        Property bAktiv() As Boolean
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property sMemo() As String
        Property sBereich() As String
        Property sBezeichnung() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkBereichItem
        Inherits _abaZkBereichItem
    End Interface

    ''' <summary>
    ''' Data provider pattern of the master data: Delete, Load and Save, each with the Mandant,
    ''' addressing items by Integer id, except _abaZkArtItemDP, which uses the kostenart string.
    ''' </summary>
    Public Interface _abaZkBereichItemDP
        Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkBereichItem
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkBereichItem)
    End Interface
    Public Interface abaZkBereichItemDP
        Inherits _abaZkBereichItemDP
    End Interface

    ''' <summary>
    ''' Declared before its item type _abaZkBerVersArtItem further down; order within a namespace
    ''' does not matter to the compiler.
    ''' </summary>
    Public Interface _abaZkBerVersArtItDP
        Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkBerVersArtItem
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkBerVersArtItem)
    End Interface
    Public Interface abaZkBerVersArtItDP
        Inherits _abaZkBerVersArtItDP
    End Interface

    ''' <summary>
    ''' Booking capture: Initialize supplies the TAN and the debit and credit accounts, which have
    ''' no setters afterwards, along with date, amount and memo, which stay writable.
    ''' </summary>
    Public Interface _abaZkBuchungsErfassg
        Sub Initialize(hTan As Integer, oKontoSoll As OLSysIInterop90.Konto, oKontoHaben As OLSysIInterop90.Konto, cBuchungsbetragEw As Decimal, dtBuchungsdatum As Date, sBuchungsmemo As String)
        Sub Dispose()
        ReadOnly Property hTan() As Integer
        ReadOnly Property oKontoSoll() As OLSysIInterop90.Konto
        ReadOnly Property oKontoHaben() As OLSysIInterop90.Konto
        Property dtBuchungsdatum() As Date
        Property cBuchungsbetragEw() As Decimal
        Property sBuchungsmemo() As String
    End Interface
    Public Interface abaZkBuchungsErfassg
        Inherits _abaZkBuchungsErfassg
    End Interface

    ''' <summary>
    ''' Cost collection of a document or line. sFootprint has no setter and SetFootprint is the
    ''' member that takes the inputs for it, while sGetFootprint takes the same Mandant and document
    ''' but returns the String.
    ''' </summary>
    Public Interface _ZusatzkostenCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count() As Integer
        ''' <summary>
        ''' Item access uses the separately named ItemByIndex and ItemByKey rather than one
        ''' overloaded Item, and there are two enumerator functions, GetEnumerator and
        ''' GetEnumerator1.
        ''' </summary>
        ReadOnly Property ItemByIndex(lIndex As Integer) As ZusatzkostenItem
        ReadOnly Property ItemByKey(sKey As String) As ZusatzkostenItem
        ReadOnly Property sFootprint() As String
        Sub SetFootprint(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg)
        Function sGetFootprint(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg) As String
        Property bDirty() As Boolean
        Sub Initialize()
        Sub Clear()
        Sub Dispose()
        Sub RemoveByIndex(lIndex As Integer)
        Sub RemoveByKey(sKey As String)
        Function GetEnumerator() As System.Collections.IEnumerator
        Function GetEnumerator1() As System.Collections.IEnumerator
    End Interface
    Public Interface ZusatzkostenCol
        Inherits _ZusatzkostenCol
    End Interface

    ''' <summary>
    ''' Costs are deleted per document id and Erfassungsart with a SaveMode and an Aenderungsnummer,
    ''' saved from a collection plus document, and loaded into a collection the caller supplies,
    ''' from either a document or a line.
    ''' </summary>
    Public Interface _ZusatzkostenDataPr
        Sub DeleteZusatzkosten(oMan As OLSysIInterop90.Mandant, lBelId As Integer, lErfassungsart As OLAbfITool90.AbfErfassungsart, lSaveMode As SaveMode, lAenderungsNummer As Integer)
        Sub SaveZusatzkosten(oMan As OLSysIInterop90.Mandant, oZk As ZusatzkostenCol, oBeleg As OLAbfIBeleg90.AbfBeleg, lSaveMode As SaveMode)
        Sub LoadZusatzkostenBeleg(oMan As OLSysIInterop90.Mandant, oZk As ZusatzkostenCol, oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub LoadZusatzkostenPosition(oMan As OLSysIInterop90.Mandant, oZk As ZusatzkostenCol, oPos As OLAbfIBeleg90.AbfBelegPosition)
    End Interface
    Public Interface ZusatzkostenDataPr
        Inherits _ZusatzkostenDataPr
    End Interface

    Public Interface _ZusatzkostenDivDataP
        ''' <summary>
        ''' Single lookup from a Versandart to a String, which needs the Mandant.
        ''' </summary>
        Function LookupVersandartVersender(man As OLSysIInterop90.Mandant, versandart As String) As String
    End Interface
    Public Interface ZusatzkostenDivDataP
        Inherits _ZusatzkostenDivDataP
    End Interface

    ''' <summary>
    ''' One cost. It links back to its parent collection and out to its split and its calculator,
    ''' all read-only. sKostenart has no setter and changes through bSetKostenart, which needs the
    ''' Mandant and returns a Boolean.
    ''' </summary>
    Public Interface _ZusatzkostenItem
        Function bEquals(oZkItem As ZusatzkostenItem) As Boolean
        Function bReferenceEquals(oZkItem As ZusatzkostenItem) As Boolean
        Function bSetKostenart(oMan As OLSysIInterop90.Mandant, sKostenart As String) As Boolean
        Function sToString() As String
        Sub Dispose()
        Property sUuid() As String
        ReadOnly Property lID() As Integer
        ReadOnly Property oParentZusatzkostenCol() As ZusatzkostenCol
        ReadOnly Property oZusatzkostenSplit() As ZusatzkostenSplit
        ReadOnly Property oKostenCalculator() As ZkCalculator
        ReadOnly Property sCollectionKey() As String
        ReadOnly Property sKostenart() As String
        Property sKreditor() As String
        Property sBezeichnung() As String
        Property sSachkonto() As String
        Property sGegenkonto() As String
        Property cBetrag() As Decimal
        Property cProzentsatz() As Decimal
        ''' <summary>
        ''' lPreisquotient is read-only next to the writable nPreiseinheit; _abaZkKredZonenPrLItm
        ''' has the same pair.
        ''' </summary>
        ReadOnly Property lPreisquotient() As Integer
        Property nPreiseinheit() As Short
        ReadOnly Property cGesamtUmlageBasis() As Decimal
        ReadOnly Property sGesamtUmlageBasisME() As String
        Property cGesamtBetragEW() As Decimal
        ''' <summary>
        ''' Umlageverfahren, Preisfindung and Zuordnungsart are read-only on the cost, while
        ''' _abaZkArtItem lets them be set on the cost type.
        ''' </summary>
        ReadOnly Property lUmlageverfahren() As ZusatzkostenUmlageverfahren
        ReadOnly Property lPreisfindung() As ZusatzkostenPreisfindung
        ReadOnly Property lZuordnungsart() As ZusatzkostenZuordnungsarten
        Property nPrioritaet() As Short
        Property cMindestgewichtVE() As Decimal
        Property bIstEinzelpreisManuell() As Boolean
        Property bIstGesamtBetragManuell() As Boolean
        Property bIstManuell() As Boolean
        Property bMitRueckstellung() As Boolean
        ''' <summary>
        ''' Bereich and Konto are referenced by Integer id, the same type as lID of
        ''' _abaZkBereichItem and _abaZkKtoItem.
        ''' </summary>
        Property lZusatzkostenBereichID() As Integer
        Property lZusatzkostenKontoID() As Integer
        Property bDirty() As Boolean
        ReadOnly Property bMitRahmenvertrag() As Boolean
        Property oZkReferenzQuelle() As abaZkReferenz
        Property oZkReferenzZiel() As abaZkReferenz
        ''' <summary>
        ''' Source and target references can be assigned directly or set from a document or, with
        ''' the suffix 2, from a line.
        ''' </summary>
        Sub SetZkReferenzQuelle(oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub SetZkReferenzQuelle2(oPos As OLAbfIBeleg90.AbfBelegPosition)
        Sub SetZkReferenzZiel(oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub SetZkReferenzZiel2(oPos As OLAbfIBeleg90.AbfBelegPosition)
        Property sRechnungskostenart() As String
    End Interface
    Public Interface ZusatzkostenItem
        Inherits _ZusatzkostenItem
    End Interface

    ''' <summary>
    ''' Account-article item. lZusatzkostenKontoID has no setter; SetId2 changes it together with
    ''' lID, while SetId changes lID alone.
    ''' </summary>
    Public Interface _abaZkKtoArtikelItem
        Property bAktiv() As Boolean
        Property bDirty() As Boolean
        Property cBetrag() As Decimal
        Property cProzentsatz() As Decimal
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        ReadOnly Property lZusatzkostenKontoID() As Integer
        Property sArtikelnummer() As String
        ReadOnly Property sCollectionKey() As String
        Sub SetId(newId As Integer)
        Sub SetId2(newId As Integer, newZusatzkostenKontoId As Integer)
        Property sMemo() As String
        Property sSachkonto() As String
        Property sGegenkonto() As String
        Property sKostenart() As String
        Property sKreditor() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkKtoArtikelItem
        Inherits _abaZkKtoArtikelItem
    End Interface

    ''' <summary>
    ''' Same Delete, Load and Save shape as the other providers, with Konto in the method names.
    ''' </summary>
    Public Interface _abaZkKtoArtikelItDP
        Sub DeleteKontoArtikelItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadKontoArtikelItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkKtoArtikelItem
        Sub SaveKontoArtikelItem(man As OLSysIInterop90.Mandant, kontoArtikelItem As abaZkKtoArtikelItem)
    End Interface
    Public Interface abaZkKtoArtikelItDP
        Inherits _abaZkKtoArtikelItDP
    End Interface

    ''' <summary>
    ''' Account item of the master data pattern, with account and account group strings.
    ''' </summary>
    Public Interface _abaZkKtoItem
        Property bAktiv() As Boolean
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property sMemo() As String
        Property sKto() As String
        Property sKtoGruppe() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkKtoItem
        Inherits _abaZkKtoItem
    End Interface

    Public Interface _abaZkKtoItemDP
        Sub DeleteKontoItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadKontoItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkKtoItem
        Sub SaveKontoItem(man As OLSysIInterop90.Mandant, kontoItem As abaZkKtoItem)
    End Interface
    Public Interface abaZkKtoItemDP
        Inherits _abaZkKtoItemDP
    End Interface

    ''' <summary>
    ''' Creditor zone; the postal code ranges and price lists below point to a zone through
    ''' lZonenID.
    ''' </summary>
    Public Interface _abaZkKredZonenItem
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property sKreditor() As String
        Property sZone() As String
        Property sBezeichnung() As String
        Property sMemo() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkKredZonenItem
        Inherits _abaZkKredZonenItem
    End Interface

    Public Interface _abaZkKredZonenDProv
        Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkKredZonenItem
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkKredZonenItem)
    End Interface
    Public Interface abaZkKredZonenDProv
        Inherits _abaZkKredZonenDProv
    End Interface

    ''' <summary>
    ''' Postal code range of a zone: a country plus from and to bounds, both held as strings.
    ''' </summary>
    Public Interface _abaZkKredZonenPlzItm
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property lZonenID() As Integer
        Property sLand() As String
        Property sPlzVon() As String
        Property sPlzBis() As String
        Property sMemo() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkKredZonenPlzItm
        Inherits _abaZkKredZonenPlzItm
    End Interface

    Public Interface _abaZkKredZonenPlzDP
        Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkKredZonenPlzItm
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkKredZonenPlzItm)
    End Interface
    Public Interface abaZkKredZonenPlzDP
        Inherits _abaZkKredZonenPlzDP
    End Interface

    ''' <summary>
    ''' Price list of a zone with a validity start dtGueltigVon; its positions point to it through
    ''' lPreislistenID.
    ''' </summary>
    Public Interface _abaZkKredZonenPrLItm
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property lZonenID() As Integer
        Property sBezeichnung() As String
        Property sGruppe() As String
        Property dtGueltigVon() As Date
        ReadOnly Property lPreisquotient() As Integer
        Property nPreiseinheit() As Short
        Property sMemo() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkKredZonenPrLItm
        Inherits _abaZkKredZonenPrLItm
    End Interface

    Public Interface _abaZkKredZonenPrLDP
        Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkKredZonenPrLItm
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkKredZonenPrLItm)
        ''' <summary>
        ''' Copies the price list with the given id under a new description and returns an Integer;
        ''' besides LoadItem it is the only method of this provider that returns a value.
        ''' </summary>
        Function CopyPreisliste(man As OLSysIInterop90.Mandant, id As Integer, bezeichnungNeu As String) As Integer
    End Interface
    Public Interface abaZkKredZonenPrLDP
        Inherits _abaZkKredZonenPrLDP
    End Interface

    ''' <summary>
    ''' Price list position: cost type, a quantity threshold cAbMenge and a unit price.
    ''' </summary>
    Public Interface _abaZkKredZnPrLPosItm
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property lPreislistenID() As Integer
        Property sKostenart() As String
        Property cAbMenge() As Decimal
        Property cEinzelpreis() As Decimal
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkKredZnPrLPosItm
        Inherits _abaZkKredZnPrLPosItm
    End Interface

    Public Interface _abaZkKredZnPrLPosDP
        Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkKredZnPrLPosItm
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkKredZnPrLPosItm)
    End Interface
    Public Interface abaZkKredZnPrLPosDP
        Inherits _abaZkKredZnPrLPosDP
    End Interface

    ''' <summary>
    ''' Central cost manager. Beleg and Position forms come in pairs: oInit, oGet, oAdd...Item,
    ''' Remove and the reference getters with and without Load; validation and recalculation report
    ''' their outcome as a Boolean.
    ''' </summary>
    Public Interface _ZusatzkostenManager
        Sub Dispose()
        ''' <summary>
        ''' Initialize takes an ErrorCollection while oErrors stays writable, and the validation
        ''' methods take their own oErrors argument as well.
        ''' </summary>
        Sub Initialize(oMan As OLSysIInterop90.Mandant, oErrors As OLSysIInterop90.ErrorCollection)
        Function bValidateAufteilungsdifferenzen(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function bValidateKreditoren(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, bPlatzhalterZulaessig As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function bRecalcZusatzkosten(oMan As OLSysIInterop90.Mandant, oZk As ZusatzkostenCol, oBeleg As OLAbfIBeleg90.AbfBeleg) As Boolean
        Function oAddBelegZusatzkostenItem(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, sKostenart As String, oZk As ZusatzkostenCol) As ZusatzkostenItem
        Function oAddPosZusatzkostenItem(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition, sKostenart As String, oZk As ZusatzkostenCol) As ZusatzkostenItem
        Property oErrors() As OLSysIInterop90.ErrorCollection
        Function oInitBelegZusatzkosten(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg) As ZusatzkostenCol
        Function oInitPositionZusatzkosten(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) As ZusatzkostenCol
        Function oGetBelegZusatzkosten(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg) As ZusatzkostenCol
        Function oGetPositionZusatzkosten(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) As ZusatzkostenCol
        ReadOnly Property oProperties() As OLSysIInterop90.ParameterBag
        Sub RemoveBelegZusatzkosten(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg)
        Sub RemovePositionZusatzkosten(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition)
        ''' <summary>
        ''' oBelegCalculator takes no document; bBelegCalculatorGueltig is the member here that
        ''' relates it to a given AbfBeleg.
        ''' </summary>
        Function bBelegCalculatorGueltig(oBeleg As OLAbfIBeleg90.AbfBeleg) As Boolean
        ReadOnly Property oBelegCalculator() As ZkBelegCalculator
        Function oGetBelegReferenzZusatzkosten(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg) As ZusatzkostenCol
        Function oGetBelegReferenzZusatzkostenLoad(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg) As ZusatzkostenCol
        Function oGetPositionReferenzZusatzkosten(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) As ZusatzkostenCol
        Function oGetPositionReferenzZusatzkostenLoad(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) As ZusatzkostenCol
    End Interface
    Public Interface ZusatzkostenManager
        Inherits _ZusatzkostenManager
    End Interface

    ''' <summary>
    ''' Reference to a document or line. The A-suffixed comparisons take two references and the
    ''' others compare with a source; ReferenzKey is read-only, while GetReferenzKey returns a key
    ''' for the reference passed in.
    ''' </summary>
    Public Interface _abaZkReferenz
        ReadOnly Property CollectionKey() As String
        Property nMandantId() As Short
        Property sReferenzTyp() As String
        Property lReferenzBelPosId() As Integer
        Property lReferenzBelId() As Integer
        Property sReferenzBelegnummer() As String
        Property sReferenzText() As String
        Function GetReferenzKey(zr As abaZkReferenz) As String
        ReadOnly Property ReferenzKey() As String
        Function EqualsBelegReferenzA(objA As abaZkReferenz, objB As abaZkReferenz) As Boolean
        Function EqualsBelegReferenz(source As abaZkReferenz) As Boolean
        Function EqualsReferenzA(objA As abaZkReferenz, objB As abaZkReferenz) As Boolean
        Function EqualsReferenz(source As abaZkReferenz) As Boolean
        ''' <summary>
        ''' EqualsA takes both arguments ByRef, so an implementation could replace the caller's
        ''' references, unlike the ByVal EqualsBelegReferenzA and EqualsReferenzA.
        ''' </summary>
        Function EqualsA(ByRef objA As abaZkReferenz, ByRef objB As abaZkReferenz) As Boolean
        Function Equals(source As abaZkReferenz) As Boolean
        Sub CopyTo(oDest As abaZkReferenz)
        Function Clone() As abaZkReferenz
    End Interface
    Public Interface abaZkReferenz
        Inherits _abaZkReferenz
    End Interface

    ''' <summary>
    ''' Reference collection with ItemByIndex, ItemByKey, RemoveByIndex and RemoveByKey, the named
    ''' style also used by _ZusatzkostenCol.
    ''' </summary>
    Public Interface _abaZkReferenzCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count() As Integer
        ReadOnly Property ItemByIndex(lIndex As Integer) As abaZkReferenz
        ReadOnly Property ItemByKey(sKey As String) As abaZkReferenz
        Sub Add(oItem As abaZkReferenz)
        Sub Clear()
        Sub RemoveByIndex(lIndex As Integer)
        Sub RemoveByKey(sKey As String)
        Sub Dispose()
        Function GetEnumerator() As System.Collections.IEnumerator
    End Interface
    Public Interface abaZkReferenzCol
        Inherits _abaZkReferenzCol
    End Interface

    ''' <summary>
    ''' Accrual; ZusatzkostenRueckstellungenItem implements it and keeps lID, lBelID and
    ''' cBetragOffen read-only as well.
    ''' </summary>
    Public Interface _abaZkRueckstItem
        ReadOnly Property lID() As Integer
        ReadOnly Property lBelID() As Integer
        Property sKreditor() As String
        Property sKostenart() As String
        Property cBetrag() As Decimal
        ReadOnly Property cBetragOffen() As Decimal
        Property bAusgebucht() As Boolean
        Property dtDatum() As Date
    End Interface
    Public Interface abaZkRueckstItem
        Inherits _abaZkRueckstItem
    End Interface

    ''' <summary>
    ''' Release booking of an accrual, implemented by ZusatzkostenRueckstellungsBuchungenItem;
    ''' lRueckstellungID is read-only like lID.
    ''' </summary>
    Public Interface _abaZkRueckstBuItem
        ReadOnly Property lID() As Integer
        ReadOnly Property lRueckstellungID() As Integer
        Property cBetragEw() As Decimal
        Property dtBuchungsdatum() As Date
        Property bAusbuchen() As Boolean
    End Interface
    Public Interface abaZkRueckstBuItem
        Inherits _abaZkRueckstBuItem
    End Interface

    ''' <summary>
    ''' Only Count, index access and the inherited enumeration: no key lookup, Add or Remove, so COM
    ''' clients cannot change which bookings the list holds.
    ''' </summary>
    Public Interface _abaZkRueckstBuCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count() As Integer
        ReadOnly Property Item(lIndex As Integer) As abaZkRueckstBuItem
    End Interface
    Public Interface abaZkRueckstBuCol
        Inherits _abaZkRueckstBuCol
    End Interface

    ''' <summary>
    ''' Split of one cost over document lines: count, total and amount per line id.
    ''' </summary>
    Public Interface _ZusatzkostenSplit
        ReadOnly Property Count() As Integer
        ReadOnly Property cSumme() As Decimal
        Function cBetrag(lBelPosID As Integer) As Decimal
    End Interface
    Public Interface ZusatzkostenSplit
        Inherits _ZusatzkostenSplit
    End Interface

    ''' <summary>
    ''' Calls for after save, after delete and before cancel. Save takes a SaveMode and flags for
    ''' locking and for using its own transaction, delete only the transaction flag, cancel neither;
    ''' all take an ErrorCollection and return a Boolean.
    ''' </summary>
    Public Interface _CommonMethodHelper
        Function ExecuteBelegAfterSave(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, lSaveMode As SaveMode, bLockBeleg As Boolean, bUseOwnTransaction As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function ExecuteBelegAfterDelete(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, bUseOwnTransaction As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function ExecuteBelegBeforeCancel(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, oErrors As OLSysIInterop90.ErrorCollection) As Boolean
    End Interface
    Public Interface CommonMethodHelper
        Inherits _CommonMethodHelper
    End Interface

    ''' <summary>
    ''' License checks: LicenseValid and the three HatLizenz functions take bSilentValidation, while
    ''' LicenseEdit returns nothing and takes oErrors.
    ''' </summary>
    Public Interface _LicProvider
        Sub LicenseEdit(oMan As OLSysIInterop90.Mandant, lSecurityApp As SECURITY_APPS, oErrors As OLSysIInterop90.ErrorCollection)
        Function LicenseValid(oMan As OLSysIInterop90.Mandant, lSecurityApp As SECURITY_APPS, bSilentValidation As Boolean, oErrors As OLSysIInterop90.ErrorCollection) As Boolean
        Function HatLizenzZusatzkostenMitPreiskalkulation(oMan As OLSysIInterop90.Mandant, bSilentValidation As Boolean) As Boolean
        Function HatLizenzZusatzkostenMitBelegzuordnung(oMan As OLSysIInterop90.Mandant, bSilentValidation As Boolean) As Boolean
        Function HatLizenzChargenkosten(oMan As OLSysIInterop90.Mandant, bSilentValidation As Boolean) As Boolean
        Function GetSecurityAppName(lSecurityApp As SECURITY_APPS) As String
    End Interface
    Public Interface LicProvider
        Inherits _LicProvider
    End Interface

    ''' <summary>
    ''' Cost type; unlike the other master data items it has no lID or SetId, and its provider
    ''' addresses it by the sKostenart string.
    ''' </summary>
    Public Interface _abaZkArtItem
        Property bAktiv() As Boolean
        Property bDirty() As Boolean
        Property bMitRueckstellung() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        Property sKostenart() As String
        Property sMemo() As String
        Property sBezeichnung() As String
        Property lPreisfindung() As ZusatzkostenPreisfindung
        Property lZuordnungsart() As ZusatzkostenZuordnungsarten
        Property lUmlageverfahren() As ZusatzkostenUmlageverfahren
        Property nPrioritaet() As Short
        Property cMindestgewichtVE() As Decimal
        Property lZusatzkostenBereichID() As Integer
        Property sSachkonto() As String
        Property sGegenkonto() As String
        Property sArtikelnummer() As String
        ReadOnly Property nMandantId() As Short
        Property sRechnungskostenart() As String
    End Interface
    Public Interface abaZkArtItem
        Inherits _abaZkArtItem
    End Interface

    ''' <summary>
    ''' Besides Delete, Load and Save by cost type, it can find a cost type from an article number.
    ''' </summary>
    Public Interface _abaZkArtItemDP
        Sub DeleteKostenartItem(man As OLSysIInterop90.Mandant, kostenart As String)
        Function LoadKostenartItem(man As OLSysIInterop90.Mandant, kostenart As String) As abaZkArtItem
        Sub SaveKostenartItem(man As OLSysIInterop90.Mandant, kostenartItem As abaZkArtItem)
        Function GetKostenartByArtikelnummer(man As OLSysIInterop90.Mandant, artikelnummer As String) As abaZkArtItem
    End Interface
    Public Interface abaZkArtItemDP
        Inherits _abaZkArtItemDP
    End Interface

    ''' <summary>
    ''' Links a Bereich, through lZusatzkostenBereichID, to a Belegkennzeichen; the two item
    ''' interfaces after this do the same for a Lieferbedingung and a Versandart.
    ''' </summary>
    Public Interface _abaZkBerBelegartItem
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property lZusatzkostenBereichID() As Integer
        Property sBelegkennzeichen() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkBerBelegartItem
        Inherits _abaZkBerBelegartItem
    End Interface

    Public Interface _abaZkBerBelegartItDP
        Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkBerBelegartItem
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkBerBelegartItem)
    End Interface
    Public Interface abaZkBerBelegartItDP
        Inherits _abaZkBerBelegartItDP
    End Interface

    Public Interface _abaZkBerLiefBedItem
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property lZusatzkostenBereichID() As Integer
        Property sLieferbedingung() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkBerLiefBedItem
        Inherits _abaZkBerLiefBedItem
    End Interface

    Public Interface _abaZkBerLiefBedItDP
        Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer)
        Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkBerLiefBedItem
        Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkBerLiefBedItem)
    End Interface
    Public Interface abaZkBerLiefBedItDP
        Inherits _abaZkBerLiefBedItDP
    End Interface

    Public Interface _abaZkBerVersArtItem
        Property bDirty() As Boolean
        Sub Dispose()
        Sub Initialize(nMandantId As Short)
        ReadOnly Property lID() As Integer
        Sub SetId(newId As Integer)
        Property lZusatzkostenBereichID() As Integer
        Property sVersandart() As String
        ReadOnly Property nMandantId() As Short
    End Interface
    Public Interface abaZkBerVersArtItem
        Inherits _abaZkBerVersArtItem
    End Interface

    ''' <summary>
    ''' Cost calculator: ChangeZusatzkosten takes the cost and the kind of change; cUmlageBasis and
    ''' sUmlageBasisME parallel cGesamtUmlageBasis and sGesamtUmlageBasisME on _ZusatzkostenItem.
    ''' </summary>
    Public Interface _ZkCalculator
        Sub ChangeZusatzkosten(oZkItem As ZusatzkostenItem, lAenderung As ZusatzkostenAenderung)
        ReadOnly Property sUmlageBasisME() As String
        ReadOnly Property cUmlageBasis() As Decimal
    End Interface
    Public Interface ZkCalculator
        Inherits _ZkCalculator
    End Interface

    ''' <summary>
    ''' Line info filled by Initialize from a document line; lPosHandle and lPosHandleNew are both
    ''' writable, so an old and a new handle can be held side by side.
    ''' </summary>
    Public Interface _ZkPosInfo
        Property sPosKey() As String
        Property lPosHandle() As Integer
        Property lPosHandleNew() As Integer
        Property sPosition() As String
        Property sArtikelnummer() As String
        Property sBezeichnung1() As String
        Sub Initialize(oPos As OLAbfIBeleg90.AbfBelegPosition)
    End Interface
    Public Interface ZkPosInfo
        Inherits _ZkPosInfo
    End Interface

End Namespace
