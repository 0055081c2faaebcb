' Exposes one batch (Charge) line of an article feedback to COM by forwarding each property to a
' wrapped belnetor ArtikelRueckmeldungCharge held in _realObject. A COM client creates the object
' through its ProgId, which runs the parameterless constructor and makes a default wrapped object.
' The client then calls Initialize with the parent feedback and the batch, which swaps in a new
' wrapped object bound to them. Stock and quantity values are read straight through, and only
' BestandNeu can be written. Related objects such as Parent come back as fresh wrappers around the
' underlying objects.
Imports System
Imports System.Runtime.InteropServices

Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90
Imports brileVo
Imports Sagede.Core.Tools

<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.ArtikelRueckmeldungCh")>
<ComDefaultInterface(GetType(brileVo._ArtikelRueckmeldungCh))>
<Guid("205550fb-bd94-4cfb-9833-75864e50ff63")>
Public Class ArtikelRueckmeldungCharge
    Implements ArtikelRueckmeldungCh


    ''' <summary>
    ''' The single backing object that every property reads or writes directly, so it must not be
    ''' Nothing when they run. Initialize replaces it as a whole.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCharge


    Public Sub New()

        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCharge()

    End Sub


    ''' <summary>
    ''' Lets .NET code that already holds an underlying object wrap it. Only the reference is
    ''' stored, so changes made through this wrapper are seen by every other holder of that object.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCharge)

        MyBase.New()
        _realObject = realObject

    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCharge
        Return _realObject
    End Function

    Public ReadOnly Property Parent As brileVo.ArtikelRueckmeldung Implements ArtikelRueckmeldungCh.Parent
        Get
            ' Each read builds a new ArtikelRueckmeldung wrapper, so two reads give different
            ' wrapper objects. Compare their GetRealObject results rather than the wrapper
            ' references.
            Return New ArtikelRueckmeldung(_realObject.Parent)
        End Get
    End Property

    Public ReadOnly Property PosType As Integer Implements ArtikelRueckmeldungCh.PosType
        Get
            Return _realObject.PosType

        End Get
    End Property

    Public ReadOnly Property Basismengeneinheit As String Implements ArtikelRueckmeldungCh.Basismengeneinheit
        Get
            Return _realObject.Basismengeneinheit
        End Get
    End Property

    Public ReadOnly Property BestandAktuell As Decimal Implements ArtikelRueckmeldungCh.BestandAktuell
        Get
            Return _realObject.BestandAktuell
        End Get
    End Property

    ''' <summary>Aktueller Lagerbestand (vor der Rückmeldung)</summary>
    Public ReadOnly Property BestandAlt As Decimal Implements ArtikelRueckmeldungCh.BestandAlt
        Get
            Return _realObject.BestandAlt
        End Get
    End Property

    ''' <summary>
    ''' Aktueller Lagerbestand basierend auf Rückmeldungen aus offenen Fertigungsaufträgen
    ''' </summary>
    ''' <value>Aktueller Lagerbestand</value>
    Public ReadOnly Property BestandAltBerechnet As Decimal Implements ArtikelRueckmeldungCh.BestandAltBerechnet
        Get
            Return _realObject.BestandAltBerechnet
        End Get
    End Property

    Public Property BestandNeu As Decimal Implements ArtikelRueckmeldungCh.BestandNeu
        Get
            Return _realObject.BestandNeu
        End Get

        Set(value As Decimal)
            ' The value goes to the underlying object unchanged, and any checks on it are that
            ' object's own.
            _realObject.BestandNeu = value
        End Set
    End Property

    Public ReadOnly Property Charge As String Implements ArtikelRueckmeldungCh.Charge
        Get
            Return _realObject.Charge
        End Get
    End Property

    ''' <summary>
    ''' Parent must be this assembly's ArtikelRueckmeldung class, because the CType cast fails with
    ''' InvalidCastException for any other implementation of the COM interface. The object made by
    ''' the constructor is discarded, so a BestandNeu set on this wrapper before Initialize is lost.
    ''' </summary>
    Public Sub Initialize(ByVal Parent As brileVo.ArtikelRueckmeldung, ByVal Charge As String) Implements ArtikelRueckmeldungCh.Initialize
        COMInteropHelper.HandleString(Charge)
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungCharge(CType(Parent, ArtikelRueckmeldung).GetRealObject, Charge)
    End Sub

    Public ReadOnly Property MengeBasisRM As Decimal Implements ArtikelRueckmeldungCh.MengeBasisRM
        Get
            Return _realObject.MengeBasisRM
        End Get
    End Property

    Public ReadOnly Property Verfallsdatum As Date Implements ArtikelRueckmeldungCh.Verfallsdatum
        Get
            Return _realObject.Verfallsdatum
        End Get
    End Property


End Class
