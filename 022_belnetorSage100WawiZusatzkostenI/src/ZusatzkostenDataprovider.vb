' Lets COM clients delete, save and load the Zusatzkosten attached to a document or a document
' position. Every method unwraps its Interop90 arguments (Mandant, ZusatzkostenCollection,
' AbfBeleg or AbfBelegPosition) and calls a shared member of NSDataAcss.ZusatzkostenData. The load
' methods return nothing and work on the collection the client passes in, so the client creates a
' ZusatzkostenCollection first and reads it after the call.
Imports System
Imports NSDataAcss = belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports System.Runtime.InteropServices
Imports ZusaInt90DP = zalreTec
Imports NSBelgEI = Sagede.OfficeLine.Wawi.BelegEngine.Interop90

''' <summary>
''' ClassInterfaceType.None makes _ZusatzkostenDataPr the default interface COM clients get for this
''' Guid and ProgId.
''' </summary>
<Guid("d02f246b-fc17-4823-8ba4-f1bca1b91247"), ClassInterface(ClassInterfaceType.None), ComDefaultInterface(GetType(zalreTec._ZusatzkostenDataPr)), ProgId("zalreTec.ZusatzkostenDataPr")> _
Public Class ZusatzkostenDataprovider
    Implements ZusaInt90DP.ZusatzkostenDataPr


#Region "Fields"

    Private _realObject As NSDataAcss.ZusatzkostenData

#End Region
#Region "Constructor"

    ''' <summary>
    ''' Unmittelbarer Konstruktor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' COM creation uses this constructor; the methods below call shared members of
        ' ZusatzkostenData directly.
        _realObject = New NSDataAcss.ZusatzkostenData()
    End Sub

    Public Sub New(ByVal realObject As NSDataAcss.ZusatzkostenData)
        _realObject = realObject
    End Sub

#End Region


#Region "Public properties"

    Public Function GetRealObject() As NSDataAcss.ZusatzkostenData
        Return _realObject
    End Function

#End Region

    ''' <summary>
    ''' Deletion needs only the document id; erfassungsart, save mode and change number are passed
    ''' on unchanged, and no collection or document object is involved.
    ''' </summary>
    Public Sub DeleteZusatzkosten(ByVal oMan As OLSysIInterop90.Mandant, ByVal lBelId As Integer, ByVal lErfassungsart As OLAbfITool90.AbfErfassungsart, ByVal lSaveMode As ZusaInt90DP.SaveMode, ByVal lAenderungsNummer As Integer) Implements ZusaInt90DP.ZusatzkostenDataPr.DeleteZusatzkosten
        NSDataAcss.ZusatzkostenData.DeleteZusatzkosten(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lBelId, lErfassungsart, lSaveMode, lAenderungsNummer)
    End Sub

    Public Sub SaveZusatzkosten(ByVal oMan As OLSysIInterop90.Mandant, ByVal oZk As ZusaInt90DP.ZusatzkostenCol, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, ByVal lSaveMode As ZusaInt90DP.SaveMode) Implements ZusaInt90DP.ZusatzkostenDataPr.SaveZusatzkosten
        ' oZk must be a ZusatzkostenCollection from this assembly, because its entity collection
        ' is what SaveZusatzkosten receives; the document must be a
        ' BelegEngine.Interop90.AbfBeleg.
        NSDataAcss.ZusatzkostenData.SaveZusatzkosten(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(oZk, ZusatzkostenCollection).GetRealObject(), DirectCast(oBeleg, NSBelgEI.AbfBeleg).GetRealObject, lSaveMode)
    End Sub

    Public Sub LoadZusatzkostenBeleg(ByVal oMan As OLSysIInterop90.Mandant, ByVal oZk As ZusaInt90DP.ZusatzkostenCol, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) Implements ZusaInt90DP.ZusatzkostenDataPr.LoadZusatzkostenBeleg
        ' The document and position variants both call LoadZusatzkosten with a fixed False; one
        ' passes the unwrapped AbfBeleg and the other the unwrapped AbfBelegPosition.
        NSDataAcss.ZusatzkostenData.LoadZusatzkosten(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(oZk, ZusatzkostenCollection).GetRealObject(), DirectCast(oBeleg, NSBelgEI.AbfBeleg).GetRealObject, False)
    End Sub

    Public Sub LoadZusatzkostenPosition(ByVal oMan As OLSysIInterop90.Mandant, ByVal oZk As ZusaInt90DP.ZusatzkostenCol, ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) Implements ZusaInt90DP.ZusatzkostenDataPr.LoadZusatzkostenPosition
        ' The position must be a BelegEngine.Interop90.AbfBelegPosition, and oZk this assembly's
        ' ZusatzkostenCollection, or the casts throw.
        NSDataAcss.ZusatzkostenData.LoadZusatzkosten(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(oZk, ZusatzkostenCollection).GetRealObject(), DirectCast(oPos, NSBelgEI.AbfBelegPosition).GetRealObject, False)
    End Sub

End Class
