' Deletes, loads and saves ZusatzkostenKontoArtikelItem records for one Mandant. Each call goes to
' shared methods of DataAccess.ZusatzkostenKontoArtikelItemData. Every method first unwraps the
' COM Mandant into its engine Mandant. Load and Save then convert between the entity and the COM
' wrapper class ZusatzkostenKontoArtikelItem.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

Imports Sagede.OfficeLine
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Engine

<Guid("84ea5d5e-ceb0-49ca-b09b-338adf653ba0"), ProgId("zalreTec.abaZkKtoArtikelItDP"), ComDefaultInterface(GetType(zalreTec._abaZkKtoArtikelItDP)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKontoArtikelItemDataprovider
    Implements zalreTec.abaZkKtoArtikelItDP

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' None of the methods below read this field. After the parameterless constructor it stays
    ''' Nothing, so GetRealObject then returns Nothing.
    ''' </summary>
    Private _realObject As ZusatzkostenKontoArtikelItemData

    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As ZusatzkostenKontoArtikelItemData)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As ZusatzkostenKontoArtikelItemData
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"

    Public Sub DeleteKontoArtikelItem(man As OLSysIInterop90.Mandant, id As Integer) Implements zalreTec._abaZkKtoArtikelItDP.DeleteKontoArtikelItem
        ' The cast succeeds only for the Interop90.Mandant implementation, which supplies
        ' GetRealObject. Any other object throws InvalidCastException, and Nothing fails on the
        ' GetRealObject call.
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        DataAccess.ZusatzkostenKontoArtikelItemData.Delete(mandantEngine, id)
    End Sub

    Public Function LoadKontoArtikelItem(man As OLSysIInterop90.Mandant, id As Integer) As zalreTec.abaZkKtoArtikelItem Implements zalreTec._abaZkKtoArtikelItDP.LoadKontoArtikelItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        Dim returnObj As Entities.ZusatzkostenKontoArtikelItem = DataAccess.ZusatzkostenKontoArtikelItemData.Get(mandantEngine, id)
        ' A missing record comes back as Nothing rather than as a wrapper around Nothing, so a COM
        ' caller can test the result directly.
        If returnObj Is Nothing Then Return Nothing
        Return New ZusatzkostenKontoArtikelItem(returnObj)
    End Function

    Public Sub SaveKontoArtikelItem(man As OLSysIInterop90.Mandant, kontoArtikelItem As zalreTec.abaZkKtoArtikelItem) Implements zalreTec._abaZkKtoArtikelItDP.SaveKontoArtikelItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        ' Only a ZusatzkostenKontoArtikelItem from this assembly can be saved. The cast back from
        ' the interface throws InvalidCastException for any other implementation.
        DataAccess.ZusatzkostenKontoArtikelItemData.Save(mandantEngine, CType(kontoArtikelItem, ZusatzkostenKontoArtikelItem).GetRealObject)
    End Sub

#End Region

End Class
