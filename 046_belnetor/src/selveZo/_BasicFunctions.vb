' Embedded COM interface for interval helpers that take a Mandant. Its Guid and DispIds must match
' the type library for dispatch calls to reach the right member.
Imports System.Runtime
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports OLSysIInterop90

Namespace selveZo
<ComImport()> _
<Guid("F3E153CD-5CA7-4A95-81B0-302809D4FFDB")> _
<TypeIdentifier()> _
Public Interface _BasicFunctions

    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809344)> _
    Function GetIntervallDauer(<[In], MarshalAs(UnmanagedType.Interface)> ByVal man As Mandant) As GrobplanIntervallDauer

    ''' <summary>
    ''' Returns a Boolean verdict on the given date for that Mandant.
    ''' </summary>
    <MethodImpl(MethodImplOptions.InternalCall)> _
    <DispId(1610809345)> _
    Function ValidateIntervall(<[In], MarshalAs(UnmanagedType.Interface)> ByVal man As Mandant, <[In]> ByVal intervall As Date) As Boolean

End Interface
End Namespace
