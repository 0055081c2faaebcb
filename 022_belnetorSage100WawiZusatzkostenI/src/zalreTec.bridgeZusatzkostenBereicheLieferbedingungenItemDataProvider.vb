' Gives COM clients delete, load and save by Integer id for Lieferbedingungen item entities. Every
' method unwraps the COM Mandant to the engine Mandant. It then calls
' DataAccess.ZusatzkostenBereicheLieferbedingungenItemData by type. Results are wrapped in a new
' ZusatzkostenBereicheLieferbedingungenItem, and items to save are unwrapped via GetRealObject.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

<ProgId("zalreTec.abaZkBerLiefBedItDP"), ClassInterface(ClassInterfaceType.None), Guid("a682be6f-682c-4a4a-91e0-cff4d6d70c7c"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._abaZkBerLiefBedItDP))> _
Public Class ZusatzkostenBereicheLieferbedingungenItemDataprovider
    Implements zalreTec.abaZkBerLiefBedItDP

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenBereicheLieferbedingungenItemData

    Public Sub New()
        MyBase.new()
    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenBereicheLieferbedingungenItemData)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.DataAccess.ZusatzkostenBereicheLieferbedingungenItemData
        Return _realObject
    End Function

    Public Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer) Implements abaZkBerLiefBedItDP.DeleteItem
        ' If man is Nothing, the GetRealObject call throws here, before Delete runs.
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
        DataAccess.ZusatzkostenBereicheLieferbedingungenItemData.Delete(mandantEngine, id)
    End Sub

    Public Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As abaZkBerLiefBedItem Implements abaZkBerLiefBedItDP.LoadItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
        ' When Get finds nothing, the method returns Nothing instead of an empty wrapper, and the
        ' caller has to test for it.
        Dim realZkItem As Entities.ZusatzkostenBereicheLieferbedingungenItem = DataAccess.ZusatzkostenBereicheLieferbedingungenItemData.Get(mandantEngine, id)
        If realZkItem Is Nothing Then
            Return Nothing
        Else
            Return New ZusatzkostenBereicheLieferbedingungenItem(realZkItem)
        End If
    End Function

    Public Sub SaveItem(man As OLSysIInterop90.Mandant, item As abaZkBerLiefBedItem) Implements abaZkBerLiefBedItDP.SaveItem
        ' The DirectCast accepts only the ZusatzkostenBereicheLieferbedingungenItem wrapper. Any
        ' other abaZkBerLiefBedItem implementation raises InvalidCastException before Save runs.
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = DirectCast(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject()
        DataAccess.ZusatzkostenBereicheLieferbedingungenItemData.Save(mandantEngine, DirectCast(item, ZusatzkostenBereicheLieferbedingungenItem).GetRealObject())
    End Sub

End Class
