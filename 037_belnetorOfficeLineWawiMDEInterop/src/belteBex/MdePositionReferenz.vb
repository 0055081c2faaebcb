' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePositionReferenz.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePositionReferenz
    End Interface

    Public Interface __MdePositionReferenz
    End Interface

    Public Interface MdePositionReferenz
        Inherits _MdePositionReferenz
        Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionReferenz
        ''' <summary>
        ''' oParent is an MdeBelegPosition, one level above. Entries of type MdePositionRefCh,
        ''' MdePositionRefPal and MdePositionRefSn in turn report this reference as their oParent.
        ''' </summary>
        ReadOnly Property oParent() As belteBex.MdeBelegPosition
        ReadOnly Property sMachineID() As String
        ReadOnly Property lSessionID() As Integer
        ReadOnly Property sMdeBelID() As String
        ReadOnly Property lMdeBelPosId() As Integer
        ReadOnly Property glAenderungsNr() As Integer
        Property sReferenzTyp() As String
        Property sReferenznummer() As String
        Property lReferenzBelId() As Integer
        Property lReferenzBelPosId() As Integer
        Property lReferenzBelPosStId() As Integer
        ''' <summary>
        ''' cMenge, cMengeBasis, cMengeVerarbeitet and bIstVerarbeitet are each settable on their
        ''' own, and no member here ties them together.
        ''' </summary>
        Property cMenge() As Decimal
        Property cMengeBasis() As Decimal
        Property cMengeVerarbeitet() As Decimal
        Property lVorPosId() As Integer
        Property dtLiefertermin() As Date
        Property sKostenstelle() As String
        Property sKostentraeger() As String
        Property bIstVerarbeitet() As Boolean
        Property lBelIdKHK() As Integer
        Property sBelegnummerKHK() As String
        Property lBelPosIdKHK() As Integer
        Property nTyp() As Short
        Property sRowGuid() As String
        ''' <summary>
        ''' Read-only: the storage-library collections colChargen and colSeriennummern, and the
        ''' three own MdePosRef collections, cannot be replaced, only read and used through their
        ''' members or the add functions below.
        ''' </summary>
        ReadOnly Property colChargen() As OLAbfILager90.ChargenEintraege
        ReadOnly Property colSeriennummern() As OLAbfILager90.SeriennummernEintraege
        ReadOnly Property oMdePosRefSeriennummern() As belteBex.MdePosRefSNummern
        ReadOnly Property oMdePosRefChargen() As belteBex.MdePosRefChargen
        ReadOnly Property oMdePosRefPaletten() As belteBex.MdePosRefPaletten
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property istFehler() As Boolean
        ReadOnly Property istWarnung() As Boolean
        ReadOnly Property sWarnungen(Optional ByVal del As String = vbNewLine) As String
        ReadOnly Property sFehler(Optional ByVal del As String = vbNewLine) As String
        ''' <summary>
        ''' This ClearFehler takes a Boolean, whereas the child interfaces declare ClearFehler with
        ''' no argument.
        ''' </summary>
        Sub ClearFehler(ByVal unterobjekte As Boolean)
        ''' <summary>
        ''' Each add function takes the identifying value and returns the child typed by its own
        ''' interface. The palette variant needs both versandeinheit and belegjahr.
        ''' </summary>
        Function addMdePositionSeriennummer(ByVal serienNummer As String) As belteBex.MdePositionRefSn
        Function addMdePositionCharge(ByVal charge As String) As belteBex.MdePositionRefCh
        Function addMdePositionPalette(ByVal versandeinheit As String, ByVal belegjahr As Short) As belteBex.MdePositionRefPal
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean
        ''' <summary>
        ''' bDelete takes useOwnTrans here, while the child interfaces' bDelete takes no argument.
        ''' </summary>
        Function bDelete(ByVal useOwnTrans As Boolean) As Boolean
        ''' <summary>
        ''' bLoad has six identifying arguments and, unlike the child interfaces, no separate sub-id
        ''' of its own before lSaveMode.
        ''' </summary>
        Function bLoad(ByVal machId As String,                            ByVal sessionID As Integer,                            ByVal belegID As String,                            ByVal belPosID As Integer,                            ByVal referenzBelPosId As Integer,                            ByVal referenzBelPosStId As Integer,                            ByVal lSaveMode As belteBex.MDE_SAVE_MODE,                            ByVal aenderungsNummer As Integer) As Boolean
        Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean
        Sub Clear()
        ''' <summary>
        ''' The extra deepCopy flag exists only here. The children's CopyValues take just source and
        ''' onlyInfos.
        ''' </summary>
        Sub CopyValues(ByVal source As belteBex.MdePositionReferenz, ByVal deepCopy As Boolean, ByVal onlyInfos As Boolean)
        Function bEqual(ByVal posRef As belteBex.MdePositionReferenz) As Boolean
        Sub SetParent(ByVal parent As belteBex.MdeBelegPosition)
        Sub Dispose()
        ''' <summary>
        ''' Returns a clsAbfLagerPosition from the storage library rather than one of the own MDE
        ''' types.
        ''' </summary>
        Function goConvert2LagerPos() As OLAbfILager90.clsAbfLagerPosition
    End Interface

End Namespace
