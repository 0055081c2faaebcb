' Gives COM clients load, save and delete of cost types for one Mandant. Each call unwraps the COM
' Mandant to the engine Mandant via DirectCast and GetRealObject. It then runs the matching method
' of DataAccess.ZusatzkostenArtItemData, called by type, and wraps any returned entity in a new
' ZusatzkostenArtItem. String keys go through COMInteropHelper.HandleString first.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' ProgId zalreTec.abaZkArtItemDP and its Guid identify this provider to COM clients.
''' </summary>
<ProgId("zalreTec.abaZkArtItemDP"), ClassInterface(ClassInterfaceType.None), Guid("4e825a3a-b536-44bd-a127-492e4e2abc5a"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._abaZkArtItemDP))> _
Public Class ZusatzkostenArtItemDataprovider
    Implements zalreTec.abaZkArtItemDP

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenArtItemData

    Public Sub New()
        MyBase.new()
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenArtItemData)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenArtItemData
        Return _realObject
    End Function

    Public Sub DeleteKostenartItem(man As OLSysIInterop90.Mandant, kostenart As String) Implements abaZkArtItemDP.DeleteKostenartItem
        COMInteropHelper.HandleString(kostenart)
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
        DataAccess.ZusatzkostenArtItemData.Delete(mandantEngine, kostenart)
    End Sub

    ''' <summary>
    ''' Returns Nothing when no entity matches kostenart, so COM callers must test for Nothing.
    ''' Otherwise each call returns a new wrapper around the loaded entity.
    ''' </summary>
    Public Function LoadKostenartItem(man As OLSysIInterop90.Mandant, kostenart As String) As abaZkArtItem Implements abaZkArtItemDP.LoadKostenartItem
        COMInteropHelper.HandleString(kostenart)
        Dim realZkItem As Entities.ZusatzkostenArtItem = DataAccess.ZusatzkostenArtItemData.Get(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject(), kostenart)
        If realZkItem Is Nothing Then
            Return Nothing
        Else
            Return New ZusatzkostenArtItem(realZkItem)
        End If
    End Function

    ''' <summary>
    ''' Only ZusatzkostenArtItem, the wrapper defined in this assembly, passes the DirectCast. Any
    ''' other abaZkArtItem implementation raises InvalidCastException before Upsert is reached.
    ''' </summary>
    Public Sub SaveKostenartItem(man As OLSysIInterop90.Mandant, kostenartItem As abaZkArtItem) Implements abaZkArtItemDP.SaveKostenartItem
        DataAccess.ZusatzkostenArtItemData.Upsert(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject(), DirectCast(kostenartItem, ZusatzkostenArtItem).GetRealObject())
    End Sub

    ''' <summary>
    ''' Looks up by article number instead of cost type. A miss returns Nothing, the same as in
    ''' LoadKostenartItem.
    ''' </summary>
    Public Function GetKostenartByArtikelnummer(man As OLSysIInterop90.Mandant, artikelnummer As String) As abaZkArtItem Implements abaZkArtItemDP.GetKostenartByArtikelnummer
        COMInteropHelper.HandleString(artikelnummer)
        Dim realZkItem As Entities.ZusatzkostenArtItem = DataAccess.ZusatzkostenArtItemData.GetKostenartByArtikelnummer(DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject(), artikelnummer)
        If realZkItem Is Nothing Then
            Return Nothing
        Else
            Return New ZusatzkostenArtItem(realZkItem)
        End If
    End Function

End Class
