' Gives COM clients the PPS assignment steps of the inner BelegZuordnungPpsHelper for document
' positions. It is built like the Charge helper: each of the four forwarding methods unwraps the
' Interop90 Mandant or AbfBelegPosition and calls a Shared member of the inner type. None of them
' reads _realObject, so an instance made with the parameterless constructor works the same.
Imports System.Runtime.InteropServices

Imports OLAbfIBeleg90
Imports OLSysIInterop90
Imports Sagede.Core.Tools

<Guid("78ebc352-6188-4cb7-8b9a-60d1276c87e3")>
<ComDefaultInterface(GetType(zalreTec._BelegZrdngPpsHelper))>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("zalreTec.BelegZrdngPpsHelper")>
Public Class BelegZuordnungPpsHelper
    Implements zalreTec.BelegZrdngPpsHelper

    ''' <summary>
    ''' Stays Nothing after the parameterless constructor; only GetRealObject hands it out.
    ''' </summary>
    Private _realObject As Helper.BelegZuordnung.BelegZuordnungPpsHelper

    ''' <summary>
    ''' COM creation by ProgId needs this constructor, and it creates no inner object.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As Helper.BelegZuordnung.BelegZuordnungPpsHelper)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As Helper.BelegZuordnung.BelegZuordnungPpsHelper
        Return _realObject
    End Function

    ''' <summary>
    ''' Erzeugt eine PPS-Zwischentabellen-Id, Temp-Tabelle entsteht in der Sitzung
    ''' </summary>
    Public Function CreateErfassungsId(oMan As OLSysIInterop90.Mandant) As Integer Implements zalreTec.BelegZrdngPpsHelper.CreateErfassungsId
        ' oMan must be the Interop90 Mandant class; only its inner Mandant is passed to the Shared
        ' call.
        Return Helper.BelegZuordnung.BelegZuordnungPpsHelper.CreateErfassungsId(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt die Erfassungstabellen-Id eines Belegpositionsobjekts zurück
    ''' </summary>
    Public Function GetBelegPositionErfassungsId(oPos As OLAbfIBeleg90.AbfBelegPosition) As Integer Implements zalreTec.BelegZrdngPpsHelper.GetBelegPositionErfassungsId
        ' oPos must be the Interop90 AbfBelegPosition class for the cast and unwrap to succeed.
        Return Helper.BelegZuordnung.BelegZuordnungPpsHelper.GetBelegPositionErfassungsId(CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Function

    ''' <summary>
    ''' Liest die Temp-Tabelle aus Sitzung gemäß Erfassungs-ID in das Zuordnungsfeld der Position. Auch ResSplittung. Auch Seriennummer
    ''' </summary>
    Public Sub SetBelegPositionErfassungsId(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.BelegZrdngPpsHelper.SetBelegPositionErfassungsId
        ' Both arguments are unwrapped from their Interop90 classes before the Shared call.
        Helper.BelegZuordnung.BelegZuordnungPpsHelper.SetBelegPositionErfassungsId(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Sub

    ''' <summary>
    ''' Liest die Zuordnung im Positionsobjekt in die Temp-Tabelle der Sitzung
    ''' </summary>
    Public Sub PrepareBelegPositionErfassungSitzung(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.BelegZrdngPpsHelper.PrepareBelegPositionErfassungSitzung
        ' Same unwrapping as SetBelegPositionErfassungsId, but the inner Shared member called is
        ' PrepareBelegPositionErfassungSitzung.
        Helper.BelegZuordnung.BelegZuordnungPpsHelper.PrepareBelegPositionErfassungSitzung(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Sub
End Class
