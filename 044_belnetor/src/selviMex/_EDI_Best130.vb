Imports System.Xml.Serialization
Imports System.Runtime.InteropServices
Namespace selviMex
''' <summary>
''' Shipping and delivery header of an order: transport type, means of transport, carrier, delivery
''' terms and place of delivery. It also carries an error number and the original error text from a
''' check. The Guid, every DispId and the declaration order must match the COM server, because this
''' dual interface binds early-bound calls by slot. Only UserProperties is numbered out of the
''' descending run, so new members need numbers that are free here and on the server. The length
''' limits named in the member notes (1, 20, 30, 40 and 50 characters) are not enforced by this
''' declaration.
''' </summary>
<ComImport(), Guid("B231BE72-4E2A-4E33-8CEC-49D8C38660E1")> Public Interface _EDI_Best130

    ''' <summary>
    ''' Clear has its own DispId, distinct from the property numbers below. It stays first, so the
    ''' accessors that follow keep their slots.
    ''' </summary>
    <DispId(1610809359)> Sub Clear()

    '''<member name="P:BE_BEFOERDERNR">Beförderungsnummer dieser wir in der sendung (best130) übertragen und in der Übertragung mitversandt. Siehe D:\VSS_ROOT\OfficeLine\Netlink EDIFACT.NET\V3_0\based\Sub_Edifact_Avalog_in.vb linie 1488 Segment 7507 korrispondiert mit dem feld 81 in der Sendung Tabelle </member>
    <DispId(1745027086)> Property BE_BEFOERDERNR() As String

    '''<member name="P:BE_TRANSARTCODE">Code für Ubertragungsart (1), VDA Wert der in best130 Übertragen wird. wird im Kopf der Textdatei in der Übertragung mit versandt Siehe D:\VSS_ROOT\OfficeLine\Netlink EDIFACT.NET\V3_0\based\klsBestellungen10\EDI_Best130.cls line 727 </member>
    <DispId(1745027085)> Property BE_TRANSARTCODE() As String

    '''<member name="P:BE_TRANSARTBEZ">Bezeichnung für Ubertragungsart wird im Kopf der Textdatei,der Übertragung mitversandt. Siehe D:\VSS_ROOT\OfficeLine\Netlink EDIFACT.NET\V3_0\based\Sub_Edifact_Avalog_in.vb linie 1483 Segment 7511 die es habst auf 30 Kurzeichen beschnitten wird. korrispondiert mit dem feld 70 in der Sendung Tabelle </member>
    <DispId(1745027084)> Property BE_TRANSARTBEZ() As String

    '''<member name="P:BE_TRANSMITTELCOD">Code für Transportmittel (2), VDA Wert der in best130 Übertragen wird.(Tabelle 67 best130), auf 1 Stelle begrenzt. wird im Kopf der Textdatei,der Übertragung mitversandt. korrispondiert mit dem feld 76 in der Sendung Tabelle </member>
    <DispId(1745027083)> Property BE_TRANSMITTELCOD() As String

    '''<member name="P:BE_TRANSMITTEL">Bezeichnung für Tansportmittel (2) wird im Kopf der Textdatei,der Übertragung mitversandt. auf 30 Stellen begrenzt. Siehe D:\VSS_ROOT\OfficeLine\Netlink EDIFACT.NET\V3_0\based\klsBestellungen10\EDI_Best130.cls line 734  korrispondiert mit dem feld 77 in der Sendung Tabelle </member>
    <DispId(1745027082)> Property BE_TRANSMITTEL() As String

    '''<member name="P:BE_FRACHTFUEHID">Identifikation für Frachtführer (5), VDA Wert der in best130 Übertragen wird.(in header D:\VSS_ROOT\OfficeLine\Netlink EDIFACT.NET\V3_0\based\klsBestellungen10\EDI_Best130.cls line 741), auf 20 stellen nach links geschnitten. korrispondiert mit dem feld 78 in der Sendung Tabelle </member>
    <DispId(1745027081)> Property BE_FRACHTFUEHID() As String

    '''<member name="P:BE_FRACHTFUEHNAME">Bezeichnung Frachtführer (5), VDA Wert der in best130 Übertragen wird.wird im Kopf der Textdatei,der Übertragung mitversandt. auf 40 Kurzeichn nach Links gekürtzt korrispondiert mit dem feld 79 in der Sendung Tabelle </member>
    <DispId(1745027080)> Property BE_FRACHTFUEHNAME() As String

    '''<member name="P:BE_LIEFERTRANSCO">Lieferbedingung Code "inscodevalue" </member>
    <DispId(1745027079)> Property BE_LIEFERTRANSCO() As String

    '''<member name="P:BE_LIEFTRANSBED1">Lieferbedingung 1 wird im Kopf der Textdatei,der Übertragung mitversandt. (nach links bis 20 Kurzzeichen gekürtzt. Siehe D:\VSS_ROOT\OfficeLine\Netlink EDIFACT.NET\V3_0\based\Edifact Time Stemp\Sub_Edifact_Avalog_in.vb linie 1441)  </member>
    <DispId(1745027078)> Property BE_LIEFTRANSBED1() As String

    '''<member name="P:BE_LIEFTRANSBED2">Lieferbedingung 2 wird im Kopf der Textdatei,der Übertragung mitversandt. (nach links bis 20 Kurzzeichen gekürtzt. Siehe D:\VSS_ROOT\OfficeLine\Netlink EDIFACT.NET\V3_0\based\Edifact Time Stemp\Sub_Edifact_Avalog_in.vb linie 1448)  </member>
    <DispId(1745027077)> Property BE_LIEFTRANSBED2() As String

    '''<member name="P:BE_LIEFERTRANSBZ">Bezeichnung der Lieferbedingung siehe D:\VSS_ROOT\OfficeLine\Netlink EDIFACT.NET\V3_0\based\klsBestellungen10\EDI_Best130.cls line 726 es wird auf 50 Kurzeichen Links abgeschitten. </member>
    <DispId(1745027076)> Property BE_LIEFERTRANSBZ() As String

    '''<member name="P:BE_LIEFERORTID">Identifikation Lieferummer Code "inscodevalue" </member>
    <DispId(1745027075)> Property BE_LIEFERORTID() As String

    '''<member name="P:BE_LIEFERORT">Empfangsort </member>
    <DispId(1745027074)> Property BE_LIEFERORT() As String

    '''<member name="P:BE_Fehlernummer">Fehlernummer aus Check </member>
    <DispId(1745027073)> Property BE_Fehlernummer() As Int32

    '''<member name="P:BE_FehlerText"> orginaler Fehlertext </member>
    <DispId(1745027072)> Property BE_FehlerText() As String

    '' Custom Properties
    '''<member name="P:UserProperties">Auflisting von internen Feldern</member>
    <DispId(1745027089)> Property UserProperties() As OLSysIInterop90.UserPropertyCollection

End Interface
End Namespace
