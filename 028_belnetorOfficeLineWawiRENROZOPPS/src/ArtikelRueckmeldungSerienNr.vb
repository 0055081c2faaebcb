' Exposes one serial-number line of an article feedback to COM by forwarding each property to a
' wrapped belnetor ArtikelRueckmeldungSerienNr. It follows the same pattern as the batch wrapper.
' The parameterless constructor used for ProgId creation makes a default object, and Initialize
' with the parent feedback and the serial number replaces it. Stock and quantity values are
' exposed as Short, and only BestandNeu is writable.
Imports System
Imports System.Runtime.InteropServices

Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90
Imports brileVo
Imports Sagede.Core.Tools

<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.ArtikelRueckmeldungSn")>
<ComDefaultInterface(GetType(brileVo._ArtikelRueckmeldungSn))>
<Guid("551EFA1A-4D7A-462E-A624-7A3F80A12288")>
Public Class ArtikelRueckmeldungSerienNr
    Implements ArtikelRueckmeldungSn


    ''' <summary>
    ''' Backing object for every property. Initialize swaps it out.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSerienNr


    Public Sub New()

        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSerienNr()

    End Sub


    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSerienNr)

        MyBase.New()
        _realObject = realObject

    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSerienNr

        Return _realObject

    End Function

    Public ReadOnly Property Parent As brileVo.ArtikelRueckmeldung Implements ArtikelRueckmeldungSn.Parent
        Get
            ' Every read creates a new wrapper around the underlying parent.
            Return New ArtikelRueckmeldung(_realObject.Parent)
        End Get
    End Property

    Public ReadOnly Property PosType As Integer Implements ArtikelRueckmeldungSn.PosType
        Get
            Return _realObject.PosType
        End Get
    End Property

    ''' <summary>
    ''' The value is exposed as Short. If the underlying property has a wider type, values outside
    ''' -32768 to 32767 raise OverflowException on conversion.
    ''' </summary>
    Public ReadOnly Property BestandAktuell As Short Implements ArtikelRueckmeldungSn.BestandAktuell
        Get
            Return _realObject.BestandAktuell
        End Get
    End Property


    ''' <summary>Aktueller Lagerbestand (vor der Rückmeldung)</summary>
    Public ReadOnly Property BestandAlt As Short Implements ArtikelRueckmeldungSn.BestandAlt
        Get
            Return _realObject.BestandAlt
        End Get
    End Property

    ''' <summary>
    ''' Aktueller Lagerbestand basierend auf Rückmeldungen aus offenen Fertigungsaufträgen
    ''' </summary>
    ''' <value>Aktueller Lagerbestand</value>
    Public ReadOnly Property BestandAltBerechnet As Short Implements ArtikelRueckmeldungSn.BestandAltBerechnet
        Get
            Return _realObject.BestandAltBerechnet
        End Get
    End Property

    Public Property BestandNeu As Short Implements ArtikelRueckmeldungSn.BestandNeu
        Get
            Return _realObject.BestandNeu
        End Get

        Set(value As Short)
            ' The value is handed to the underlying object without any check here.
            _realObject.BestandNeu = value
        End Set
    End Property

    Public ReadOnly Property SerienNr As String Implements ArtikelRueckmeldungSn.SerienNr
        Get
            Return _realObject.SerienNr
        End Get
    End Property

    ''' <summary>
    ''' Parent must be this assembly's ArtikelRueckmeldung class for the CType cast to succeed. A
    ''' BestandNeu set before this call is lost with the replaced object.
    ''' </summary>
    Public Sub Initialize(ByVal Parent As brileVo.ArtikelRueckmeldung, ByVal SerienNr As String) Implements ArtikelRueckmeldungSn.Initialize
        COMInteropHelper.HandleString(SerienNr)
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungSerienNr(CType(Parent, ArtikelRueckmeldung).GetRealObject, SerienNr)
    End Sub

    Public ReadOnly Property MengeBasisRM As Short Implements ArtikelRueckmeldungSn.MengeBasisRM
        Get
            Return _realObject.MengeBasisRM
        End Get
    End Property

End Class
