' Deletes, loads and saves ZusatzkostenKreditorZonenItem records for a Mandant by delegating to
' shared methods of DataAccess.ZusatzkostenKreditorZonenItemData. Each method first unwraps the
' COM Mandant into the engine Mandant. Load and Save translate between the entity and the COM
' wrapper ZusatzkostenKreditorZonenItem.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

Imports Sagede.OfficeLine
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Engine

''' <summary>
''' ClassInterfaceType.None exposes only the zalreTec interfaces to COM, with _abaZkKredZonenDProv
''' as the default.
''' </summary>
<Guid("8dbbd7ad-c87c-4fa0-b5f6-5ead27a0d869"), ProgId("zalreTec.abaZkKredZonenDProv"), ComDefaultInterface(GetType(zalreTec._abaZkKredZonenDProv)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKreditorZonenItemDataprovider
    Implements zalreTec.abaZkKredZonenDProv

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' The methods below never read this field, and it remains Nothing after the parameterless
    ''' constructor, so GetRealObject returns Nothing then.
    ''' </summary>
    Private _realObject As ZusatzkostenKreditorZonenItemData

    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As ZusatzkostenKreditorZonenItemData)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As ZusatzkostenKreditorZonenItemData
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"

    ''' <summary>
    ''' löscht eine Kreditorenzone eines Mandanten über die id
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="id">Id</param>
    Public Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer) Implements zalreTec._abaZkKredZonenDProv.DeleteItem
        ' The cast needs the Interop90.Mandant implementation to reach GetRealObject. Another
        ' implementation throws InvalidCastException, and Nothing fails on the GetRealObject call.
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        DataAccess.ZusatzkostenKreditorZonenItemData.Delete(mandantEngine, id)
    End Sub

    ''' <summary>
    ''' lädt eine Kreditorenzone eines Mandanten über die lID
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="id">Id</param>
    ''' <returns>ZusatzkostenKreditorZonenItem</returns>
    Public Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As zalreTec.abaZkKredZonenItem Implements zalreTec._abaZkKredZonenDProv.LoadItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        Dim returnObj As Entities.ZusatzkostenKreditorZonenItem = DataAccess.ZusatzkostenKreditorZonenItemData.Get(mandantEngine, id)
        ' Gives back Nothing when Get finds no record instead of wrapping Nothing, so COM callers
        ' can check the result directly.
        If returnObj Is Nothing Then Return Nothing
        Return New ZusatzkostenKreditorZonenItem(returnObj)
    End Function

    ''' <summary>
    ''' speichert eine Kreditorenzone in der Datenbank eines Mandanten
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="item">ZusatzkostenKreditorZonenItem</param>
    Public Sub SaveItem(man As OLSysIInterop90.Mandant, item As zalreTec.abaZkKredZonenItem) Implements zalreTec._abaZkKredZonenDProv.SaveItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        ' The item must be a ZusatzkostenKreditorZonenItem from this assembly. The cast back from
        ' the interface throws InvalidCastException for any other implementation.
        DataAccess.ZusatzkostenKreditorZonenItemData.Save(mandantEngine, CType(item, ZusatzkostenKreditorZonenItem).GetRealObject)
    End Sub

#End Region

End Class
