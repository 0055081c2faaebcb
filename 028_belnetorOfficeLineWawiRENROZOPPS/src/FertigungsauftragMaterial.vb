' Exposes one material line of a production order to COM as read-only properties over a wrapped
' belnetor FertigungsauftragMaterial. Most properties read the wrapped object directly. Errors,
' Fertigungsmenge and Ressourcennummer first DirectCast it to the RueckmeldungEngine Rueckmeldung
' type and read that type's Errors, Menge and Artikelnummer. Those three work only when the
' wrapped object is, or derives from, that Rueckmeldung type; otherwise reading them throws
' InvalidCastException.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine
Imports System.Runtime.InteropServices
Imports brileVo

<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.rendaTroMaterial")>
<ComDefaultInterface(GetType(brileVo._rendaTroMaterial))>
<Guid("30a05632-e293-48c8-950f-f2895a318318")>
Public Class FertigungsauftragMaterial
    Implements brileVo.rendaTroMaterial

    ''' <summary>
    ''' Set once by a constructor, and no member replaces it afterwards.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterial

    Public Sub New()
        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterial()
    End Sub

    Public Sub New(realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterial)
        MyBase.New()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.FertigungsauftragMaterial
        Return _realObject
    End Function

    Public ReadOnly Property Bestand As Decimal Implements brileVo.rendaTroMaterial.Bestand
        Get
            Return _realObject.Bestand
        End Get
    End Property

    Public ReadOnly Property Bezeichnung As String Implements brileVo.rendaTroMaterial.Bezeichnung
        Get
            Return _realObject.Bezeichnung

        End Get
    End Property

    Public ReadOnly Property Errors As OLSysIInterop90.ErrorCollection Implements brileVo.rendaTroMaterial.Errors
        Get
            ' Each read builds a new ErrorCollection interop wrapper around the underlying errors.
            Return New Sagede.OfficeLine.Interop90.ErrorCollection(DirectCast(_realObject, Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung).Errors)
        End Get
    End Property

    Public ReadOnly Property Fehlmenge As Decimal Implements brileVo.rendaTroMaterial.Fehlmenge
        Get
            Return _realObject.Fehlmenge
        End Get
    End Property

    Public ReadOnly Property Fertigungsmenge As Decimal Implements brileVo.rendaTroMaterial.Fertigungsmenge
        Get
            ' The value comes from the Rueckmeldung type's Menge, reached through the cast, not
            ' from a property of the wrapped type itself.
            Return DirectCast(_realObject, Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung).Menge
        End Get
    End Property

    Public ReadOnly Property LagerplatzKurzbezeichnung As String Implements brileVo.rendaTroMaterial.LagerplatzKurzbezeichnung
        Get
            Return _realObject.Kurzbezeichnung
        End Get
    End Property


    Public ReadOnly Property Ressourcennummer As String Implements brileVo.rendaTroMaterial.Ressourcennummer
        Get
            ' The COM name Ressourcennummer maps to the Rueckmeldung type's Artikelnummer.
            Return DirectCast(_realObject, Sagede.OfficeLine.Pps.RueckmeldungEngine.Rueckmeldung).Artikelnummer
        End Get
    End Property

#Region "FarbeID"

    Public ReadOnly Property FarbeId As Integer Implements brileVo.rendaTroMaterial.FarbeId
        Get
            Return _realObject.FarbeID
        End Get
    End Property

#End Region

End Class
