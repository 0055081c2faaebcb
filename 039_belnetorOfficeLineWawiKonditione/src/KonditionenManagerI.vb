' Exposes pricing-condition operations to COM clients through the _KonditionenManager interface.
' Each call builds its own fresh underlying manager with KonditionenManagerAccess.Create from the
' given Mandant and Beleg or position, then forwards the work to it. No state is kept between
' calls. gbBelegPositionHatBedarfsdeckerEinkauf is the exception: it ignores its arguments and
' reads a value held on the Konditionen type.
Imports System.Runtime.InteropServices
Imports fenvaTor

''' <summary>
''' The fixed Guid and ProgId let COM clients create this class by name. ClassInterfaceType.None
''' exposes only the implemented interface, not an automatic class interface.
''' </summary>
<Guid("FA4CEB97-3B73-430a-B3B4-21B7604CB6AB"), _
    ProgId("fenvaTor.KonditionenManager"), _
    ClassInterface(ClassInterfaceType.None)>
Public Class KonditionenManagerI

    Implements _KonditionenManager

    ''' <summary>
    ''' The created manager is thrown away, so the result only reports whether Create returned an
    ''' object for this Mandant and Beleg.
    ''' </summary>
    Public Function bInit(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, _
                                Optional ByVal bSilence As Boolean = False) As Boolean Implements _KonditionenManager.bInit

        Dim realManager As belnetor.Sage100.Wawi.Konditionen.KonditionenManager = _
            belnetor.Sage100.Wawi.Konditionen.KonditionenManagerAccess.Create(oMan, oBeleg, False)
        Return realManager IsNot Nothing

    End Function

    Public Sub Recalc(ByVal oMan As OLSysIInterop90.Mandant, _
                        ByVal oKonditionen As fenvaTor.clsKonditionen, _
                        ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) Implements _KonditionenManager.Recalc

        Dim realManager As belnetor.Sage100.Wawi.Konditionen.KonditionenManager = _
            belnetor.Sage100.Wawi.Konditionen.KonditionenManagerAccess.Create(oMan, oPos, DirectCast(oKonditionen, Konditionen).GetRealObject)

        realManager.Recalc()

    End Sub

    Public Function gbValidateGrouping(ByVal oMan As OLSysIInterop90.Mandant, _
                                        ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, _
                                        Optional ByVal bSilence As Boolean = False) As Boolean _
                                        Implements _KonditionenManager.gbValidateGrouping

        Dim realManager As belnetor.Sage100.Wawi.Konditionen.KonditionenManager = _
            belnetor.Sage100.Wawi.Konditionen.KonditionenManagerAccess.Create(oMan, oBeleg, bSilence)

        ' When Create yields Nothing, execution falls through to End Function and the result is
        ' the Boolean default, False.
        If (realManager IsNot Nothing) Then
            Return realManager.ValidateGrouping()
        End If

    End Function

    Public Function gbPrepareBeleg(ByVal oMan As OLSysIInterop90.Mandant,
                                    ByVal oBeleg As OLAbfIBeleg90.AbfBeleg,
                                    Optional ByVal bCreateGroup As Boolean = True) As Boolean _
                                    Implements _KonditionenManager.gbPrepareBeleg

        ' Returns True without reading oMan, oBeleg or bCreateGroup.
        Return True
    End Function

    Public Function goGetKonditionen(ByVal Man As OLSysIInterop90.Mandant,
                                     ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) As clsKonditionen _
                                     Implements _KonditionenManager.goGetKonditionen

        Dim real As belnetor.Sage100.Wawi.Konditionen.Entities.KonditionenAbfItem = _
            belnetor.Sage100.Wawi.Konditionen.KonditionenAbfItemAccess.Create(CType(oPos, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBelegPosition).GetRealObject)

        ' When no item is created, the function ends without a Return and COM callers receive
        ' Nothing.
        If (real IsNot Nothing) Then
            Return New Konditionen(real)
        End If

    End Function

    Public Sub ShowLicense(ByVal Man As OLSysIInterop90.Mandant, _
                       ByVal errors As OLSysIInterop90.ErrorCollection) Implements _KonditionenManager.ShowLicense
        ' Both COM arguments are unwrapped to their wrapped objects before the call, so each must
        ' be the concrete interop type or the DirectCast throws.
        belnetor.Sage100.Wawi.Konditionen.KonditionenManagerAccess.ShowLicense(DirectCast(Man, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(errors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Sub

    Public Function gbBelegPositionHatBedarfsdeckerEinkauf(ByVal oMan As OLSysIInterop90.Mandant, _
                                                           ByVal oPos As OLAbfIBeleg90.AbfBelegPosition) As Boolean _
                                                           Implements _KonditionenManager.gbBelegPositionHatBedarfsdeckerEinkauf

        ' The answer comes from Konditionen.IsBedarfsdeckerEinkaufsPreis on the type itself, so
        ' every position gets the same result no matter which oPos is passed.
        If Konditionen.IsBedarfsdeckerEinkaufsPreis Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub ForceCalculateStaffelKonditionen(ByVal oMan As OLSysIInterop90.Mandant, _
                                                ByVal oBeleg As OLAbfIBeleg90.AbfBeleg) _
                                                Implements _KonditionenManager.ForceCalculateStaffelKonditionen
        ' leer
    End Sub

End Class
