' Bridges the Zusatzkosten hooks for saving, deleting and cancelling a document to COM callers.
' Each method receives the COM-facing Mandant, AbfBeleg and ErrorCollection and DirectCasts them
' to the Sagede.OfficeLine interop classes. It unwraps them with GetRealObject, calls the
' same-named method on Helper.CommonMethodHelper and returns that Boolean unchanged. The flags and
' the save mode pass through untouched. Nothing is stored between calls, so call order is left
' entirely to the caller.
Imports System.Runtime.InteropServices
Imports zalreTec
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports Sagede.OfficeLine.Wawi.BelegEngine.Interop90
Imports Sagede.OfficeLine.Wawi.Tools

''' <summary>
''' Registered COM clients bind to the Guid and ProgId, so changing either breaks existing callers.
''' ClassInterfaceType.None suppresses a generated class interface, and ComDefaultInterface makes
''' _CommonMethodHelper the default one.
''' </summary>
<ProgId("zalreTec.CommonMethodHelper"), ClassInterface(ClassInterfaceType.None), Guid("1276df5e-c717-4e24-a83b-353dbb8e4da7"), System.Runtime.InteropServices.ComDefaultInterface(GetType(zalreTec._CommonMethodHelper))> _
Public Class CommonMethodHelper
    Implements zalreTec.CommonMethodHelper

    Private _realObject As belnetor.Sage100.Wawi.Zusatzkosten.Helper.CommonMethodHelper

    ''' <summary>
    ''' COM needs this public parameterless constructor to create the object by ProgId. In that case
    ''' _realObject stays Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.new()

    End Sub

    Public Sub New(realObject As belnetor.Sage100.Wawi.Zusatzkosten.Helper.CommonMethodHelper)
        MyBase.new()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.Sage100.Wawi.Zusatzkosten.Helper.CommonMethodHelper
        Return _realObject
    End Function

    ''' <summary>
    ''' Calls Helper.CommonMethodHelper by type, not through _realObject, so it works after either
    ''' constructor. An argument of the wrong class raises InvalidCastException in DirectCast. A
    ''' Nothing argument fails at GetRealObject before the helper runs.
    ''' </summary>
    Public Function ExecuteBelegAfterSave(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, ByVal lSaveMode As zalreTec.SaveMode, ByVal bLockBeleg As Boolean, ByVal bUseOwnTransaction As Boolean, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements zalreTec.CommonMethodHelper.ExecuteBelegAfterSave
        Return Helper.CommonMethodHelper.ExecuteBelegAfterSave(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, lSaveMode, bLockBeleg, bUseOwnTransaction, DirectCast(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    Public Function ExecuteBelegAfterDelete(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, ByVal bUseOwnTransaction As Boolean, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements zalreTec.CommonMethodHelper.ExecuteBelegAfterDelete
        Return Helper.CommonMethodHelper.ExecuteBelegAfterDelete(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, bUseOwnTransaction, DirectCast(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

    Public Function ExecuteBelegBeforeCancel(ByVal oMan As OLSysIInterop90.Mandant, ByVal oBeleg As OLAbfIBeleg90.AbfBeleg, ByVal oErrors As OLSysIInterop90.ErrorCollection) As Boolean Implements zalreTec.CommonMethodHelper.ExecuteBelegBeforeCancel
        Return Helper.CommonMethodHelper.ExecuteBelegBeforeCancel(DirectCast(oMan, Sagede.OfficeLine.Interop90.Mandant).GetRealObject, DirectCast(oBeleg, Sagede.OfficeLine.Wawi.BelegEngine.Interop90.AbfBeleg).GetRealObject, DirectCast(oErrors, Sagede.OfficeLine.Interop90.ErrorCollection).GetRealObject)
    End Function

End Class
