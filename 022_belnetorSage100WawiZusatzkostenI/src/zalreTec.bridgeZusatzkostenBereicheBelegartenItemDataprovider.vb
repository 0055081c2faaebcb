' Gives COM clients delete, load and save by Integer id for Belegarten item entities. Each method
' first unwraps the COM Mandant to a Sagede.OfficeLine.Engine.Mandant. It then calls
' DataAccess.ZusatzkostenBereicheBelegartenItemData by type. Loaded entities are wrapped in a new
' ZusatzkostenBereicheBelegartenItem, and saved ones are unwrapped again.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

<ProgId("zalreTec.abaZkBerBelegartItDP"), ClassInterface(ClassInterfaceType.None), Guid("4b304e76-e943-49f4-8dc0-d94c0d2b83ad"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._abaZkBerBelegartItDP))> _
Public Class ZusatzkostenBereicheBelegartenItemDataprovider
    Implements zalreTec.abaZkBerBelegartItDP

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenBereicheBelegartenItemData

    Public Sub New()
        MyBase.new()
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenBereicheBelegartenItemData)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenBereicheBelegartenItemData
        Return _realObject
    End Function

    Public Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer) Implements abaZkBerBelegartItDP.DeleteItem
        ' A Nothing man fails here at GetRealObject, before the data layer is reached.
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
        DataAccess.ZusatzkostenBereicheBelegartenItemData.Delete(mandantEngine, id)
    End Sub

    ''' <summary>
    ''' A missing id yields Nothing rather than an empty wrapper, so callers must check the result
    ''' before using it.
    ''' </summary>
    Public Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkBerBelegartItem Implements abaZkBerBelegartItDP.LoadItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
        Dim realZkItem As Entities.ZusatzkostenBereicheBelegartenItem = DataAccess.ZusatzkostenBereicheBelegartenItemData.Get(mandantEngine, id)
        If realZkItem Is Nothing Then
            Return Nothing
        Else
            Return New ZusatzkostenBereicheBelegartenItem(realZkItem)
        End If
    End Function

    ''' <summary>
    ''' Only ZusatzkostenBereicheBelegartenItem wrappers pass the DirectCast; any other
    ''' abaZkBerBelegartItem raises InvalidCastException. This provider calls Save, while the
    ''' cost-type provider calls Upsert.
    ''' </summary>
    Public Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkBerBelegartItem) Implements abaZkBerBelegartItDP.SaveItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
        DataAccess.ZusatzkostenBereicheBelegartenItemData.Save(mandantEngine, DirectCast(item, ZusatzkostenBereicheBelegartenItem).GetRealObject())
    End Sub

End Class
