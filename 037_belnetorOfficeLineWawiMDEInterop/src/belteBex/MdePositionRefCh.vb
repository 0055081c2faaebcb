' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePositionRefCh.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePositionRefCh
    End Interface

    Public Interface __MdePositionRefCh
    End Interface

    Public Interface MdePositionRefCh
        Inherits _MdePositionRefCh
        Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh
        ReadOnly Property oParent() As belteBex.MdePositionReferenz
        ''' <summary>
        ''' These read-only key properties have no setters. They mirror, in the same order, the
        ''' first seven arguments of bLoad, which is the only member here that takes them as input.
        ''' </summary>
        ReadOnly Property sMachineID() As String
        ReadOnly Property lSessionID() As Integer
        ReadOnly Property sMdeBelID() As String
        ReadOnly Property lMdeBelPosId() As Integer
        ReadOnly Property lMdeBelPosChID() As Integer
        ReadOnly Property lReferenzBelPosId() As Integer
        ReadOnly Property lReferenzBelPosStId() As Integer
        ''' <summary>
        ''' glAenderungsNr is read-only, while bSave and bLoad each take an aenderungsNummer
        ''' argument.
        ''' </summary>
        ReadOnly Property glAenderungsNr() As Integer
        Property sCharge() As String
        Property cMenge() As Decimal
        Property sRowGuid() As String
        ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        ReadOnly Property istFehler() As Boolean
        ReadOnly Property istWarnung() As Boolean
        ''' <summary>
        ''' The optional del argument of sWarnungen and sFehler defaults to vbNewLine, which is CR
        ''' followed by LF.
        ''' </summary>
        ReadOnly Property sWarnungen(Optional ByVal del As String = vbNewLine) As String
        ReadOnly Property sFehler(Optional ByVal del As String = vbNewLine) As String
        Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean
        Function bLoad(ByVal machId As String,                       ByVal sessionID As Integer,                       ByVal belegID As String,                       ByVal belPosID As Integer,                       ByVal mdeBelPosChID As Integer,                       ByVal referenzBelPosId As Integer,                       ByVal referenzBelPosStId As Integer,                       ByVal lSaveMode As belteBex.MDE_SAVE_MODE,                       ByVal aenderungsNummer As Integer) As Boolean
        Sub Clear()
        Sub ClearFehler()
        Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean
        Function bDelete() As Boolean
        Sub CopyValues(ByVal source As belteBex.MdePositionRefCh, ByVal onlyInfos As Boolean)
        ''' <summary>
        ''' bEqual compares against another MdePositionRefCh and reports only True or False.
        ''' </summary>
        Function bEqual(ByVal posRefCh As belteBex.MdePositionRefCh) As Boolean
        ''' <summary>
        ''' oParent is read-only, so SetParent is the only member through which the parent reference
        ''' can be set.
        ''' </summary>
        Sub SetParent(ByVal parent As belteBex.MdePositionReferenz)
        ''' <summary>
        ''' The interface does not inherit IDisposable, so Using does not accept it and Dispose must
        ''' be called directly.
        ''' </summary>
        Sub Dispose()
    End Interface

End Namespace
