' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdeBelegPosition.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdeBelegPosition
    End Interface

    Public Interface __MdeBelegPosition
    End Interface

    ''' <summary>
    ''' Only the underscore interface is inherited, and no event interface, so positions raise no
    ''' events.
    ''' </summary>
    Public Interface MdeBelegPosition
        Inherits _MdeBelegPosition
        ''' <summary>
        ''' These identifying values are read-only; Load takes parameters of the same types (String,
        ''' Integer, String, Integer) in the same order.
        ''' </summary>
        ReadOnly Property sMachineID() As String
        ReadOnly Property lSessionID() As Integer
        ReadOnly Property sMdeBelID() As String
        ReadOnly Property lMdeBelPosId() As Integer
        ReadOnly Property sArtikelnummer() As String
        ''' <summary>
        ''' oParent is settable directly and also through SetParent, so both paths exist for
        ''' attaching a position to an MdeBeleg.
        ''' </summary>
        Property oParent() As belteBex.MdeBeleg
        ''' <summary>
        ''' glAenderungsNr is a read-only Integer; Save and Load each take an Integer
        ''' aenderungsNummer of the same type.
        ''' </summary>
        ReadOnly Property glAenderungsNr() As Integer
        Property lPosIndex() As Integer
        Property lAuspraegungID() As Integer
        Property lPosType() As belteBex.aoMdePositionsTypen
        Property sEANNummer() As String
        Property sBezeichnung1() As String
        Property sBezeichnung2() As String
        ''' <summary>
        ''' The quantity and price fields are Decimal, so values like 0.1 are held exactly in base
        ''' 10 without binary rounding.
        ''' </summary>
        Property cMenge() As Decimal
        Property cMengeBasis() As Decimal
        Property cMengeVerarbeitet() As Decimal
        Property sMengeneinheit() As String
        Property nMengeArt() As Short
        Property lLagerplatzID() As Integer
        Property cEinzelpreis() As Decimal
        Property cRabatt() As Decimal
        Property cRabattbetrag() As Decimal
        ''' <summary>
        ''' nNachweispflicht and nChargenpflicht are Shorts, not Booleans, so they can carry more
        ''' than two values.
        ''' </summary>
        Property nNachweispflicht() As Short
        Property nChargenpflicht() As Short
        ReadOnly Property oMdePosReferenzen() As belteBex.MdePosReferenzen
        Property lSollbelegBelPosId() As Integer
        Property cGesamtpreis() As Decimal
        Property lHerkunftsLPKennung() As Integer
        Property lFarbeID() As Integer
        Property cMengeFaktor() As Decimal
        Property lMdeBelPosStID() As Integer
        Property lStuecklistenTyp() As belteBex.MdeStuecklistenTypen
        ReadOnly Property oMdePosStuecklisten() As belteBex.MdePositionStuecklisten
        Property sMemo() As String
        Property nStatus() As Short
        Property sRowGuid() As String
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Property UserProperties As OLSysIInterop90.UserPropertyCollection
        ''' <summary>
        ''' A parameterized property returning Object, read as pos.UserDefinedProperty("name");
        ''' under Option Strict On the result needs an explicit conversion.
        ''' </summary>
        Property UserDefinedProperty(name As String) As Object
        ReadOnly Property isFehler As Boolean
        ReadOnly Property isWarnung As Boolean
        ''' <summary>
        ''' The Optional del argument defaults to vbCrLf, that is Chr(13) &amp; Chr(10), when
        ''' omitted; sFehler below has the same default.
        ''' </summary>
        ReadOnly Property sWarnungen(Optional del As String = vbCrLf) As String
        ReadOnly Property sFehler(Optional del As String = vbCrLf) As String
        Sub ClearFehler(unterobjekte As Boolean)
        Function addMdePositionReferenz() As belteBex.MdePositionReferenz
        Function addMdePositionStuecklistenItem(oMdePosSt As belteBex.MdeBelegPosition) As Boolean
        Function InitArtikel(artikel As String, auspraegungID As Integer, istArtikelnummer As Boolean) As Boolean
        Function Save(lSaveMode As MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
        Function SaveFehler(overwrite As Boolean) As Boolean
        ''' <summary>
        ''' The extra whitespace inside the parameter list does not affect the signature; lSaveMode
        ''' and aenderungsNummer match Save's parameter types.
        ''' </summary>
        Function Load(machId As String, sessionID As Integer, belegID As String, belPosID As Integer,                 lSaveMode As MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
        Sub Clear()
        Function Initialize(man As OLSysIInterop90.Mandant) As Boolean
        Function Delete(useOwnTrans As Boolean) As Boolean
        ''' <summary>
        ''' Both Boolean flags are required arguments; the interface gives them no defaults.
        ''' </summary>
        Sub CopyValues(source As belteBex.MdeBelegPosition, deepCopy As Boolean, onlyInfos As Boolean)
        Function Equal(pos As belteBex.MdeBelegPosition) As Boolean
        Sub SetParent(parent As belteBex.MdeBeleg)
        ''' <summary>
        ''' A plain Sub; the interface does not inherit IDisposable, so Using cannot wrap a
        ''' position.
        ''' </summary>
        Sub Dispose()
        ''' <summary>
        ''' Takes an OLSysIInterop90.AbfMengenEnum rather than a belteBex enum.
        ''' </summary>
        Function GetMenge(lMengeArt As OLSysIInterop90.AbfMengenEnum) As Decimal
        ReadOnly Property Eigenschaften As belteBex.MdeObjektEigenschaften
    End Interface

End Namespace
