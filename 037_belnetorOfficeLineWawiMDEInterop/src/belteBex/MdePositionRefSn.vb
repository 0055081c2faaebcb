' Own type library belteBex (the MDE COM server's interfaces) as plain .NET interfaces: MdePositionRefSn.
Imports OLSysIInterop90
Imports OLAbfIBasic90

Namespace Global.belteBex

    Public Interface _MdePositionRefSn
    End Interface

    Public Interface __MdePositionRefSn
    End Interface

    Public Interface MdePositionRefSn
        Inherits _MdePositionRefSn
        ReadOnly Property oParent As belteBex.MdePositionReferenz
        ''' <summary>
        ''' [String] and [Int32] in brackets are the ordinary String and Integer types; the brackets
        ''' only escape the names.
        ''' </summary>
        ReadOnly Property sMachineID As [String]
        ReadOnly Property lSessionID As [Int32]
        ReadOnly Property sMdeBelID As [String]
        ReadOnly Property lMdeBelPosId As [Int32]
        ''' <summary>
        ''' lMdeBelPosSnID takes the place of the charge or palette id and lines up with the
        ''' mdeBelPosSnID argument of bLoad.
        ''' </summary>
        ReadOnly Property lMdeBelPosSnID As [Int32]
        ReadOnly Property lReferenzBelPosId As [Int32]
        ReadOnly Property lReferenzBelPosStId As [Int32]
        ReadOnly Property glAenderungsNr As [Int32]
        Property sSeriennummer As [String]
        Property sRowGuid As [String]
        ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection
        ''' <summary>
        ''' SerienNrOL is the only property here of a storage-library entry type. Unlike
        ''' MdePositionRefCh and MdePositionRefPal, this interface declares no GetRealObject.
        ''' </summary>
        ReadOnly Property SerienNrOL() As OLAbfILager90.SeriennummernEintrag
        ReadOnly Property istFehler As Boolean
        ReadOnly Property istWarnung As Boolean
        ''' <summary>
        ''' vbCrLf is the same CR LF pair that the sibling interfaces give as vbNewLine, so the
        ''' default separator is identical.
        ''' </summary>
        ReadOnly Property sWarnungen(Optional [del] As String = vbCrLf) As String
        ReadOnly Property sFehler(Optional [del] As String = vbCrLf) As String
        Function bInitialize(man As OLSysIInterop90.Mandant) As Boolean
        Function bSave(lSaveMode As belteBex.MDE_SAVE_MODE, aenderungsNummer As Int32) As Boolean
        Sub Clear()
        Sub ClearFehler()
        Function bDelete() As Boolean
        ''' <summary>
        ''' Arguments five to seven are mdeBelPosSnID, referenzBelPosId and referenzBelPosStId. All
        ''' three are Integer, so passing them in the wrong order still compiles.
        ''' </summary>
        Function bLoad(machId As String, sessionID As Integer, belegID As String, belPosID As Integer, mdeBelPosSnID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer,                            lSaveMode As belteBex.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean
        Sub CopyValues(source As belteBex.MdePositionRefSn, onlyInfos As Boolean)
        Function bEqual(mdePosRefSn As belteBex.MdePositionRefSn) As Boolean
        Sub SetParent(parent As belteBex.MdePositionReferenz)
        Sub Dispose()
    End Interface

End Namespace
