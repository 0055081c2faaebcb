' Gives COM clients load, save and delete access to the records that link Zusatzkosten Bereiche
' with Versandarten for one Mandant. Each method unwraps the Interop90 Mandant and calls a shared
' member of ZusatzkostenBereicheVersandartenItemData. Loaded entities are handed out inside a
' ZusatzkostenBereicheVersandartenItem wrapper, and SaveItem takes the entity back out of such a
' wrapper.
Imports System
Imports NSEntit = belnetor.Sage100.Wawi.Zusatzkosten.Entities
Imports NSDataAcss = belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports System.Runtime.InteropServices


<ClassInterface(ClassInterfaceType.None), Guid("75df1296-da5a-4d9f-b7c7-c77d62fad4af"), ProgId("zalreTec.abaZkBerVersArtItDP"), ComDefaultInterface(GetType(zalreTec._abaZkBerVersArtItDP))> _
Public Class ZusatzkostenBereicheVersandartenItemDataprovider
    Implements zalreTec.abaZkBerVersArtItDP


#Region "Fields"

    Private _realObject As NSDataAcss.ZusatzkostenBereicheVersandartenItemData

#End Region


#Region "Constructor"

    Public Sub New()

    End Sub

    Public Sub New(ByVal realObject As NSDataAcss.ZusatzkostenBereicheVersandartenItemData)
        _realObject = realObject
    End Sub

#End Region


#Region "Public properties"

    Public Function GetRealObject() As NSDataAcss.ZusatzkostenBereicheVersandartenItemData
        Return _realObject
    End Function

#End Region


#Region "zalreTec.abaZkBerVersArtItDP Member"

    Public Sub DeleteItem(ByVal man As OLSysIInterop90.Mandant, ByVal id As Integer) Implements zalreTec.abaZkBerVersArtItDP.DeleteItem
        ' The Mandant must be a Sagede.OfficeLine.Interop90.Mandant; another implementation raises
        ' InvalidCastException, and Nothing fails at GetRealObject.
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        NSDataAcss.ZusatzkostenBereicheVersandartenItemData.Delete(mandantEngine, id)
    End Sub

    Public Function LoadItem(ByVal man As OLSysIInterop90.Mandant, ByVal id As Integer) As zalreTec.abaZkBerVersArtItem Implements zalreTec.abaZkBerVersArtItDP.LoadItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        Dim typeItem As NSEntit.ZusatzkostenBereicheVersandartenItem = NSDataAcss.ZusatzkostenBereicheVersandartenItemData.Get(mandantEngine, id)
        ' When Get finds no record, the caller receives Nothing instead of a wrapper around an
        ' empty entity.
        If (typeItem Is Nothing) Then
            Return Nothing
        Else
            Return New ZusatzkostenBereicheVersandartenItem(typeItem)
        End If
    End Function

    Public Sub SaveItem(ByVal man As OLSysIInterop90.Mandant, ByVal item As zalreTec.abaZkBerVersArtItem) Implements zalreTec.abaZkBerVersArtItDP.SaveItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        ' The item must be this assembly's ZusatzkostenBereicheVersandartenItem, because only that
        ' class provides the entity that Save receives; other abaZkBerVersArtItem implementations
        ' fail the cast.
        NSDataAcss.ZusatzkostenBereicheVersandartenItemData.Save(mandantEngine, DirectCast(item, ZusatzkostenBereicheVersandartenItem).GetRealObject())
    End Sub

#End Region

End Class
