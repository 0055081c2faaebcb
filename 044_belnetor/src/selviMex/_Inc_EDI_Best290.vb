Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Namespace selviMex
''' <summary>
''' This has the same member layout as _EDI_Best190, but with its own Guid and with PosNr instead of
''' lfNr as the coupling key. Keep the Guid, the DispIds and the declaration order in step with the
''' COM server. This dual interface resolves early-bound calls by slot position, so a reordered
''' member reaches the wrong accessor.
''' </summary>
<ComImport(), Guid("F578341A-F051-4015-8D14-BCA00B89725F")> Public Interface _EDI_Best290
    ''' <summary>
    ''' DispIds are scoped per interface, so this Clear may share its number with the one on
    ''' _EDI_Best190. Its position still fixes the vtable slot of every member below it.
    ''' </summary>
    <DispId(1610809352)> Sub Clear()
    '''<member name="P:Best290_ABZUKEY">Textschlüssel BGB</member>
    <DispId(1745027079)> Property Best290_ABZUKEY() As String
    '''<member name="P:Best290_ABZUCODE">Esatzcodefür den Textschlüssel BGB</member>
    <DispId(1745027078)> Property Best290_ABZUCODE() As String
    '''<member name="P:Best290_KALKSTUFE">Kalkulationsstufe am Artikelkopf. Hier wird die Kalkulationsstufe aus der Kalkulationsstufen-Gruppe zu Rabatte grel (9998) angegeben</member>
    <DispId(1745027077)> Property Best290_KALKSTUFE() As String
    '''<member name="P:Best290_ABZUPROZ">Zu- Abschlagsprozentsatz gerundet am Artikelkopf</member>
    <DispId(1745027076)> Property Best290_ABZUPROZ() As Double
    '''<member name="P:Best290_ABZUBETRAG">Zu-Abschlagsbetrag gerundet am Artikelkopf</member>
    <DispId(1745027075)> Property Best290_ABZUBETRAG() As Double
    '''<member name="P:Best290_ABZUTEXT1">Text zur Zu-Abschlag am Artikelkopf (Links, 35 Stellen)</member>
    <DispId(1745027074)> Property Best290_ABZUTEXT1() As String
    '''<member name="P:Best290_MWSTSATZ">Mehrwertsteuersatz</member>
    <DispId(1745027073)> Property Best290_MWSTSATZ() As Double

    '''<member name="P:Best290_PosNr">interner Key zum Koppeln mit Best20, falls diese noch nicht existiert ist dieser Wert immer 0 </member>
    <DispId(1745027072)> Property Best290_PosNr() As Integer

    '' Custom Properties
    '''<member name="P:UserProperties">Auflisting von internen Feldern</member>
    <DispId(1745027082)> Property UserProperties() As OLSysIInterop90.UserPropertyCollection

End Interface
'
'Collection
'EDI_Best290Col
'
<ComImport(), Guid("426FFE2D-A32C-4161-A637-D2B78AC0FA0E")> Public Interface _EDI_Best290Col
    '''<member name="M:Add(bestx As EDI_Best290)">Methode zum hinzufügen eines neuen EDI_Best290 Objects</member>
    <DispId(1610809345)> Sub Add(ByRef bestx As EDI_Best290)
    '''<member name="M:Remove(Index As Integer)">Methode zum löschen eins bestimmten EDI_Best290  Objectes</member>
    <DispId(1610809346)> Sub Remove(ByVal lIndex As Int32)
    '''<member name="M:Count()">Methode gibt anzahl der Objekte zurück</member>
    <DispId(1610809347)> Function Count() As Int32
    '''<member name="P:Item(Index As Integer)">Property den Index des zugehörigen EDI_Best290 Objectes.</member>
    <DispId(1745027072)> Default ReadOnly Property Item(ByVal Index As Int32) As EDI_Best290
    '''<member name="M:Clear()">Methode löscht alle EDI_Best290 Object aus der Collection</member>
    <DispId(1610809348)> Sub Clear()
    '''<member name="M:NewEnum()">Aufzählung der einzelnen EDI_Best290 Objecte</member>
    <DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> System.Object
End Interface
End Namespace
