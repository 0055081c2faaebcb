' Wraps an RFID object from the palette library for COM callers, covering creation, parsing and
' company prefix validation of SSCC-96 values. Each method converts the optional COM error
' collection into an ApplicationStateInfo, creating a fresh one when none is given, and passes it
' to the wrapped call. As a result, messages reach the caller's collection only when the caller
' supplies one.
Imports Sagede.OfficeLine.Interop90
<System.Runtime.InteropServices.ProgId("lorroNix.RFID")> _
<System.Runtime.InteropServices.Guid("16913b09-f964-4e85-8f75-050273691137")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(lorroNix._RFID))> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class RFID
    Implements lorroNix.RFID

    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.RFID

    ''' <summary>
    ''' Creates its own wrapped RFID, so the object works right after COM creation with no separate
    ''' initialization step.
    ''' </summary>
    Public Sub New()
        Me._realObject = New belnetor.OfficeLine.Wawi.RENROZO.Paletten.RFID
    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.Paletten.RFID)
        Me._realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.Paletten.RFID
        Return Me._realObject
    End Function

    Public Function gsGetRFID_SSCC96(ByVal man As OLSysIInterop90.Mandant, ByVal palId As Integer, Optional ByVal errors As OLSysIInterop90.ErrorCollection = Nothing) As String Implements lorroNix.RFID.gsGetRFID_SSCC96
        Dim si As Sagede.OfficeLine.Shared.ApplicationStateInfo

        ' Without a caller collection, messages go to a fresh ApplicationStateInfo that is never
        ' returned to the caller.
        If errors Is Nothing Then
            si = New Sagede.OfficeLine.Shared.ApplicationStateInfo
        Else
            ' The errors argument must be this library's ErrorCollection wrapper, otherwise
            ' DirectCast throws InvalidCastException.
            si = DirectCast(errors, ErrorCollection).GetRealObject
        End If

        Return Me._realObject.GetRFID_SSCC96(DirectCast(man, Mandant).GetRealObject, palId, si)
    End Function

    Public Sub gParseRFID_SSCC96(ByVal RFID_SSCC96 As String, ByRef header As String, ByRef filterValue As String, ByRef partition_renamed_reserved_word As String, ByRef companyPrefix As String, ByRef serialNumber As String, ByRef unallocated As String, Optional ByVal errors As OLSysIInterop90.ErrorCollection = Nothing) Implements lorroNix.RFID.gParseRFID_SSCC96
        ' The input value and all six ByRef part parameters go through HandleString before those
        ' same variables are handed to the wrapped ParseRFID_SSCC96.
        Sagede.Core.Tools.COMInteropHelper.HandleString(RFID_SSCC96)
        Sagede.Core.Tools.COMInteropHelper.HandleString(header)
        Sagede.Core.Tools.COMInteropHelper.HandleString(filterValue)
        Sagede.Core.Tools.COMInteropHelper.HandleString(partition_renamed_reserved_word)
        Sagede.Core.Tools.COMInteropHelper.HandleString(companyPrefix)
        Sagede.Core.Tools.COMInteropHelper.HandleString(serialNumber)
        Sagede.Core.Tools.COMInteropHelper.HandleString(unallocated)

        Dim si As Sagede.OfficeLine.Shared.ApplicationStateInfo

        If errors Is Nothing Then
            si = New Sagede.OfficeLine.Shared.ApplicationStateInfo
        Else
            si = DirectCast(errors, ErrorCollection).GetRealObject
        End If

        Me._realObject.ParseRFID_SSCC96(RFID_SSCC96, header, filterValue, partition_renamed_reserved_word, companyPrefix, serialNumber, unallocated, si)
    End Sub

    Public Function bValidateCompanyPrefix_SSCC96(ByVal companyPrefix As String, Optional ByVal errors As OLSysIInterop90.ErrorCollection = Nothing) As Boolean Implements lorroNix.RFID.bValidateCompanyPrefix_SSCC96
        ' The prefix goes through HandleString first, and errors are handled the same way as in
        ' the other two methods.
        Sagede.Core.Tools.COMInteropHelper.HandleString(companyPrefix)

        Dim si As Sagede.OfficeLine.Shared.ApplicationStateInfo

        If errors Is Nothing Then
            si = New Sagede.OfficeLine.Shared.ApplicationStateInfo
        Else
            si = DirectCast(errors, ErrorCollection).GetRealObject
        End If

        Return Me._realObject.ValidateCompanyPrefix_SSCC96(companyPrefix, si)
    End Function
End Class
