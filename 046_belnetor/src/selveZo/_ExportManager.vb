' Embedded COM interface for an Excel export object. Its methods take a Mandant with a file name
' and mode, and then the planning-workstation and basic-production collections. A separate call
' starts the export, and problems can be read through the Errors collection. The Guid and each
' DispId are bound to the type library, so changing or reusing one redirects dispatch calls.
Imports System.Runtime
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports OLSysIInterop90


Namespace selveZo
<ComImport()> _
<Guid("C0CDA5D9-821A-42CB-A775-790282CE81B0")> _
<TypeIdentifier()> _
Public Interface _ExportManager

#Region "Properties"
    <DispId(1745027074)> _
    ReadOnly Property FileName() As <MarshalAs(UnmanagedType.BStr)> String

    <DispId(1745027073)> _
    ReadOnly Property Errors() As <MarshalAs(UnmanagedType.Interface)> ErrorCollection

    <DispId(1745027072)> _
    ReadOnly Property ExcelExportModus() As Integer
#End Region

#Region "Methods"

    ''' <summary>
    ''' Receives the Mandant as an interface pointer and the file name as a BSTR. Together with the
    ''' mode, these are the values the three read-only properties above report back.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809347)> _
    Sub Initialize(<[In], MarshalAs(UnmanagedType.Interface)> ByVal man As Mandant, <[In], MarshalAs(UnmanagedType.BStr)> ByVal FileName As String, <[In]> ByVal ExcelExportModus As Integer)
    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809348)> _
    Sub SetCollectionGrobplanAp(<[In], MarshalAs(UnmanagedType.Interface)> ByVal grobplanApCollection As GrobplApCol)
    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809349)> _
    Sub SetCollectionGrundproduktion(<[In], MarshalAs(UnmanagedType.Interface)> ByVal grobplanIvGrundproduktionCollection As GrobplIvGrundprodCol)
    ''' <summary>
    ''' Takes no arguments, so the export works only from what earlier calls on this object
    ''' supplied.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809350)> _
    Sub ExportToExcel()
#End Region

End Interface
End Namespace
