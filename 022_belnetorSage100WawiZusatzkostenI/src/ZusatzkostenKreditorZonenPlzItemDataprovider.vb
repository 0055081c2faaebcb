' Deletes, loads and saves ZusatzkostenKreditorZonenPlzItem records for a Mandant through shared
' methods of DataAccess.ZusatzkostenKreditorZonenPlzItemData. Every method converts the COM
' Mandant into the engine Mandant first. Load and Save convert between the entity and the COM
' wrapper ZusatzkostenKreditorZonenPlzItem.
Imports System.Runtime.InteropServices

Imports belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

Imports Sagede.OfficeLine
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Engine

<Guid("2d483eb1-cb8c-4b43-b181-c54810f4595c"), ProgId("zalreTec.abaZkKredZonenPlzDP"), ComDefaultInterface(GetType(zalreTec._abaZkKredZonenPlzDP)), ClassInterface(ClassInterfaceType.None)> Public Class ZusatzkostenKreditorZonenPlzItemDataprovider
    Implements zalreTec.abaZkKredZonenPlzDP

#Region "Membervariables and Constructors"
    ''' <summary>
    ''' The methods below do not touch this field. It is Nothing after the parameterless
    ''' constructor, so GetRealObject returns Nothing in that case.
    ''' </summary>
    Private _realObject As ZusatzkostenKreditorZonenPlzItemData

    Public Sub New()
    End Sub

    Public Sub New(ByVal realObject As ZusatzkostenKreditorZonenPlzItemData)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' get underlying business object
    ''' </summary>
    ''' <remarks>Use with caution!</remarks>
    Public Function GetRealObject() As ZusatzkostenKreditorZonenPlzItemData
        Return _realObject
    End Function
#End Region

#Region "Properties and Methods"

    ''' <summary>
    ''' löscht einen Postleitzahlbereich eines Mandanten über die id
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="id">Id</param>
    Public Sub DeleteItem(man As OLSysIInterop90.Mandant, id As Integer) Implements zalreTec._abaZkKredZonenPlzDP.DeleteItem
        ' Only the Interop90.Mandant implementation passes this cast. Other objects throw
        ' InvalidCastException, and Nothing fails when GetRealObject is called.
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        DataAccess.ZusatzkostenKreditorZonenPlzItemData.Delete(mandantEngine, id)
    End Sub

    ''' <summary>
    ''' lädt einen Postleitzahlbereich eines Mandanten über die lID
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="id">Id</param>
    ''' <returns>ZusatzkostenKreditorZonenPlzItm</returns>
    Public Function LoadItem(man As OLSysIInterop90.Mandant, id As Integer) As zalreTec.abaZkKredZonenPlzItm Implements zalreTec._abaZkKredZonenPlzDP.LoadItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        Dim returnObj As Entities.ZusatzkostenKreditorZonenPlzItem = DataAccess.ZusatzkostenKreditorZonenPlzItemData.Get(mandantEngine, id)
        ' A record that Get does not find comes back as Nothing instead of as a wrapper around
        ' Nothing, so COM callers can test for it.
        If returnObj Is Nothing Then Return Nothing
        Return New ZusatzkostenKreditorZonenPlzItem(returnObj)
    End Function

    ''' <summary>
    ''' speichert einen Postleitzahlbereich in die Datenbank eines Mandanten
    ''' </summary>
    ''' <param name="man">Mandantenobjekt</param>
    ''' <param name="item">ZusatzkostenKreditorZonenPlzItm</param>
    Public Sub SaveItem(man As OLSysIInterop90.Mandant, item As zalreTec.abaZkKredZonenPlzItm) Implements zalreTec._abaZkKredZonenPlzDP.SaveItem
        Dim mandantEngine As Engine.Mandant = CType(man, Interop90.Mandant).GetRealObject
        ' Only a ZusatzkostenKreditorZonenPlzItem from this assembly can be saved. Any other
        ' implementation of the interface throws InvalidCastException at the cast.
        DataAccess.ZusatzkostenKreditorZonenPlzItemData.Save(mandantEngine, CType(item, ZusatzkostenKreditorZonenPlzItem).GetRealObject)
    End Sub

#End Region

End Class
