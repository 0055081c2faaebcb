Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

Imports Sagede.Core.Tools
Imports Sagede.OfficeLine
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Engine

''' <summary>
''' COM data provider for zone price lists. It calls the Shared methods of
''' DataAccess.ZusatzkostenKreditorZonenPreislistenItemData and never reads _realObject.
''' </summary>
<Guid("d8fe63da-9d0c-43f9-9788-b9210a5e6754"), ProgId("zalreTec.abaZkKredZonenPrLDP"), ComDefaultInterface(GetType(zalreTec._abaZkKredZonenPrLDP)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKreditorZonenPreislistenItemDataprovider
    Implements zalreTec.abaZkKredZonenPrLDP

#Region "Membervariables and Constructors"
    Private _realObject As ZusatzkostenKreditorZonenPreislistenItemData

    ''' <summary>
    ''' Leaves _realObject Nothing, so GetRealObject returns Nothing.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As ZusatzkostenKreditorZonenPreislistenItemData)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As ZusatzkostenKreditorZonenPreislistenItemData
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"

    ''' <summary>
    ''' löscht eine Preisliste eines Mandanten über die id.
    ''' Durch einen Trigger werden auch die enthaltenen Preislistenpositionen gelöscht.
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="id">Id</param>
    Public Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer) Implements zalreTec._abaZkKredZonenPrLDP.DeleteItem
        ' Only the platform's Interop90.Mandant survives this cast; other implementations
        ' raise InvalidCastException.
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        DataAccess.ZusatzkostenKreditorZonenPreislistenItemData.Delete(mandantEngine, id)
    End Sub

    ''' <summary>
    ''' lädt einen Preisliste eines Mandanten über die lID
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="id">Id</param>
    ''' <returns>ZusatzkostenKreditorZonenPrLItm</returns>
    Public Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As zalreTec.abaZkKredZonenPrLItm Implements zalreTec._abaZkKredZonenPrLDP.LoadItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        Dim returnObj As Entities.ZusatzkostenKreditorZonenPreislistenItem = DataAccess.ZusatzkostenKreditorZonenPreislistenItemData.Get(mandantEngine, id)
        ' Returns Nothing for an unknown id instead of an empty price list.
        If returnObj Is Nothing Then Return Nothing
        Return New ZusatzkostenKreditorZonenPreislistenItem(returnObj)
    End Function

    ''' <summary>
    ''' speichert eine Preisliste in die Datenbank eines Mandanten
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="item">ZusatzkostenKreditorZonenPrLItm</param>
    Public Sub SaveItem(man As OLSysIInterop90.Mandant, item As zalreTec.abaZkKredZonenPrLItm) Implements zalreTec._abaZkKredZonenPrLDP.SaveItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        ' Saving requires an item created by this library's
        ' ZusatzkostenKreditorZonenPreislistenItem; other implementations fail the cast.
        DataAccess.ZusatzkostenKreditorZonenPreislistenItemData.Save(mandantEngine, CType(item, ZusatzkostenKreditorZonenPreislistenItem).GetRealObject)
    End Sub

    ''' <summary>
    ''' Kopiert eine existierende Preisliste unter einer neuen Id, Bezeichnung und mit neuem Datum
    ''' und fügt sie in die DB ein. Die zugehörigen Preislistenposition werden ebenfalls kopiert.
    ''' </summary>
    ''' <returns>Id der neuen Preisliste</returns>
    Public Function CopyPreisliste(man As OLSysIInterop90.Mandant, id As Integer, bezeichnungNeu As String) As Integer Implements zalreTec._abaZkKredZonenPrLDP.CopyPreisliste
        ' The new name goes through COMInteropHelper.HandleString before the copy, as with
        ' every string setter in this library.
        COMInteropHelper.HandleString(bezeichnungNeu)
        ' The company cast happens inline, so a foreign Mandant implementation fails before
        ' anything is copied. The returned id is whatever the data layer assigns.
        Return DataAccess.ZusatzkostenKreditorZonenPreislistenItemData.CopyPreisliste(CType(man, Interop90.Mandant).GetRealObject, id, bezeichnungNeu)
    End Function

#End Region

End Class
