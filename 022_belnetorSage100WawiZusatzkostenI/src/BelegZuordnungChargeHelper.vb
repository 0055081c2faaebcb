' Gives COM clients the Charge assignment steps of the inner BelegZuordnungChargeHelper for
' document positions. Each of the four forwarding methods unwraps the Interop90 Mandant or
' AbfBelegPosition and calls a Shared member of the inner type. Because of that, none of them
' reads _realObject, and an instance made with the parameterless constructor behaves the same as
' one that wraps a real object.
Imports System.Runtime.InteropServices

Imports OLAbfIBeleg90
Imports OLSysIInterop90
Imports Sagede.Core.Tools

<Guid("fcf3875d-fc55-4c09-acd8-f35c15b37691")>
<ComDefaultInterface(GetType(zalreTec._BelegZrdngChargeHlpr))>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("zalreTec.BelegZrdngChargeHlpr")>
Public Class BelegZuordnungChargeHelper
    Implements zalreTec.BelegZrdngChargeHlpr

    ''' <summary>
    ''' Stays Nothing after the parameterless constructor; only GetRealObject hands it out.
    ''' </summary>
    Private _realObject As Helper.BelegZuordnung.BelegZuordnungChargeHelper

    ''' <summary>
    ''' COM creation by ProgId needs this constructor, and it creates no inner object.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As Helper.BelegZuordnung.BelegZuordnungChargeHelper)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As Helper.BelegZuordnung.BelegZuordnungChargeHelper
        Return _realObject
    End Function

    ''' <summary>
    ''' Erzeugt eine ChargenzwischentabellenId, Temp-Tabelle entsteht in der Sitzung
    ''' </summary>
    Public Function CreateErfassungsId(oMan As OLSysIInterop90.Mandant) As Integer Implements zalreTec.BelegZrdngChargeHlpr.CreateErfassungsId
        ' oMan must be the Interop90 Mandant class; the Shared call receives only its inner
        ' Mandant, and the returned id goes straight back to COM.
        Return Helper.BelegZuordnung.BelegZuordnungChargeHelper.CreateErfassungsId(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Function

    ''' <summary>
    ''' Gibt die Erfassungstabellen-Id eines Beleg-Positionsobjekts zurück
    ''' </summary>
    Public Function GetBelegPositionErfassungsId(oPos As OLAbfIBeleg90.AbfBelegPosition) As Integer Implements zalreTec.BelegZrdngChargeHlpr.GetBelegPositionErfassungsId
        ' oPos must be the Interop90 AbfBelegPosition class so that its inner position can be
        ' taken.
        Return Helper.BelegZuordnung.BelegZuordnungChargeHelper.GetBelegPositionErfassungsId(CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Function

    ''' <summary>
    ''' Liest die Temp-Tabelle aus Sitzung gemäß Erfassungs-ID in das Zuordnungsfeld der Position
    ''' auch ResSplittung
    ''' </summary>
    Public Sub SetBelegPositionErfassungsId(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.BelegZrdngChargeHlpr.SetBelegPositionErfassungsId
        ' Needs both the Mandant and the position, each unwrapped from its Interop90 class before
        ' the Shared call.
        Helper.BelegZuordnung.BelegZuordnungChargeHelper.SetBelegPositionErfassungsId(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Sub

    ''' <summary>
    ''' Liest die die Chargenzuordnung im Positionsobjekt in die Temp-Tabelle der Sitzung
    ''' </summary>
    Public Sub PrepareBelegPositionErfassungSitzung(oMan As OLSysIInterop90.Mandant, oPos As OLAbfIBeleg90.AbfBelegPosition) Implements zalreTec.BelegZrdngChargeHlpr.PrepareBelegPositionErfassungSitzung
        ' Same unwrapping as SetBelegPositionErfassungsId, but the inner Shared member called is
        ' PrepareBelegPositionErfassungSitzung.
        Helper.BelegZuordnung.BelegZuordnungChargeHelper.PrepareBelegPositionErfassungSitzung(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)
    End Sub
End Class
