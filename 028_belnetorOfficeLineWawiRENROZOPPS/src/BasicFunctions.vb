' Gives COM clients a set of production-feedback routines for stock history, storage locations,
' article feedbacks and production order quantities. Each method takes Office Line interop
' interface objects and casts them to the interop wrapper classes from the Sagede Interop90
' namespaces. It then calls GetRealObject to get the .NET objects and hands them to a shared
' member of the belnetor BasicFunctions type or of SqlPps. Callers must therefore pass those
' interop wrapper classes, because any other implementation of the interfaces fails the casts.
Imports System.Runtime.InteropServices.Marshal
Imports brileVo
Imports OLPpsIFa90
Imports OLPpsIRueck90
Imports OLSysIInterop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90
Imports Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90
Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Wawi.LagerEngine

<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.BasicFunctions")>
<ComDefaultInterface(GetType(brileVo._BasicFunctions))>
<Guid("0c7b71e9-989e-4a67-b50c-66b552a3691b")>
Public Class BasicFunctions
    Implements brileVo.BasicFunctions


    ''' <summary>
    ''' Held only for GetRealObject. The methods below call shared members and do not go through it.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions


    Public Sub New()

        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions()

    End Sub


    Public Sub New(realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions)

        MyBase.New()
        _realObject = realObject

    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions
        Return _realObject
    End Function

    ''' <summary>
    ''' oMan and oFa must be the Sagede interop wrapper classes, because each CType cast throws
    ''' InvalidCastException for any other implementation.
    ''' </summary>
    Public Sub SetLagerplatzEntnahme(oMan As OLSysIInterop90.Mandant, oFa As OLPpsIFa90.FaBeleg, lLagerplatzID As Integer) Implements brileVo.BasicFunctions.SetLagerplatzEntnahme
        belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions.SetLagerplatzEntnahme(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oFa, Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90.FaBeleg).GetRealObject, lLagerplatzID)
    End Sub

    Public Sub SaveLagerbestaendeHistorisch(oMan As OLSysIInterop90.Mandant) Implements brileVo.BasicFunctions.SaveLagerbestaendeHistorisch
        belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions.SaveLagerbestaendeHistorisch(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject)
    End Sub

    Public Function GetArtikelRueckmeldung(oRM As OLPpsIRueck90.Rueckmeldung, oArtRM As brileVo.ArtikelRueckmeldung) As brileVo.ArtikelRueckmeldung Implements brileVo.BasicFunctions.GetArtikelRueckmeldung
        ' The underlying result is wrapped without a Nothing check. If the shared method returns
        ' Nothing, COM receives a wrapper around Nothing rather than Nothing, unlike
        ' FaBelegManager's methods.
        Return New ArtikelRueckmeldung(belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions.GetArtikelRueckmeldung(CType(oRM, Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).GetRealObject, CType(oArtRM, ArtikelRueckmeldung).GetRealObject()))
    End Function

    Public Sub LagerbestaendHistSave(oMan As OLSysIInterop90.Mandant, oRM As OLPpsIRueck90.Rueckmeldung) Implements brileVo.BasicFunctions.LagerbestaendHistSave
        ' Builds the save command from SqlPps and runs it at once with ExecuteNonQuery, discarding
        ' the affected row count.
        SqlPps.LagerbestaendeHistorischBuchungSaveCommand(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, CType(oRM, Sagede.OfficeLine.Pps.RueckmeldungEngine.Interop90.Rueckmeldung).GetRealObject).ExecuteNonQuery()
    End Sub

    Public Sub ResetGesamtFmKennzeichen(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer) Implements brileVo.BasicFunctions.ResetGesamtFmKennzeichen
        belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions.ResetGesamtFmKennzeichen(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lFaBelID)
    End Sub

    Public Sub UebernahmeIFAuftraegeInFaBelege(oMan As OLSysIInterop90.Mandant, sArtikelnummerVon As String, sArtikelnummerBis As String, dtLieferdatumVon As Date, dtLieferdatumBis As Date, bNurArtikelMitRessListe As Boolean) Implements brileVo.BasicFunctions.UebernahmeIFAuftraegeInFaBelege
        COMInteropHelper.HandleString(sArtikelnummerVon)
        COMInteropHelper.HandleString(sArtikelnummerBis)
        belnetor.OfficeLine.Wawi.RENROZO.PPS.BasicFunctions.UebernahmeIFAuftraegeInFaBelege(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, sArtikelnummerVon, sArtikelnummerBis, dtLieferdatumVon, dtLieferdatumBis, bNurArtikelMitRessListe)
    End Sub

    Public Sub UpdateFaIstMengeGesamtFM(oMan As OLSysIInterop90.Mandant, lFaBelId As Integer, cMenge As Decimal) Implements brileVo.BasicFunctions.UpdateFaIstMengeGesamtFM
        ' Calls the SqlPps update directly instead of going through the BasicFunctions type.
        SqlPps.UpdateFaIstMengeGesamtFM(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lFaBelId, cMenge)
    End Sub

End Class
