Imports belnetor.OfficeLine.Wawi.MDE, Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Wawi.LagerEngine.Interop90

''' <summary>
''' Bildet Informationen bezueglich Charge Referenzen auf Positionen ab.
''' </summary>
<System.Runtime.InteropServices.ProgId("belteBex.MdePositionRefCh"), _
System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdePositionRefCh)), _
System.Runtime.InteropServices.Guid("a8aa14d0-4769-41bf-99ff-746d0a3baace"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class MdePositionRefCh
Implements belteBex.MdePositionRefCh

#Region "Members"
''' <summary>
''' Wraps a batch entry under a MdePositionReferenz for COM clients, and every member forwards
''' to this real object. Wrappers made from the same real object share its state.
''' </summary>
Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh

#End Region

#Region "Constructor"

Public Sub New()

    MyBase.New()

    'Instanzieren Sie hier das Realobjekt
    _realObject = New belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh

End Sub

Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh)

    MyBase.New()

    'Wird dieser Konstruktor aufgerufen, liegt das Realobjekt bereits 
    'instanziert vor!
    _realObject = realObject

End Sub

#End Region

#Region "MustOverrides"

Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdePositionRefCh Implements belteBex.MdePositionRefCh.GetRealObject

    'RealObjekt zurückgeben
    Return Me._realObject

End Function

''' <summary>
''' Liefert eine Referenz auf das übergeordnete Objekt zurueck.
''' </summary>
Public ReadOnly Property oParent() As belteBex.MdePositionReferenz Implements belteBex.MdePositionRefCh.oParent
    Get
        If Me._realObject.Parent Is Nothing Then
            Return Nothing
        Else
            ' A new wrapper is built on each read, and the result is Nothing when no parent is
            ' set.
            Return New MdePositionReferenz(Me._realObject.Parent)
        End If
    End Get
End Property

''' <summary>
''' Liefert die eindeutige ID der Worker Machine zurueck.
''' </summary>
Public ReadOnly Property sMachineID() As String Implements belteBex.MdePositionRefCh.sMachineID
    Get
        Return Me._realObject.MachineID
    End Get
End Property

''' <summary>
''' Liefert die eindeutige ID einer Sitzung auf einer Worker Machine zurueck.
''' </summary>
Public ReadOnly Property lSessionID() As Integer Implements belteBex.MdePositionRefCh.lSessionID
    Get
        Return Me._realObject.sessionId
    End Get
End Property

''' <summary>
''' Liefert die eindeutige ID des Zughoerigen Beleges zurueck.
''' </summary>
Public ReadOnly Property sMdeBelID() As String Implements belteBex.MdePositionRefCh.sMdeBelID
    Get
        ' Returned as text, and bLoad takes this form back as belegID.
        Return Me._realObject.MdeBelID.ToString
    End Get
End Property

''' <summary>
''' Liefert die eindeutige ID der zugehoerigen Position zurueck.
''' </summary>
Public ReadOnly Property lMdeBelPosId() As Integer Implements belteBex.MdePositionRefCh.lMdeBelPosId
    Get
        Return Me._realObject.MdeBelPosId
    End Get
End Property

''' <summary>
''' Liefert den ebenfalls eindeutigen Uberschlussel der MdePositionRefCh zurueck.
''' </summary>
Public ReadOnly Property lMdeBelPosChID() As Integer Implements belteBex.MdePositionRefCh.lMdeBelPosChID
    Get
        Return Me._realObject.MdeBelPosChID
    End Get
End Property

''' <summary>
''' Liefert die eindeutige ID der Belegposition auf welchen sich diese Referenz-Position bezieht.
''' </summary>
Public ReadOnly Property lReferenzBelPosId() As Integer Implements belteBex.MdePositionRefCh.lReferenzBelPosId
    Get
        Return Me._realObject.ReferenzBelPosId
    End Get
End Property

''' <summary>
''' Liefert die eindeutige ID der Stücklistenposition auf welchen sich diese Referenz-Position bezieht.
''' </summary>
Public ReadOnly Property lReferenzBelPosStId() As Integer Implements belteBex.MdePositionRefCh.lReferenzBelPosStId
    Get
        Return Me._realObject.ReferenzBelPosStId
    End Get
End Property

''' <summary>
''' Liefert die fortlaufende Nummer der Änderungspaketes.
''' </summary>
Public ReadOnly Property glAenderungsNr() As Integer Implements belteBex.MdePositionRefCh.glAenderungsNr
    Get
        Return Me._realObject.AenderungsNummer
    End Get
End Property

Public Property sCharge() As String Implements belteBex.MdePositionRefCh.sCharge
    Get
        Return Me._realObject.Charge
    End Get
    Set(ByVal Value As String)
        Me._realObject.Charge = Value
    End Set
End Property

Public Property cMenge() As Decimal Implements belteBex.MdePositionRefCh.cMenge
    Get
        Return Me._realObject.Menge
    End Get
    Set(ByVal Value As Decimal)
        Me._realObject.Menge = Value
    End Set
End Property

Public Property sRowGuid() As String Implements belteBex.MdePositionRefCh.sRowGuid
    Get
        Return Me._realObject.RowGuid
    End Get
    Set(ByVal Value As String)
        Me._realObject.RowGuid = Value
    End Set
End Property

''' <summary>
''' Definiert die eine Collection von Fehlern welche bei einer Operation dem Anwender gemeldet werden.
''' </summary>
Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection Implements belteBex.MdePositionRefCh.oErrors
    Get
        If Me._realObject.Errors Is Nothing Then
            Return Nothing
        Else
            ' Errors must be an ApplicationStateInfo, otherwise the DirectCast throws
            ' InvalidCastException. A new ErrorCollection wrapper is built on every read.
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(DirectCast(Me._realObject.Errors, Sagede.OfficeLine.Shared.ApplicationStateInfo))
        End If
    End Get
End Property

Public ReadOnly Property istFehler() As Boolean Implements belteBex.MdePositionRefCh.istFehler
    Get
        Return Me._realObject.istFehler
    End Get
End Property

Public ReadOnly Property istWarnung() As Boolean Implements belteBex.MdePositionRefCh.istWarnung
    Get
        Return Me._realObject.istWarnung
    End Get
End Property

Public ReadOnly Property sWarnungen(Optional ByVal del As String = vbNewLine) As String Implements belteBex.MdePositionRefCh.sWarnungen
    Get
        ' del is passed on unchanged and becomes vbNewLine when a COM caller omits it.
        Return Me._realObject.Warnungen(del)
    End Get
End Property

Public ReadOnly Property sFehler(Optional ByVal del As String = vbNewLine) As String Implements belteBex.MdePositionRefCh.sFehler
    Get
        Return Me._realObject.Fehler(del)
    End Get
End Property

Public Function bSave(ByVal lSaveMode As belteBex.MDE_SAVE_MODE, ByVal aenderungsNummer As Integer) As Boolean Implements belteBex.MdePositionRefCh.bSave

    Return Me._realObject.Save(lSaveMode, aenderungsNummer)

End Function

''' <summary>
''' Laedt einen Beleg anhand seines Identifizierungsmerkmals
''' </summary>
''' <param name="machId">Eindeutige ID der Maschine</param>
''' <param name="sessionID">Eindeutige ID der Session</param>
''' <param name="belegID">Identifizierungsmerkmal eines Belegs(MDE_BELEG.MdeBelID)</param>
''' <param name="belPosID">BelegPosId der Position</param>
''' <param name="referenzBelPosId">BelegPosId der Referenz-Position auf welchesich diese Position bezieht.</param>
''' <param name="referenzBelPosStId">BelegPosStId der Referenz-Stücklistenposition auf welches sich diese Position bezieht</param>
''' <returns>True bei Erfolgreichem Laden</returns>
Public Function bLoad(ByVal machId As String, _
                     ByVal sessionID As Integer, _
                     ByVal belegID As String, _
                     ByVal belPosID As Integer, _
                     ByVal mdeBelPosChID As Integer, _
                     ByVal referenzBelPosId As Integer, _
                     ByVal referenzBelPosStId As Integer, _
                     ByVal lSaveMode As belteBex.MDE_SAVE_MODE, _
                     ByVal aenderungsNummer As Integer) As Boolean Implements belteBex.MdePositionRefCh.bLoad
    Sagede.Core.Tools.COMInteropHelper.HandleString(machId)
    Sagede.Core.Tools.COMInteropHelper.HandleString(belegID)
    Dim belegIDAsLong As Long
    ' belegID crosses COM as text, the same form sMdeBelID returns, and is parsed to a 64-bit
    ' value before Load. Empty, non-numeric or out-of-range text throws ArgumentException and
    ' nothing is loaded. "4711" becomes 4711, and " 42 " and "-3" also parse.
    If Long.TryParse(belegID, belegIDAsLong) = False Then
        Throw New ArgumentException("belegID")
    End If
    ' The Integer arguments must keep the real Load's order, because swapping two of them
    ' still compiles.
    Return Me._realObject.Load(machId, sessionID, belegIDAsLong, belPosID, mdeBelPosChID, referenzBelPosId, referenzBelPosStId, lSaveMode, aenderungsNummer)

End Function

Public Sub Clear() Implements belteBex.MdePositionRefCh.Clear

    Me._realObject.Clear()

End Sub

Public Sub ClearFehler() Implements belteBex.MdePositionRefCh.ClearFehler

    Me._realObject.ClearFehler()

End Sub

Public Function bInitialize(ByVal man As OLSysIInterop90.Mandant) As Boolean Implements belteBex.MdePositionRefCh.bInitialize

    ' man must be the Sagede.OfficeLine.Interop90.Mandant wrapper, whose real object is what
    ' Initialize receives.
    Return Me._realObject.Initialize(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)

End Function

Public Function bDelete() As Boolean Implements belteBex.MdePositionRefCh.bDelete

    Return Me._realObject.Delete

End Function

Public Sub CopyValues(ByVal source As belteBex.MdePositionRefCh, ByVal onlyInfos As Boolean) Implements belteBex.MdePositionRefCh.CopyValues

    ' source must be this assembly's MdePositionRefCh, and other implementations of the
    ' interface fail the DirectCast. The same holds for the arguments of bEqual and SetParent.
    Me._realObject.CopyValues(DirectCast(source, MdePositionRefCh).GetRealObject, onlyInfos)

End Sub

Public Function bEqual(ByVal posRefCh As belteBex.MdePositionRefCh) As Boolean Implements belteBex.MdePositionRefCh.bEqual

    Return Me._realObject.Equal(DirectCast(posRefCh, MdePositionRefCh).GetRealObject)

End Function

Public Sub SetParent(ByVal parent As belteBex.MdePositionReferenz) Implements belteBex.MdePositionRefCh.SetParent

    Me._realObject.SetParent(DirectCast(parent, MdePositionReferenz).GetRealObject)

End Sub

Public Sub Dispose() Implements belteBex.MdePositionRefCh.Dispose

    ' Disposes the real object that every wrapper built on it shares.
    Me._realObject.Dispose()

End Sub

#End Region

End Class
