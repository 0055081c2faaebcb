Imports System.Xml.Serialization
Imports System.Runtime.InteropServices


Namespace selviMex
''' <summary>
''' Surcharge or discount line of an order header with its tax rate, as exposed by the COM server.
''' The Guid identifies this interface to that server and must not change. No InterfaceType is
''' given, so the interface is dual: calls bind by declaration order as well as by DispId. Adding,
''' removing or reordering members here breaks callers unless the COM side changes the same way.
''' </summary>
<ComImport(), Guid("FF7DEE31-9E22-49FA-96D6-390AB6CCE127")> Public Interface _EDI_Best190
    ''' <summary>
    ''' Clear is declared first, so it takes the first slot after the IDispatch methods. Moving it
    ''' shifts every property accessor below it.
    ''' </summary>
    <DispId(1610809352)> Sub Clear()
    '''<member name="P:Best190_ABZUKEY">Textschlüssel BGB</member>
    <DispId(1745027079)> Property Best190_ABZUKEY() As String
    '''<member name="P:Best190_ABZUCODE">Esatzcodefür den Textschlüssel BGB</member>
    <DispId(1745027078)> Property Best190_ABZUCODE() As String
    '''<member name="P:Best190_KALKSTUFE">Kalkulationsstufe am Artikelkopf. Hier wird die Kalkulationsstufe aus der Kalkulationsstufen-Gruppe zu Rabatte grel (9998) angegeben</member>
    <DispId(1745027077)> Property Best190_KALKSTUFE() As String
    '''<member name="P:Best190_ABZUPROZ">Zu- Abschlagsprozentsatz gerundet am Artikelkopf</member>
    <DispId(1745027076)> Property Best190_ABZUPROZ() As Double
    '''<member name="P:Best190_ABZUBETRAG">Zu-Abschlagsbetrag gerundet am Artikelkopf</member>
    <DispId(1745027075)> Property Best190_ABZUBETRAG() As Double
    '''<member name="P:Best190_ABZUTEXT1">Text zur Zu-Abschlag am Artikelkopf (Links, 35 Stellen)</member>
    <DispId(1745027074)> Property Best190_ABZUTEXT1() As String
    '''<member name="P:Best190_MWSTSATZ">Mehrwertsteuersatz</member>
    <DispId(1745027073)> Property Best190_MWSTSATZ() As Double

    '''<member name="P:Best190_lfNr">interner Key zum Koppeln mit Best20, falls diese noch nicht existiert ist dieser Wert immer 0 </member>
    <DispId(1745027072)> Property Best190_lfNr() As Int32

    '' Custom Properties
    '''<member name="P:UserProperties">Auflisting von internen Feldern</member>
    <DispId(1745027082)> Property UserProperties() As OLSysIInterop90.UserPropertyCollection

End Interface
'
'Collection
'EDI_Best190Col
'
<ComImport(), Guid("0A9E6CC5-74A2-49A1-97C1-E2F5FB0E42BC")> Public Interface _EDI_Best190Col
    '''<member name="M:Add(bestx As EDI_Best190)">Methode zum hinzufügen eines neuen EDI_Best190 Objects</member>
    <DispId(1610809345)> Sub Add(ByRef bestx As EDI_Best190)
    '''<member name="M:Remove(Index As Integer)">Methode zum löschen eins bestimmten EDI_Best190  Objectes</member>
    <DispId(1610809346)> Sub Remove(ByVal lIndex As Int32)
    '''<member name="M:Count()">Methode gibt anzahl der Objekte zurück</member>
    <DispId(1610809347)> Function Count() As Int32
    '''<member name="P:Item(Index As Integer)">Property den Index des zugehörigen EDI_Best190 Objectes.</member>
    <DispId(1745027072)> Default ReadOnly Property Item(ByVal Index As Int32) As EDI_Best190
    '''<member name="M:Clear()">Methode löscht alle EDI_Best190 Object aus der Collection</member>
    <DispId(1610809348)> Sub Clear()
    '''<member name="M:NewEnum()">Aufzählung der einzelnen EDI_Best190 Objecte</member>
    <DispId(1610809349)> Function NewEnum() As <MarshalAs(UnmanagedType.IUnknown)> System.Object
End Interface
End Namespace
