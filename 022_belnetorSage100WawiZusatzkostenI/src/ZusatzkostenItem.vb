' Exposes one Zusatzkosten entry to COM by wrapping an NSEntit.ZusatzkostenItem and forwarding
' each member to it. Some properties live on the item itself, such as amount, percentage,
' creditor, account id and the manual flags. Others are read and written through the item's
' ZusatzkostenArt object, such as designation, accounts, priority and the allocation settings.
' Related objects (parent collection, split, calculator and references) come back as freshly built
' wrappers on each read, which is why bReferenceEquals compares the wrapped entities rather than
' the wrappers. Every string setter passes its value to HandleString before storing it.
Imports System
Imports CoreITools = Sagede.Core.Tools
Imports NSEntit = belnetor.Sage100.Wawi.Zusatzkosten.Entities
Imports System.Runtime.InteropServices
Imports ZkInt90 = zalreTec
Imports NSBelgEI = Sagede.OfficeLine.Wawi.BelegEngine.Interop90


''' <summary>
''' Registered under a fixed Guid and ProgId; with ClassInterfaceType.None, the default interface
''' COM sees is _ZusatzkostenItem.
''' </summary>
<ClassInterface(ClassInterfaceType.None), Guid("552db459-1dd7-4b21-a68f-2afdf55deac5"), ProgId("zalreTec.ZusatzkostenItem"), ComDefaultInterface(GetType(zalreTec._ZusatzkostenItem))> _
Public Class ZusatzkostenItem
    Implements zalreTec.ZusatzkostenItem


#Region "Fields"

    ''' <summary>
    ''' All state lives in this entity and the wrapper adds none, so several wrappers around one
    ''' entity always agree.
    ''' </summary>
    Private _realObject As NSEntit.ZusatzkostenItem

#End Region


#Region "Constructor"

    ''' <summary>
    ''' Used for COM creation; gives the wrapper its own new entity.
    ''' </summary>
    Public Sub New()
        _realObject = New NSEntit.ZusatzkostenItem()
    End Sub

    ''' <summary>
    ''' Keeps the given reference, so edits made through this wrapper are visible to every other
    ''' holder of the entity.
    ''' </summary>
    Public Sub New(ByVal realObject As NSEntit.ZusatzkostenItem)
        _realObject = realObject
    End Sub

#End Region

#Region "Public properties"

    ''' <summary>
    ''' Other wrappers, for example the data provider and the collection, unwrap items through this
    ''' method.
    ''' </summary>
    Public Function GetRealObject() As NSEntit.ZusatzkostenItem
        Return _realObject
    End Function

#End Region


#Region "zalreTec.ZusatzkostenItem Member"

    Public Function bEquals(ByVal oZkItem As zalreTec.ZusatzkostenItem) As Boolean Implements zalreTec.ZusatzkostenItem.bEquals
        ' Delegates to the entity's three-argument Equals with the fixed flags False and True. The
        ' argument must be this assembly's ZusatzkostenItem, and Nothing fails at GetRealObject
        ' with a NullReferenceException.
        Return Me._realObject.Equals(DirectCast(oZkItem, ZusatzkostenItem).GetRealObject(), False, True)
    End Function

    Public Function bReferenceEquals(ByVal oZkItem As zalreTec.ZusatzkostenItem) As Boolean Implements zalreTec.ZusatzkostenItem.bReferenceEquals
        ' Identity test on the entities behind the wrappers: two different wrappers around the
        ' same entity give True, which a comparison of the COM objects themselves would not.
        Return Object.ReferenceEquals(Me._realObject, DirectCast(oZkItem, ZusatzkostenItem).GetRealObject())
    End Function

    ''' <summary>
    ''' Returns the entity's Boolean result; because sKostenart has no setter, this Mandant-aware
    ''' call is the route COM clients have for changing the Kostenart.
    ''' </summary>
    Public Function bSetKostenart(ByVal oMan As OLSysIInterop90.Mandant, ByVal sKostenart As String) As Boolean Implements zalreTec.ZusatzkostenItem.bSetKostenart
        CoreITools.COMInteropHelper.HandleString(sKostenart)
        Return Me._realObject.SetKostenart(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sKostenart)
    End Function

    Public Function sToString() As String Implements zalreTec.ZusatzkostenItem.sToString
        Return Me._realObject.ToString()
    End Function

    Public Sub Dispose() Implements zalreTec.ZusatzkostenItem.Dispose
        Me._realObject.Dispose()
    End Sub

    Public Property sUuid As String Implements zalreTec.ZusatzkostenItem.sUuid
        Get
            ' The getter goes through ConversionHelper.ToString instead of returning Uuid as it
            ' is, while the setter stores the handled string directly.
            Return CoreITools.ConversionHelper.ToString(Me._realObject.Uuid)
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.Uuid = Value
        End Set
    End Property

    ''' <summary>
    ''' lID is read-only, and no member of this wrapper changes it.
    ''' </summary>
    Public ReadOnly Property lID As Integer Implements zalreTec.ZusatzkostenItem.lID
        Get
            Return Me._realObject.Id
        End Get
    End Property

    Public ReadOnly Property oParentZusatzkostenCol As zalreTec.ZusatzkostenCol Implements zalreTec.ZusatzkostenItem.oParentZusatzkostenCol
        Get
            ' Each read builds a new ZusatzkostenCollection around the parent entity collection.
            ' If the entity has no parent, the returned wrapper holds Nothing, and its members
            ' that touch the entity collection, such as Count, fail.
            Return New ZusatzkostenCollection(Me._realObject.ParentCollection)
        End Get
    End Property

    Public ReadOnly Property oZusatzkostenSplit As zalreTec.ZusatzkostenSplit Implements zalreTec.ZusatzkostenItem.oZusatzkostenSplit
        Get
            ' Like the parent collection, the split is wrapped anew on every read, so keep the
            ' returned wrapper instead of re-reading the property in a loop.
            Return New ZusatzkostenSplit(Me._realObject.ZusatzkostenSplit)
        End Get
    End Property

    Public ReadOnly Property oKostenCalculator As zalreTec.ZkCalculator Implements zalreTec.ZusatzkostenItem.oKostenCalculator
        Get
            ' The entity's KostenCalculator is exposed under the COM type ZkCalculator through a
            ' new ZusatzkostenCalculator wrapper.
            Return New ZusatzkostenCalculator(Me._realObject.KostenCalculator)
        End Get
    End Property

    Public ReadOnly Property sCollectionKey As String Implements zalreTec.ZusatzkostenItem.sCollectionKey
        Get
            Return Me._realObject.CollectionKey
        End Get
    End Property

    Public ReadOnly Property sKostenart As String Implements zalreTec.ZusatzkostenItem.sKostenart
        Get
            Return Me._realObject.Kostenart
        End Get
    End Property

    ''' <summary>
    ''' sKreditor is stored on the item itself, unlike the designation and accounts below, which
    ''' belong to ZusatzkostenArt.
    ''' </summary>
    Public Property sKreditor As String Implements zalreTec.ZusatzkostenItem.sKreditor
        Get
            Return Me._realObject.Kreditor
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.Kreditor = Value
        End Set
    End Property

    Public Property sBezeichnung As String Implements zalreTec.ZusatzkostenItem.sBezeichnung
        Get
            ' Reads and writes the designation of the item's ZusatzkostenArt, not of the item. If
            ' ZusatzkostenArt is Nothing, both getter and setter raise a NullReferenceException,
            ' and the same holds for every property that goes through ZusatzkostenArt.
            Return Me._realObject.ZusatzkostenArt.Bezeichnung
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.ZusatzkostenArt.Bezeichnung = Value
        End Set
    End Property

    ''' <summary>
    ''' Sachkonto and Gegenkonto are kept on ZusatzkostenArt as well.
    ''' </summary>
    Public Property sSachkonto As String Implements zalreTec.ZusatzkostenItem.sSachkonto
        Get
            Return Me._realObject.ZusatzkostenArt.Sachkonto
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.ZusatzkostenArt.Sachkonto = Value
        End Set
    End Property

    Public Property sGegenkonto As String Implements zalreTec.ZusatzkostenItem.sGegenkonto
        Get
            Return Me._realObject.ZusatzkostenArt.Gegenkonto
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.ZusatzkostenArt.Gegenkonto = Value
        End Set
    End Property

    ''' <summary>
    ''' Amount and percentage reach the entity unchanged; the wrapper does no validation or
    ''' rounding.
    ''' </summary>
    Public Property cBetrag As Decimal Implements zalreTec.ZusatzkostenItem.cBetrag
        Get
            Return Me._realObject.Betrag
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.Betrag = Value
        End Set
    End Property

    Public Property cProzentsatz As Decimal Implements zalreTec.ZusatzkostenItem.cProzentsatz
        Get
            Return Me._realObject.Prozentsatz
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.Prozentsatz = Value
        End Set
    End Property

    ''' <summary>
    ''' lPreisquotient is read-only while nPreiseinheit below is writable, so the wrapper offers no
    ''' way to set the quotient.
    ''' </summary>
    Public ReadOnly Property lPreisquotient As Integer Implements zalreTec.ZusatzkostenItem.lPreisquotient
        Get
            Return Me._realObject.Preisquotient
        End Get
    End Property

    Public Property nPreiseinheit As Short Implements zalreTec.ZusatzkostenItem.nPreiseinheit
        Get
            Return Me._realObject.Preiseinheit
        End Get
        Set(ByVal Value As Short)
            Me._realObject.Preiseinheit = Value
        End Set
    End Property

    ''' <summary>
    ''' cGesamtUmlageBasis and sGesamtUmlageBasisME map to the entity's UmlageBasis and
    ''' UmlageBasisME and cannot be set from COM.
    ''' </summary>
    Public ReadOnly Property cGesamtUmlageBasis As Decimal Implements zalreTec.ZusatzkostenItem.cGesamtUmlageBasis
        Get
            Return Me._realObject.UmlageBasis
        End Get
    End Property

    Public ReadOnly Property sGesamtUmlageBasisME As String Implements zalreTec.ZusatzkostenItem.sGesamtUmlageBasisME
        Get
            Return Me._realObject.UmlageBasisME
        End Get
    End Property

    ''' <summary>
    ''' cGesamtBetragEW maps to GesamtBetragEw and, unlike the allocation basis, can be written.
    ''' </summary>
    Public Property cGesamtBetragEW As Decimal Implements zalreTec.ZusatzkostenItem.cGesamtBetragEW
        Get
            Return Me._realObject.GesamtBetragEw
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.GesamtBetragEw = Value
        End Set
    End Property

    ''' <summary>
    ''' Umlageverfahren, Preisfindung and Zuordnungsart are read-only here; they come from
    ''' ZusatzkostenArt and are exposed as zalreTec enumerations.
    ''' </summary>
    Public ReadOnly Property lUmlageverfahren As ZkInt90.ZusatzkostenUmlageverfahren Implements zalreTec.ZusatzkostenItem.lUmlageverfahren
        Get
            Return Me._realObject.ZusatzkostenArt.Umlageverfahren
        End Get
    End Property

    Public ReadOnly Property lPreisfindung As ZkInt90.ZusatzkostenPreisfindung Implements zalreTec.ZusatzkostenItem.lPreisfindung
        Get
            Return Me._realObject.ZusatzkostenArt.Preisfindung
        End Get
    End Property

    Public ReadOnly Property lZuordnungsart As ZkInt90.ZusatzkostenZuordnungsarten Implements zalreTec.ZusatzkostenItem.lZuordnungsart
        Get
            Return Me._realObject.ZusatzkostenArt.Zuordnungsart
        End Get
    End Property

    ''' <summary>
    ''' Priority and minimum weight are writable and stored on ZusatzkostenArt.
    ''' </summary>
    Public Property nPrioritaet As Short Implements zalreTec.ZusatzkostenItem.nPrioritaet
        Get
            Return Me._realObject.ZusatzkostenArt.Prioritaet
        End Get
        Set(ByVal Value As Short)
            Me._realObject.ZusatzkostenArt.Prioritaet = Value
        End Set
    End Property

    Public Property cMindestgewichtVE As Decimal Implements zalreTec.ZusatzkostenItem.cMindestgewichtVE
        Get
            Return Me._realObject.ZusatzkostenArt.MindestgewichtVE
        End Get
        Set(ByVal Value As Decimal)
            Me._realObject.ZusatzkostenArt.MindestgewichtVE = Value
        End Set
    End Property

    ''' <summary>
    ''' The three manual flags are stored on the item, not on ZusatzkostenArt, and pass through
    ''' without checks.
    ''' </summary>
    Public Property bIstEinzelpreisManuell As Boolean Implements zalreTec.ZusatzkostenItem.bIstEinzelpreisManuell
        Get
            Return Me._realObject.IstEinzelpreisManuell
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.IstEinzelpreisManuell = Value
        End Set
    End Property

    Public Property bIstGesamtBetragManuell As Boolean Implements zalreTec.ZusatzkostenItem.bIstGesamtBetragManuell
        Get
            Return Me._realObject.IstGesamtBetragManuell

        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.IstGesamtBetragManuell = Value
        End Set
    End Property

    Public Property bIstManuell As Boolean Implements zalreTec.ZusatzkostenItem.bIstManuell
        Get
            Return Me._realObject.IstManuell

        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.IstManuell = Value
        End Set
    End Property

    ''' <summary>
    ''' MitRueckstellung and the Bereich id are written to ZusatzkostenArt, whereas
    ''' lZusatzkostenKontoID belongs to the item itself.
    ''' </summary>
    Public Property bMitRueckstellung As Boolean Implements zalreTec.ZusatzkostenItem.bMitRueckstellung
        Get
            Return Me._realObject.ZusatzkostenArt.MitRueckstellung
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.ZusatzkostenArt.MitRueckstellung = Value
        End Set
    End Property

    Public Property lZusatzkostenBereichID As Integer Implements zalreTec.ZusatzkostenItem.lZusatzkostenBereichID
        Get
            Return Me._realObject.ZusatzkostenArt.ZusatzkostenBereichId
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.ZusatzkostenArt.ZusatzkostenBereichId = Value
        End Set
    End Property

    Public Property lZusatzkostenKontoID As Integer Implements zalreTec.ZusatzkostenItem.lZusatzkostenKontoID
        Get
            Return Me._realObject.ZusatzkostenKontoId
        End Get
        Set(ByVal Value As Integer)
            Me._realObject.ZusatzkostenKontoId = Value
        End Set
    End Property

    ''' <summary>
    ''' bDirty is settable from COM, so a client can set or clear the change flag itself.
    ''' </summary>
    Public Property bDirty As Boolean Implements zalreTec.ZusatzkostenItem.bDirty
        Get
            Return Me._realObject.Dirty
        End Get
        Set(ByVal Value As Boolean)
            Me._realObject.Dirty = Value
        End Set
    End Property

    ''' <summary>
    ''' bMitRahmenvertrag is read-only and comes from the item, not from ZusatzkostenArt.
    ''' </summary>
    Public ReadOnly Property bMitRahmenvertrag() As Boolean Implements zalreTec.ZusatzkostenItem.bMitRahmenvertrag
        Get
            Return Me._realObject.MitRahmenvertrag
        End Get
    End Property

    Public Property oZkReferenzQuelle() As zalreTec.abaZkReferenz Implements zalreTec.ZusatzkostenItem.oZkReferenzQuelle
        Get
            Dim ZkReferenzQuelle As NSEntit.ZusatzkostenReferenz = Me._realObject.ZusatzkostenReferenzQuelle
            ' A missing source reference reads as Nothing; otherwise a new ZusatzkostenReferenz
            ' wrapper is built on each read.
            If (ZkReferenzQuelle Is Nothing) Then
                Return Nothing
            Else
                Return New ZusatzkostenReferenz(ZkReferenzQuelle)
            End If
        End Get
        Set(ByVal Value As zalreTec.abaZkReferenz)
            ' Assigning Nothing clears the source reference. Any other value must be this
            ' assembly's ZusatzkostenReferenz, or DirectCast throws.
            If (Value Is Nothing) Then
                Me._realObject.ZusatzkostenReferenzQuelle = Nothing
            Else
                Me._realObject.ZusatzkostenReferenzQuelle = DirectCast(Value, ZusatzkostenReferenz).GetRealObject()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same Nothing handling and cast rule as oZkReferenzQuelle, applied to the target reference.
    ''' </summary>
    Public Property oZkReferenzZiel() As zalreTec.abaZkReferenz Implements zalreTec.ZusatzkostenItem.oZkReferenzZiel
        Get
            Dim ZkReferenzZiel As NSEntit.ZusatzkostenReferenz = Me._realObject.ZusatzkostenReferenzZiel
            If (ZkReferenzZiel Is Nothing) Then
                Return Nothing
            Else
                Return New ZusatzkostenReferenz(ZkReferenzZiel)
            End If
        End Get
        Set(ByVal Value As zalreTec.abaZkReferenz)
            If (Value Is Nothing) Then
                Me._realObject.ZusatzkostenReferenzZiel = Nothing
            Else
                Me._realObject.ZusatzkostenReferenzZiel = DirectCast(Value, ZusatzkostenReferenz).GetRealObject()
            End If
        End Set
    End Property

    ''' <summary>
    ''' COM has no method overloading, so the one entity method name that takes either a document or
    ''' a position is exposed as SetZkReferenzQuelle and SetZkReferenzQuelle2.
    ''' </summary>
    Public Sub SetZkReferenzQuelle(ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements zalreTec.ZusatzkostenItem.SetZkReferenzQuelle
        Me._realObject.SetZkReferenzQuelle(DirectCast(oBeleg, NSBelgEI.AbfBeleg).GetRealObject)
    End Sub

    Public Sub SetZkReferenzQuelle2(ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.ZusatzkostenItem.SetZkReferenzQuelle2
        Me._realObject.SetZkReferenzQuelle(DirectCast(oPos, NSBelgEI.AbfBelegPosition).GetRealObject)
    End Sub

    ''' <summary>
    ''' SetZkReferenzZiel and SetZkReferenzZiel2 follow the same pattern for the target reference,
    ''' one at document level and one at position level.
    ''' </summary>
    Public Sub SetZkReferenzZiel(ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements zalreTec.ZusatzkostenItem.SetZkReferenzZiel
        Me._realObject.SetZkReferenzZiel(DirectCast(oBeleg, NSBelgEI.AbfBeleg).GetRealObject)
    End Sub

    Public Sub SetZkReferenzZiel2(ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.ZusatzkostenItem.SetZkReferenzZiel2
        Me._realObject.SetZkReferenzZiel(DirectCast(oPos, NSBelgEI.AbfBelegPosition).GetRealObject)
    End Sub

    ''' <summary>
    ''' The Rechnungskostenart string is kept on ZusatzkostenArt.
    ''' </summary>
    Public Property sRechnungskostenart As String Implements zalreTec.ZusatzkostenItem.sRechnungskostenart
        Get
            Return Me._realObject.ZusatzkostenArt.Rechnungskostenart
        End Get
        Set(ByVal Value As String)
            CoreITools.COMInteropHelper.HandleString(Value)
            Me._realObject.ZusatzkostenArt.Rechnungskostenart = Value
        End Set
    End Property

#End Region

End Class
