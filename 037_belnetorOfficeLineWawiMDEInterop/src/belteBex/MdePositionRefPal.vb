' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePositionRefPal.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePositionRefPal
    End Interface

    Public Interface __MdePositionRefPal
    End Interface

    Public Interface MdePositionRefPal
        Inherits _MdePositionRefPal
        Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionRefPal
        ReadOnly Property oParent() As belteBex.MdePositionReferenz
        ''' <summary>
        ''' The key properties match bLoad's first seven arguments in order, with lMdeBelPosPalID in
        ''' the place the charge entry uses for its own id.
        ''' </summary>
        ReadOnly Property sMachineID() As String
        ReadOnly Property lSessionID() As Integer
        ReadOnly Property sMdeBelID() As String
        ReadOnly Property lMdeBelPosId() As Integer
        ReadOnly Property lMdeBelPosPalID() As Integer
        ReadOnly Property lReferenzBelPosId() As Integer
        ReadOnly Property lReferenzBelPosStId() As Integer
        ReadOnly Property glAenderungsNr() As Integer
        ''' <summary>
        ''' sVersandeinheit and nBelegjahr have the types of the two arguments of
        ''' MdePositionReferenz.addMdePositionPalette. sGescanntMitVersandeinheit and
        ''' nGescanntMitBelegJahr form a second, separately settable pair of the same types.
        ''' </summary>
        Property sVersandeinheit() As String
        Property nBelegjahr() As Short
        Property lStID() As Integer
        Property lReferenzStID() As Integer
        ''' <summary>
        ''' cMenge and cMengeBasis are both settable Decimals, and nothing in this interface derives
        ''' one from the other.
        ''' </summary>
        Property cMenge() As Decimal
        Property cMengeBasis() As Decimal
        Property sGescanntMitVersandeinheit() As String
        Property nGescanntMitBelegJahr() As Short
        Property sRowGuid() As String
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property istFehler() As Boolean
        ReadOnly Property istWarnung() As Boolean
        ReadOnly Property sWarnungen(Optional ByVal del As String = vbNewLine) As String
        ReadOnly Property sFehler(Optional ByVal del As String = vbNewLine) As String
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean
        Function bLoad(ByVal machId As String,                            ByVal sessionID As Integer,                            ByVal belegID As String,                            ByVal belPosID As Integer,                            ByVal mdeBelPosPalID As Integer,                            ByVal referenzBelPosId As Integer,                            ByVal referenzBelPosStId As Integer,                            ByVal lSaveMode As belteBex.MDE_SAVE_MODE,                            ByVal aenderungsNummer As Integer) As Boolean
        Sub Clear()
        Sub ClearFehler()
        Function bDelete() As Boolean
        Sub CopyValues(ByVal source As belteBex.MdePositionRefPal, ByVal onlyInfos As Boolean)
        Function bEqual(ByVal posRefCh As belteBex.MdePositionRefPal) As Boolean
        ''' <summary>
        ''' This is a Sub, so unlike bSave, bLoad and bDelete it returns no Boolean for the caller
        ''' to check.
        ''' </summary>
        Sub RueckmeldungGescannt(ByVal gescanntDatum As Date, ByVal transportEinheit As String, ByVal lagerplatzIDNew As Integer)
        ''' <summary>
        ''' oParent is read-only, so SetParent is the only member through which the parent can be
        ''' set.
        ''' </summary>
        Sub SetParent(ByVal parent As belteBex.MdePositionReferenz)
        Sub Dispose()
        ''' <summary>
        ''' UserDefinedProperty is a read-write property indexed by name that returns Object, so
        ''' values need a cast. UserProperties exposes the whole collection and is itself
        ''' assignable. No other child type here declares either.
        ''' </summary>
        Property UserDefinedProperty(ByVal sName As String) As Object
        Property UserProperties() As OLSysIInterop90.UserPropertyCollection
    End Interface

End Namespace
