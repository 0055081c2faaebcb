' Exposes to COM the part of an article feedback that belongs to one production order, identified
' by FaBelID, by forwarding each property to a wrapped belnetor ArtikelRueckmeldungFa. A client
' creates the object by ProgId and then calls Initialize with the parent feedback and the order
' ID, which replaces the wrapped object. The first region holds the order-level values. Only the
' manual selection flag and the feedback quantity MengeRM can be written there, beside read-only
' planned and actual quantities. The second region adds article data for multi-level bill of
' materials explosions.
Imports System
Imports System.Runtime.InteropServices

Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90
Imports brileVo
Imports Sagede.Core.Tools

<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.ArtikelRueckmeldungFa")>
<ComDefaultInterface(GetType(brileVo._ArtikelRueckmeldungFa))>
<Guid("460b2617-b89c-4bba-9e88-ec3743295487")>
Public Class ArtikelRueckmeldungFa
    Implements brileVo.ArtikelRueckmeldungFa


    ''' <summary>
    ''' Backing object for all properties. Initialize replaces it.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFa


    Public Sub New()

        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFa()

    End Sub


    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFa)

        MyBase.New()
        _realObject = realObject

    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFa
        Return _realObject
    End Function

#Region "Artikel-Rückmeldung aus Fertigungsauftragsverwaltung heraus"

    Public Property AuswahlManuell() As Boolean Implements brileVo.ArtikelRueckmeldungFa.AuswahlManuell
        Get
            Return _realObject.AuswahlManuell
        End Get

        Set(value As Boolean)
            _realObject.AuswahlManuell = value
        End Set
    End Property

    Public ReadOnly Property FaBelID As Integer Implements brileVo.ArtikelRueckmeldungFa.FaBelID
        Get
            Return _realObject.FaBelID
        End Get
    End Property

    Public ReadOnly Property Istmenge() As Decimal Implements brileVo.ArtikelRueckmeldungFa.Istmenge
        Get
            ' The COM name Istmenge maps to the underlying IstMenge property.
            Return _realObject.IstMenge
        End Get
    End Property

    Public ReadOnly Property Fertigungsmenge() As Decimal Implements brileVo.ArtikelRueckmeldungFa.Fertigungsmenge
        Get
            Return _realObject.Fertigungsmenge
        End Get

    End Property

    ''' <summary>
    ''' The cast requires this assembly's ArtikelRueckmeldung class. Values set before this call,
    ''' such as MengeRM or AuswahlManuell, are lost with the discarded default object. FaBelID can
    ''' only be fixed here, because the property is read-only.
    ''' </summary>
    Public Sub Initialize(ByVal Parent As brileVo.ArtikelRueckmeldung, ByVal FaBelID As Integer) Implements brileVo.ArtikelRueckmeldungFa.Initialize
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.ArtikelRueckmeldungFa(CType(Parent, ArtikelRueckmeldung).GetRealObject, FaBelID)
    End Sub

    Public Property MengeRM() As Decimal Implements brileVo.ArtikelRueckmeldungFa.MengeRM
        Get
            Return _realObject.MengeRM
        End Get
        Set(ByVal Value As Decimal)
            ' The quantity is passed to the underlying object without checks here.
            _realObject.MengeRM = Value
        End Set
    End Property

    Public ReadOnly Property Parent As brileVo.ArtikelRueckmeldung Implements brileVo.ArtikelRueckmeldungFa.Parent
        Get
            ' Each read builds a new parent wrapper.
            Return New ArtikelRueckmeldung(_realObject.Parent)
        End Get
    End Property


    Public ReadOnly Property PosType As Integer Implements brileVo.ArtikelRueckmeldungFa.PosType
        Get
            Return _realObject.PosType
        End Get
    End Property

#End Region


#Region "Multi Level BOM Explosions"

    Public ReadOnly Property Artikelnummer As String Implements brileVo.ArtikelRueckmeldungFa.Artikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property

    Public ReadOnly Property Matchcode As String Implements brileVo.ArtikelRueckmeldungFa.Matchcode
        Get
            Return _realObject.Matchcode
        End Get
    End Property

    ''' <summary>
    ''' The total is passed through from the underlying object exactly as it holds it.
    ''' </summary>
    Public ReadOnly Property MengeRmMaterialGesamt As Decimal Implements brileVo.ArtikelRueckmeldungFa.MengeRmMaterialGesamt
        Get
            Return _realObject.MengeRmMaterialGesamt
        End Get
    End Property

#End Region

End Class
