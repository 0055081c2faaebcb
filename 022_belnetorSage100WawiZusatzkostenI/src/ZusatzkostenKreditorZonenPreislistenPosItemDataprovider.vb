' A COM-visible data provider that loads, saves and deletes item records for a mandant by calling
' the shared methods of the data class. On every call the interop mandant is unwrapped to its
' engine object, and items cross the COM boundary wrapped in the interop item class. None of the
' three operations reads _realObject.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports OLSysIInterop90
Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

<ProgId("zalreTec.abaZkKredZnPrLPosDP")>
<ComDefaultInterface(GetType(zalreTec._abaZkKredZnPrLPosDP))>
<Guid("baeccc71-8d80-4739-aa82-f1e2ce5c9cb6")>
<ClassInterface(ClassInterfaceType.None)>
Public Class ZusatzkostenKreditorZonenPreislistenPosItemDataprovider
    Implements abaZkKredZnPrLPosDP

    ''' <summary>
    ''' Backend Object. DONT DELETE
    ''' </summary>
    Private _realObject As ZusatzkostenKreditorZonenPreislistenPosItemData

#Region "Constructors"

    ''' <summary>
    ''' The parameterless constructor leaves _realObject as Nothing, so GetRealObject returns
    ''' Nothing unless the other constructor supplied an object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal realObject As ZusatzkostenKreditorZonenPreislistenPosItemData)
        _realObject = realObject
    End Sub

#End Region

    Public Function GetRealObject() As ZusatzkostenKreditorZonenPreislistenPosItemData

        Return _realObject

    End Function

    Public Sub DeleteItem(man As Mandant, id As System.Int32) Implements abaZkKredZnPrLPosDP.DeleteItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject

        ZusatzkostenKreditorZonenPreislistenPosItemData.Delete(mandantEngine, id)
    End Sub

    Public Function LoadItem(man As Mandant, id As System.Int32) As abaZkKredZnPrLPosItm Implements abaZkKredZnPrLPosDP.LoadItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject

        Dim temp As Entities.ZusatzkostenKreditorZonenPreislistenPosItem
        temp = ZusatzkostenKreditorZonenPreislistenPosItemData.Get(mandantEngine, id)

        ' When no record is found for the id, the COM caller gets Nothing rather than an empty
        ' wrapper.
        If temp Is Nothing Then Return Nothing

        Return New Interop.ZusatzkostenKreditorZonenPreislistenPosItem(temp)

    End Function

    Public Sub SaveItem(man As Mandant, item As abaZkKredZnPrLPosItm) Implements abaZkKredZnPrLPosDP.SaveItem
        Dim mandantEngine As Sagede.OfficeLine.Engine.Mandant = CType(man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject

        ' The item must be the interop item class from this library, because it is cast back to
        ' reach its entity; another implementation of the interface fails the cast before anything
        ' is saved.
        ZusatzkostenKreditorZonenPreislistenPosItemData.Save(mandantEngine, CType(item, ZusatzkostenKreditorZonenPreislistenPosItem).GetRealObject)
    End Sub

End Class
