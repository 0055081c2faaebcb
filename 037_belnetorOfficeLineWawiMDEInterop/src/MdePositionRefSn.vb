' Wraps a single serial number reference of an MDE position for COM clients, mapping each property
' and method onto the real object in _realObject. Identifying values such as machine, session,
' document, position and reference IDs are read-only here and are set by bLoad, while the serial
' number and row guid can be changed directly. Related objects are returned as new interop
' wrappers: the parent reference, the error collection and the serial number entry. The lifecycle
' runs through bInitialize, bLoad, bSave, bDelete and Dispose, each handed straight to the real
' object.
Imports System.Runtime.InteropServices

<System.Runtime.InteropServices.Guid("92f6fd87-6d5b-4277-ac90-2976ed4a1a03")>
<ProgId("belteBex.MdePositionRefSn")>
<ComDefaultInterface(GetType(belteBex._MdePositionRefSn))>
<ClassInterface(ClassInterfaceType.None)>
Public Class MdePositionRefSn
Implements belteBex.MdePositionRefSn

''' <summary>
''' Shared with the caller of the second constructor; wrappers built around the same real object see
''' each other's changes.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionRefSn

Sub New()
_realObject = New belnetor.OfficeLine.Wawi.MDE.MdePositionRefSn
End Sub

Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionRefSn)
_realObject = realObject
End Sub

Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionRefSn
Return _realObject
End Function

Public ReadOnly Property [oParent] As belteBex.MdePositionReferenz Implements belteBex.MdePositionRefSn.oParent
Get
' Without a parent Nothing is returned; otherwise a new MdePositionReferenz wrapper is created on
' every read.
If _realObject.Parent Is Nothing Then Return Nothing
            Return New MdePositionReferenz(_realObject.Parent)
End Get
End Property

''' <summary>
''' sMachineID
''' </summary>
''' <returns>Returns the value of the sMachineID property</returns>
Public ReadOnly Property [sMachineID] As [String] Implements belteBex.MdePositionRefSn.sMachineID
Get
Return _realObject.MachineID
End Get
End Property

''' <summary>
''' Sessionnummer
''' </summary>
''' <returns>Returns the value of the lSessionID property</returns>
Public ReadOnly Property [lSessionID] As [Int32] Implements belteBex.MdePositionRefSn.lSessionID
Get
Return _realObject.SessionID
End Get
End Property

    Public ReadOnly Property [sMdeBelID] As [String] Implements belteBex.MdePositionRefSn.sMdeBelID
        Get
            ' The document ID is handed to COM as text; bLoad accepts the same numeric text and
            ' parses it back with Int64.TryParse.
            Return _realObject.MdeBelID.ToString
        End Get
    End Property

    Public ReadOnly Property [lMdeBelPosId] As [Int32] Implements belteBex.MdePositionRefSn.lMdeBelPosId
        Get
            Return _realObject.MdeBelPosId
        End Get
    End Property

''' <returns>Returns the value of the lMdeBelPosSnID property</returns>
Public ReadOnly Property [lMdeBelPosSnID] As [Int32] Implements belteBex.MdePositionRefSn.lMdeBelPosSnID
Get
Return _realObject.MdeBelPosSnId
End Get
End Property

''' <summary>
''' Kunden oder Lieferant Position
''' </summary>
''' <returns>Returns the value of the lReferenzBelPosId property</returns>
Public ReadOnly Property [lReferenzBelPosId] As [Int32] Implements belteBex.MdePositionRefSn.lReferenzBelPosId
Get
Return _realObject.ReferenzBelPosId
End Get
End Property

Public ReadOnly Property [lReferenzBelPosStId] As [Int32] Implements belteBex.MdePositionRefSn.lReferenzBelPosStId
Get
Return _realObject.ReferenzBelPosStId
End Get
End Property

''' <returns>Returns the value of the glAenderungsNr property</returns>
Public ReadOnly Property [glAenderungsNr] As [Int32] Implements belteBex.MdePositionRefSn.glAenderungsNr
Get
Return _realObject.AenderungsNummer
End Get
End Property

''' <summary>
''' Serien-/Identnummer
''' </summary>
''' <returns>Returns the value of the sSeriennummer property</returns>
Public Property [sSeriennummer] As [String] Implements belteBex.MdePositionRefSn.sSeriennummer
Get
Return _realObject.Seriennummer
End Get
Set(ByVal value As [String])
_realObject.Seriennummer = value
End Set
End Property

Public Property [sRowGuid] As [String] Implements belteBex.MdePositionRefSn.sRowGuid
Get
Return _realObject.RowGuid
End Get
Set(ByVal value As [String])
_realObject.RowGuid = value
End Set
End Property

Public ReadOnly Property oErrors As OLSysIInterop90.ErrorCollection Implements belteBex.MdePositionRefSn.oErrors
Get
' Nothing passes through as Nothing; otherwise the real errors are wrapped in the platform's
' interop ErrorCollection.
If _realObject.Errors Is Nothing Then Return Nothing
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(_realObject.Errors)
End Get
End Property

Public ReadOnly Property SerienNrOL() As OLAbfILager90.SeriennummernEintrag Implements belteBex.MdePositionRefSn.SerienNrOL
Get
' The conversion result is wrapped in the stock interop SeriennummernEintrag, and a missing result
' comes back as Nothing.
If _realObject.ToSeriennummernEintrag Is Nothing Then Return Nothing

Return New Sagede.OfficeLine.Wawi.LagerEngine.Interop90.SeriennummernEintrag(_realObject.ToSeriennummernEintrag)
End Get
End Property


Public ReadOnly Property [istFehler] As Boolean Implements belteBex.MdePositionRefSn.istFehler
Get
Return _realObject.istFehler
End Get
End Property

Public ReadOnly Property [istWarnung] As Boolean Implements belteBex.MdePositionRefSn.istWarnung
Get
Return _realObject.istWarnung
End Get
End Property

''' <summary>
''' The delimiter, CR LF unless the caller passes another, goes unchanged to the real object's
''' Warnungen; sFehler below does the same for Fehler.
''' </summary>
Public ReadOnly Property sWarnungen(Optional [del] As String = vbCrLf) As String Implements belteBex.MdePositionRefSn.sWarnungen
Get
Return _realObject.Warnungen([del])
End Get
End Property

Public ReadOnly Property sFehler(Optional [del] As String = vbCrLf) As String Implements belteBex.MdePositionRefSn.sFehler
Get
Return _realObject.Fehler([del])
End Get
End Property

Public Function bInitialize(man As OLSysIInterop90.Mandant) As Boolean Implements belteBex.MdePositionRefSn.bInitialize
' Only the platform's interop Mandant class passes this cast, since its real client object is what
' the real Initialize needs; other implementations throw InvalidCastException.
Return _realObject.Initialize(CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
End Function

Public Function bSave(lSaveMode As belteBex.MDE_SAVE_MODE, aenderungsNummer As Int32) As Boolean Implements belteBex.MdePositionRefSn.bSave
Return _realObject.Save(lSaveMode, aenderungsNummer)
End Function

Public Sub Clear() Implements belteBex.MdePositionRefSn.Clear
        _realObject.Clear()
End Sub

Public Sub ClearFehler() Implements belteBex.MdePositionRefSn.ClearFehler
_realObject.ClearFehler()
End Sub

Public Function bDelete() As Boolean Implements belteBex.MdePositionRefSn.bDelete
Return _realObject.Delete
End Function

    Public Function bLoad(machId As String, sessionID As Integer, belegID As String, belPosID As Integer, mdeBelPosSnID As Integer, referenzBelPosId As Integer, referenzBelPosStId As Integer, _
                          lSaveMode As belteBex.MDE_SAVE_MODE, aenderungsNummer As Integer) As Boolean Implements belteBex.MdePositionRefSn.bLoad
        ' Both strings go through HandleString before belegID is parsed, so parsing sees the
        ' handled value.
        Sagede.Core.Tools.COMInteropHelper.HandleString(machId)
        Sagede.Core.Tools.COMInteropHelper.HandleString(belegID)

        Dim iBelegID As Int64
        ' Parsing uses the current culture's integer style, so " 42" becomes 42, while "42a" or a
        ' value outside the Int64 range raises ArgumentException naming belegID before the real
        ' Load runs.
        If Not Int64.TryParse(belegID, iBelegID) Then
            Throw New ArgumentException("belegID")
        End If
        Return _realObject.Load(machId, sessionID, iBelegID, belPosID, mdeBelPosSnID, referenzBelPosId, referenzBelPosStId, lSaveMode, aenderungsNummer)
    End Function

Public Sub CopyValues(source As belteBex.MdePositionRefSn, onlyInfos As Boolean) Implements belteBex.MdePositionRefSn.CopyValues
' Source must be this assembly's MdePositionRefSn; its real object is what gets copied, with
' onlyInfos passed on unchanged.
_realObject.CopyValues(CType(source, Interop.MdePositionRefSn).GetRealObject, onlyInfos)
End Sub

Public Function bEqual(mdePosRefSn As belteBex.MdePositionRefSn) As Boolean Implements belteBex.MdePositionRefSn.bEqual
Return _realObject.Equal(CType(mdePosRefSn, Interop.MdePositionRefSn).GetRealObject)
End Function

Public Sub SetParent(parent As belteBex.MdePositionReferenz) Implements belteBex.MdePositionRefSn.SetParent
' The parent must be this assembly's MdePositionReferenz class, because its real object is what
' the real SetParent receives.
_realObject.SetParent(CType(parent, MdePositionReferenz).GetRealObject)
End Sub

Public Sub Dispose() Implements belteBex.MdePositionRefSn.Dispose
' Disposes the shared real object, which affects every wrapper built around it, not only this one.
_realObject.Dispose()
End Sub

End Class
