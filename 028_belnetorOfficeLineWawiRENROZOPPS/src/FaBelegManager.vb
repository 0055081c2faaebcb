' Lets COM clients load production order documents and prepare total feedbacks through a wrapped
' belnetor.Sage100.Integration.Pps.FaBelegManager. Each lookup unwraps the interop Mandant, asks
' the manager for the result and wraps it in the matching interop or COM class. When the manager
' returns Nothing, COM receives Nothing. Initialize replaces the manager with a new instance and
' Clear asks the current instance to clear itself, so any state the manager holds lasts until one
' of them is called.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90
Imports System.Runtime.InteropServices
Imports brileVo
Imports OLPpsIFa90
Imports OLSysIInterop90
Imports Sagede.Core.Tools

<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.FaBelegManager")>
<ComDefaultInterface(GetType(brileVo._FaBelegManager))>
<Guid("3bbea54d-32a4-4091-aa1a-655c1bbc14d2")>
Public Class FaBelegManager
    Implements brileVo.FaBelegManager
    ''' <summary>
    ''' The manager instance shared by all calls on this object.
    ''' </summary>
    Private _realObject As belnetor.Sage100.Integration.Pps.FaBelegManager

    Public Sub New()
        MyBase.New()
        _realObject = New belnetor.Sage100.Integration.Pps.FaBelegManager()
    End Sub

    Public Sub New(ByVal realObject As belnetor.Sage100.Integration.Pps.FaBelegManager)
        MyBase.New()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Integration.Pps.FaBelegManager
        Return _realObject
    End Function

    ''' <summary>
    ''' Discards the current manager entirely, whereas Clear keeps the same instance.
    ''' </summary>
    Public Sub Initialize() Implements brileVo.FaBelegManager.Initialize
        _realObject = New belnetor.Sage100.Integration.Pps.FaBelegManager()
    End Sub

    Public Sub Clear() Implements brileVo.FaBelegManager.Clear
        _realObject.Clear()
    End Sub

    Public Function oFaBeleg(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer) As OLPpsIFa90.FaBeleg Implements brileVo.FaBelegManager.oFaBeleg
        Dim oFaB As Sagede.OfficeLine.Pps.Fertigungsauftrag.Beleg = _realObject.GetFaBeleg(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lFaBelID)
        ' Mapping Nothing to Nothing lets COM callers test for a missing document instead of
        ' receiving a wrapper around Nothing.
        If oFaB Is Nothing Then
            Return Nothing
        Else

            Return New Sagede.OfficeLine.Pps.Fertigungsauftrag.Interop90.FaBeleg(oFaB)
        End If
    End Function

    ''' <summary>
    ''' cMenge and both flags go to the manager unchanged. The cast requires oMan to be the Sagede
    ''' interop Mandant class.
    ''' </summary>
    Public Function PrepareGesamtRueckmeldung(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer, cMenge As Decimal, bMitUnterbaugruppen As Boolean, bMitFertigungsauftragBeenden As Boolean) As brileVo.GesamtFm Implements brileVo.FaBelegManager.PrepareGesamtRueckmeldung
        Dim oGesamtFMAL As belnetor.Sage100.Integration.Pps.GesamtFm

        oGesamtFMAL = _realObject.PrepareGesamtRueckmeldung(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lFaBelID, cMenge, bMitUnterbaugruppen, bMitFertigungsauftragBeenden)

        If oGesamtFMAL Is Nothing Then
            Return Nothing
        Else


            Return New GesamtFm(oGesamtFMAL)
        End If
    End Function

    Public Function PrepareGesamtRueckmeldungMaterialForFaBeenden(oMan As OLSysIInterop90.Mandant, lFaBelID As Integer, bMitUnterbaugruppen As Boolean) As brileVo.GesamtFm Implements brileVo.FaBelegManager.PrepareGesamtRueckmeldungMaterialForFaBeenden
        Dim oGesamtFMAL As belnetor.Sage100.Integration.Pps.GesamtFm

        ' Same pattern as PrepareGesamtRueckmeldung, but without a quantity and without the flag
        ' for ending the order.
        oGesamtFMAL = _realObject.PrepareGesamtRueckmeldungMaterialForFaBeenden(CType(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, lFaBelID, bMitUnterbaugruppen)

        If oGesamtFMAL Is Nothing Then
            Return Nothing
        Else


            Return New GesamtFm(oGesamtFMAL)
        End If
    End Function
End Class
