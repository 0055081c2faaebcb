' Gives COM clients load, save and delete access to Zusatzkosten Bereich records of one Mandant.
' Each method unwraps the Interop90 Mandant to its engine object and calls a shared member of
' ZusatzkostenBereichItemData. LoadItem wraps the returned entity in a ZusatzkostenBereichItem,
' and SaveItem unwraps such a wrapper again.
Imports System
Imports NSEntit = belnetor.Sage100.Wawi.Zusatzkosten.Entities
Imports NSDataAcss = belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports System.Runtime.InteropServices


<ClassInterface(ClassInterfaceType.None), Guid("b6476e6e-9890-4e9c-bdcf-3fc9cc39d856"), ProgId("zalreTec.abaZkBereichItemDP"), ComDefaultInterface(GetType(zalreTec._abaZkBereichItemDP))> _
Public Class ZusatzkostenBereichItemDataprovider
    Implements zalreTec.abaZkBereichItemDP


#Region "Fields"

    Private _realObject As NSDataAcss.ZusatzkostenBereichItemData

#End Region


#Region "Constructor"

    Public Sub New()

    End Sub

    Public Sub New(ByVal realObject As NSDataAcss.ZusatzkostenBereichItemData)
        _realObject = realObject
    End Sub

#End Region


#Region "Public properties"

    Public Function GetRealObject() As NSDataAcss.ZusatzkostenBereichItemData
        Return _realObject
    End Function

#End Region


#Region "zalreTec.abaZkBereichItemDP Member"

    Public Sub DeleteItem(ByVal man As OLSysIInterop90.Mandant, ByVal id As Integer) Implements zalreTec.abaZkBereichItemDP.DeleteItem
        ' DirectCast requires the client's Mandant to be a Sagede.OfficeLine.Interop90.Mandant;
        ' any other implementation raises InvalidCastException, and Nothing fails with a
        ' NullReferenceException at GetRealObject.
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        NSDataAcss.ZusatzkostenBereichItemData.Delete(mandantEngine, id)
    End Sub

    Public Function LoadItem(ByVal man As OLSysIInterop90.Mandant, ByVal id As Integer) As zalreTec.abaZkBereichItem Implements zalreTec.abaZkBereichItemDP.LoadItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        Dim bereichItem As NSEntit.ZusatzkostenBereichItem = NSDataAcss.ZusatzkostenBereichItemData.Get(mandantEngine, id)
        ' A missing record reaches the COM caller as Nothing rather than as an empty wrapper.
        If (bereichItem Is Nothing) Then
            Return Nothing
        Else
            Return New ZusatzkostenBereichItem(bereichItem)
        End If
    End Function

    Public Sub SaveItem(ByVal man As OLSysIInterop90.Mandant, ByVal item As zalreTec.abaZkBereichItem) Implements zalreTec.abaZkBereichItemDP.SaveItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
        ' Only items built by this assembly's ZusatzkostenBereichItem class can be saved; the cast
        ' fails for any other abaZkBereichItem implementation.
        NSDataAcss.ZusatzkostenBereichItemData.Save(mandantEngine, DirectCast(item, ZusatzkostenBereichItem).GetRealObject())
    End Sub

#End Region

End Class
