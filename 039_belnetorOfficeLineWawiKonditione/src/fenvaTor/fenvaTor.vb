' Own COM type library fenvaTor (conditions and price origin) as plain .NET interfaces and enums.
Namespace Global.fenvaTor

    ''' <summary>
    ''' Each entry point takes the Mandant together with a document or a document line. bInit and
    ''' gbValidateGrouping default bSilence to False, and gbPrepareBeleg defaults bCreateGroup to
    ''' True.
    ''' </summary>
    Public Interface _KonditionenManager
        Function bInit(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, Optional bSilence As Boolean = False) As Boolean
        ''' <summary>
        ''' Recalc takes a clsKonditionen together with a line, the same type goGetKonditionen
        ''' returns for a line.
        ''' </summary>
        Sub Recalc(oMan As OLSysIInterop90.Mandant, oKonditionen As clsKonditionen, oPos As OLAbfIBeleg90.AbfBelegPosition)
        Function gbValidateGrouping(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, Optional bSilence As Boolean = False) As Boolean
        Function gbPrepareBeleg(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg, Optional bCreateGroup As Boolean = True) As Boolean
        Function goGetKonditionen(Man As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) As clsKonditionen
        ''' <summary>
        ''' ShowLicense takes the ErrorCollection to use. gbBelegPositionHatBedarfsdeckerEinkauf
        ''' answers a Boolean for one line, while ForceCalculateStaffelKonditionen takes a whole
        ''' document.
        ''' </summary>
        Sub ShowLicense(Man As OLSysIInterop90.Mandant, errors As OLSysIInterop90.ErrorCollection)
        Function gbBelegPositionHatBedarfsdeckerEinkauf(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) As Boolean
        Sub ForceCalculateStaffelKonditionen(oMan As OLSysIInterop90.Mandant, oBeleg As OLAbfIBeleg90.AbfBeleg)
    End Interface

    ''' <summary>Where a price origin row's value comes from (values of the conditions package).</summary>
    Public Enum PREISHERKUNFT
        ''' <summary>
        ''' The four members take their numbers from PreisherkunftArt, so a value passed over COM
        ''' equals the matching value of the .NET enum.
        ''' </summary>
        phKeine = belnetor.Sage100.Wawi.Konditionen.Preisherkunft.PreisherkunftArt.Keine
        phBeleg = belnetor.Sage100.Wawi.Konditionen.Preisherkunft.PreisherkunftArt.Beleg
        phKondition = belnetor.Sage100.Wawi.Konditionen.Preisherkunft.PreisherkunftArt.Kondition
        phManuell = belnetor.Sage100.Wawi.Konditionen.Preisherkunft.PreisherkunftArt.Manuell
    End Enum

    ''' <summary>
    ''' Declares getters only, and the Kondition class implements it.
    ''' </summary>
    Public Interface clsKondition
        ReadOnly Property nEbene As Short
        ReadOnly Property sBezeichnung As String
        ReadOnly Property cProzentsatz As Decimal
        ReadOnly Property cBetrag As Decimal
    End Interface

    ''' <summary>
    ''' Offers Count, index access and cErgebnis, and the Konditionen class implements it.
    ''' </summary>
    Public Interface clsKonditionen
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count As Integer
        ReadOnly Property Item(index As Integer) As clsKondition
        ReadOnly Property cErgebnis As Decimal
    End Interface

    ''' <summary>
    ''' Implemented by PreisherkunftCollection, and its items come back typed as PreisherkunftItem.
    ''' </summary>
    Public Interface PreisherkunftCol
        Inherits System.Collections.IEnumerable
        ReadOnly Property Count As Integer
        ReadOnly Property Item(index As Integer) As PreisherkunftItem
    End Interface

    ''' <summary>
    ''' Each Init method takes lPosType first. InitBelegRabatt adds a document discount index,
    ''' InitBelegStaffelrabatt an AbfBelegStaffelrabatt, InitGuppenKopf a description and
    ''' InitPosKondition a clsKondition.
    ''' </summary>
    Public Interface _PreisherkunftItem
        ''' <summary>
        ''' cAbzug is read-only, while the amount, the percentage, their manual counterparts and
        ''' cGesamt can all be set.
        ''' </summary>
        ReadOnly Property cAbzug As Decimal
        Property cBetrag As Decimal
        Property cBetragManuell As Decimal
        Property cGesamt As Decimal
        Property cProzentsatz As Decimal
        Property cProzentsatzManuell As Decimal
        ''' <summary>
        ''' Create takes the Mandant, the document line and the PreisherkunftCol that the row
        ''' belongs to.
        ''' </summary>
        Sub Create(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition, oItemCollection As PreisherkunftCol)
        Sub InitBelegRabatt(lPosType As Integer, nBelegRabattIndex As Short)
        Sub InitBelegStaffelrabatt(lPosType As Integer, oBelegStaffelrabatt As OLAbfIBeleg90.AbfBelegStaffelrabatt)
        Sub InitGuppenKopf(lPosType As Integer, sBezeichnung As String)
        Sub InitPosEinkaufspreis(lPosType As Integer)
        Sub InitPosKondition(lPosType As Integer, oKondition As clsKondition)
        Sub InitPosPreis(lPosType As Integer)
        Sub InitPosBedarfsdeckerEinkauf(lPosType As Integer)
        Sub InitPosRabatt(lPosType As Integer)
        Sub InitPosRohertrag(lPosType As Integer)
        Sub InitPosErgebnis(lPosType As Integer)
        Sub InitBelegErgebnis(lPosType As Integer)
        Sub InitBelegErgebnis2(lPosType As Integer)
        Function lGetItemIndex() As Integer
        ''' <summary>
        ''' lPreisherkunft is read-only and typed as the PREISHERKUNFT enum, the same type that
        ''' oGetPreviousItemByType takes.
        ''' </summary>
        ReadOnly Property lPreisherkunft As PREISHERKUNFT
        Property nEbene As Short
        Function nLookupPrevEbene(bBeleg As Boolean) As Short
        ReadOnly Property oBeleg As OLAbfIBeleg90.AbfBeleg
        ReadOnly Property oBelegPosition As OLAbfIBeleg90.AbfBelegPosition
        ReadOnly Property oBelegStaffelrabatt As OLAbfIBeleg90.AbfBelegStaffelrabatt
        Function oGetPreviousItem() As PreisherkunftItem
        Function oGetPreviousItemByType(lPreisherkunft As PREISHERKUNFT) As PreisherkunftItem
        ReadOnly Property oKondition As clsKondition
        ReadOnly Property oKonditionen As clsKonditionen
        Property PosType As Integer
        Sub RecalcAbzug()
        ''' <summary>
        ''' lStartIndex is an Integer, the same type that lGetItemIndex returns.
        ''' </summary>
        Sub RecalcGesamtWert(lStartIndex As Integer)
        Sub SaveChanges()
        Property sBezeichnung As String
        ''' <summary>
        ''' sCollectionKey is read-only here, while PosType, nEbene, sBezeichnung and sME can be
        ''' set.
        ''' </summary>
        ReadOnly Property sCollectionKey As String
        Property sME As String
    End Interface
    ''' <summary>
    ''' Adds nothing to _PreisherkunftItem.
    ''' </summary>
    Public Interface PreisherkunftItem
        Inherits _PreisherkunftItem
    End Interface

End Namespace
