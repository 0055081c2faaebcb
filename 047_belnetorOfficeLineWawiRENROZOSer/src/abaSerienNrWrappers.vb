Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90

''' <summary>COM wrapper of a serial number label print request.</summary>
<ProgId("abaISerienNr90.abaSerienNrDruck"), ClassInterface(ClassInterfaceType.None), Guid("0e6b2d4a-5c13-4f7e-a9d2-8b4c1f3e7a21")>
Public Class abaSerienNrDruck
    Implements abaISerienNr90.abaSerienNrDruck

    ''' <summary>
    ''' Every property of this wrapper forwards to this object on each read and never checks it for
    ''' Nothing.
    ''' </summary>
    Private ReadOnly _realObject As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruck

    ''' <summary>
    ''' Stores the given reference as it is. A Nothing argument makes every later property read
    ''' fail.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruck)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Hands back the same wrapped instance the constructor received.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruck
        Return _realObject
    End Function

    ''' <summary>
    ''' Each property reads the wrapped object at call time, so later changes to it show through
    ''' this wrapper.
    ''' </summary>
    Public ReadOnly Property lDruckID As Integer Implements abaISerienNr90.abaSerienNrDruck.lDruckID
        Get
            Return _realObject.DruckID
        End Get
    End Property

    Public ReadOnly Property sArtikelnummer As String Implements abaISerienNr90.abaSerienNrDruck.sArtikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property

    Public ReadOnly Property lAuspraegungID As Integer Implements abaISerienNr90.abaSerienNrDruck.lAuspraegungID
        Get
            Return _realObject.AuspraegungID
        End Get
    End Property

    Public ReadOnly Property sSeriennummer As String Implements abaISerienNr90.abaSerienNrDruck.sSeriennummer
        Get
            Return _realObject.Seriennummer
        End Get
    End Property

    Public ReadOnly Property sDrucker As String Implements abaISerienNr90.abaSerienNrDruck.sDrucker
        Get
            Return _realObject.Drucker
        End Get
    End Property

    Public ReadOnly Property sBericht As String Implements abaISerienNr90.abaSerienNrDruck.sBericht
        Get
            Return _realObject.Bericht
        End Get
    End Property

    Public ReadOnly Property nAnzahl As Short Implements abaISerienNr90.abaSerienNrDruck.nAnzahl
        Get
            Return _realObject.Anzahl
        End Get
    End Property

    Public ReadOnly Property bVorschau As Boolean Implements abaISerienNr90.abaSerienNrDruck.bVorschau
        Get
            Return _realObject.Vorschau
        End Get
    End Property
End Class

''' <summary>COM wrapper of the serial number label print requests.</summary>
<ProgId("abaISerienNr90.abaSerienNrDruckCol"), ClassInterface(ClassInterfaceType.None), Guid("7d3a9c1e-2b64-4e8f-b0a5-c6e1d9f24b38")>
Public Class abaSerienNrDruckCollection
    Inherits VBCollectionBase(Of abaSerienNrDruck, belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruck)
    Implements abaISerienNr90.abaSerienNrDruckCol

    ''' <summary>
    ''' Serves as the list, the enumerator source and the lookup target for the base collection.
    ''' </summary>
    Private ReadOnly _realObject As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruckCollection

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruckCollection)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruckCollection
        Return _realObject
    End Function

    Public ReadOnly Property Count As Integer Implements abaISerienNr90.abaSerienNrDruckCol.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    ''' <summary>
    ''' Overloads replaces the base Item for this Integer signature, so COM sees it under the
    ''' interface type. The call still goes through MyBase.Item.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As abaISerienNr90.abaSerienNrDruck Implements abaISerienNr90.abaSerienNrDruckCol.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Private, so it is reachable only through IEnumerable. It forwards to the base enumerator.
    ''' </summary>
    Private Function GetEnumerator2() As IEnumerator Implements IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator()
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruck
        Get
            ' The key is compared with DruckID turned into a String. For example, key "42" matches
            ' DruckID 42, but "042" does not.
            Return _realObject.Find(Function(d) CStr(d.DruckID) = key)
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealList As IList(Of belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SerienNrDruck)
        Get
            Return _realObject
        End Get
    End Property
End Class

''' <summary>COM wrapper of the serial numbers reserved for a production order's material line.</summary>
<ProgId("abaISerienNr90.abaSollSerienNrn"), ClassInterface(ClassInterfaceType.None), Guid("3f8e1b6c-a4d2-47c9-9e05-1b7d2c8a6f93")>
Public Class abaSollSeriennummern
    Inherits VBCollectionBase(Of belnetor.OfficeLine.Erweiterungen.SerienNr.Interop.SeriennummernItem, belnetor.OfficeLine.Erweiterungen.Seriennummern.SeriennummernItem)
    Implements abaISerienNr90.abaSollSerienNrn

    ''' <summary>
    ''' Filled once in the constructor and never replaced.
    ''' </summary>
    Private ReadOnly _realObject As IList(Of belnetor.OfficeLine.Erweiterungen.Seriennummern.SeriennummernItem)

    Public Sub New(ByVal realObject As IEnumerable(Of belnetor.OfficeLine.Wawi.RENROZO.Seriennummern.SeriennummernItem))
        ' ToList enumerates the source at once and keeps a separate list, so later changes to the
        ' source are not seen here. Cast throws at that point when the source is Nothing or holds
        ' an element that is not the Erweiterungen SeriennummernItem type.
        _realObject = realObject.Cast(Of belnetor.OfficeLine.Erweiterungen.Seriennummern.SeriennummernItem)().ToList()
    End Sub

    Public ReadOnly Property Count As Integer Implements abaISerienNr90.abaSollSerienNrn.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As abaISerienNrErw90.SerienNrItem Implements abaISerienNr90.abaSollSerienNrn.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Private Function GetEnumerator2() As IEnumerator Implements IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator()
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(key As String) As belnetor.OfficeLine.Erweiterungen.Seriennummern.SeriennummernItem
        Get
            ' When several items share a serial number, the first one in list order is returned.
            ' When none match, Nothing is returned.
            Return _realObject.FirstOrDefault(Function(s) s.Seriennummer = key)
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealList As IList(Of belnetor.OfficeLine.Erweiterungen.Seriennummern.SeriennummernItem)
        Get
            Return _realObject
        End Get
    End Property
End Class

''' <summary>COM wrapper of the finish reports the label helper made.</summary>
<ProgId("abaISerienNr90.abaRueckmeldungenSn"), ClassInterface(ClassInterfaceType.None), Guid("b5c2e7a9-3d18-4a6f-8e41-9f0a2d6c3b57")>
Public Class abaRueckmeldungenSn
    Inherits VBCollectionBase(Of Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung, Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung)
    Implements abaISerienNr90.abaRueckmeldungenSn

    Private ReadOnly _realObject As List(Of Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung)

    ''' <summary>
    ''' Keeps the caller's list itself, so items the caller adds or removes later show in Count,
    ''' enumeration and lookup.
    ''' </summary>
    Public Sub New(ByVal realObject As List(Of Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung))
        _realObject = realObject
    End Sub

    Public ReadOnly Property Count As Integer Implements abaISerienNr90.abaRueckmeldungenSn.Count
        Get
            Return _realObject.Count
        End Get
    End Property

    Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As OLPpsIRueck90.Rueckmeldung Implements abaISerienNr90.abaRueckmeldungenSn.Item
        Get
            Return MyBase.Item(index)
        End Get
    End Property

    Private Function GetEnumerator2() As IEnumerator Implements IEnumerable.GetEnumerator
        Return MyBase.GetEnumerator()
    End Function

    Protected Overrides ReadOnly Property GetRealEnumerator As IEnumerator
        Get
            Return _realObject.GetEnumerator()
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealItem(key As String) As Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung
        Get
            ' Like the print request lookup, Handle is turned into a String before comparing, so
            ' only its exact text form matches the key.
            Return _realObject.Find(Function(r) CStr(r.Handle) = key)
        End Get
    End Property

    Protected Overrides ReadOnly Property GetRealList As IList(Of Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung)
        Get
            Return _realObject
        End Get
    End Property
End Class
