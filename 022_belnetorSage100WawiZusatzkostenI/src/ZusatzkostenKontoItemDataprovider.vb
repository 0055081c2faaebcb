' Deletes, loads and saves ZusatzkostenKontoItem records for a Mandant through shared methods of
' DataAccess.ZusatzkostenKontoItemData. Each method unwraps the COM Mandant to its engine object
' first. Load and Save convert between the entity and the COM wrapper ZusatzkostenKontoItem.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

Imports Sagede.OfficeLine
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Engine

<Guid("4d4b2e48-343a-4849-a9b2-04a56c20e075"), ProgId("zalreTec.abaZkKtoItemDP"), ComDefaultInterface(GetType(zalreTec._abaZkKtoItemDP)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKontoItemDataprovider
    Implements zalreTec.abaZkKtoItemDP

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' The methods below never use this field, and it is Nothing after the parameterless
    ''' constructor.
    ''' </summary>
    Private _realObject As ZusatzkostenKontoItemData

    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As ZusatzkostenKontoItemData)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As ZusatzkostenKontoItemData
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"

    Public Sub DeleteKontoItem(man As OLSysIInterop90.Mandant, id As Integer) Implements zalreTec._abaZkKtoItemDP.DeleteKontoItem
        ' Throws InvalidCastException unless man is the Interop90.Mandant implementation. Nothing
        ' makes the GetRealObject call fail.
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        DataAccess.ZusatzkostenKontoItemData.Delete(mandantEngine, id)
    End Sub

    Public Function LoadKontoItem(man As OLSysIInterop90.Mandant, id As Integer) As zalreTec.abaZkKtoItem Implements zalreTec._abaZkKtoItemDP.LoadKontoItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        Dim returnObj As Entities.ZusatzkostenKontoItem = DataAccess.ZusatzkostenKontoItemData.Get(mandantEngine, id)
        ' Returns Nothing when no record was found, so the caller never gets a wrapper around
        ' Nothing.
        If returnObj Is Nothing Then Return Nothing
        Return New ZusatzkostenKontoItem(returnObj)
    End Function

    Public Sub SaveKontoItem(man As OLSysIInterop90.Mandant, kontoItem As zalreTec.abaZkKtoItem) Implements zalreTec._abaZkKtoItemDP.SaveKontoItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        ' The cast requires a ZusatzkostenKontoItem from this assembly. Any other implementation
        ' of the interface throws InvalidCastException.
        DataAccess.ZusatzkostenKontoItemData.Save(mandantEngine, CType(kontoItem, ZusatzkostenKontoItem).GetRealObject)
    End Sub

#End Region

End Class
