Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace drareLia

    ''' <summary>
    ''' IEnumerable is inherited, but GetEnumerator is declared again below with its own DispId and
    ''' marshaler so that COM clients can enumerate the collection.
    ''' </summary>
    <ComImport()> _
    <GuidAttribute("0C48597F-0D2E-44C2-B046-1B2A0FDE43EE")> _
    Public Interface _obvetorUICollection
        Inherits IEnumerable

#Region "Methods"
        ''' <summary>
        ''' Initializes object. 
        ''' </summary>
        ''' <param name="sDotNetItemTypeName">
        ''' D.NET class full name (namespace + '.' + type name).
        ''' </param>
        ''' <param name="sDotNetItemAssemblyName">
        ''' D.NET strong names of the assembly file in which the class is defined.
        ''' </param>
        ''' <param name="sDotNetComInteropItemTypeName">
        ''' D.NET class full name (namespace + '.' + type name) of COM callable wrapper (interop class).
        ''' </param>
        ''' <param name="sDotNetComInteropItemAssemblyName">
        ''' D.NET strong names of the assembly file in which the COM callable wrapper (interop class) is defined.
        ''' </param>
        <DispId(1610809348)> _
        Sub Initialize(ByVal sDotNetItemTypeName As String, _
                       ByVal sDotNetItemAssemblyName As String, _
                       ByVal sDotNetComInteropItemTypeName As String, _
                       ByVal sDotNetComInteropItemAssemblyName As String)

        ''' <summary>
        ''' These four DispIds count down from the first declared property to the last.
        ''' _obvetorUICollectionItem uses the same values for the same names.
        ''' </summary>
        <DispId(1745027075)> _
        ReadOnly Property DotNetItemTypeName() As String

        <DispId(1745027074)> _
        ReadOnly Property DotNetItemAssemblyName() As String

        <DispId(1745027073)> _
        ReadOnly Property DotNetComInteropItemTypeName() As String

        <DispId(1745027072)> _
        ReadOnly Property DotNetComInteropItemAssemblyName() As String

        ''' <summary>
        '''     Adds item to collection.
        ''' </summary>
        ''' <param name="o">
        '''     The item to be added to collection.
        ''' </param>
        <DispId(1610809349)> _
        Sub Add(<MarshalAs(UnmanagedType.IDispatch)> ByVal o As Object)

        ''' <summary>
        ''' The key given here can be used later as the Index for Item and Remove instead of a
        ''' position.
        ''' </summary>
        <DispId(1610809350)> _
        Sub Add2(ByVal sKey As String, <MarshalAs(UnmanagedType.IDispatch)> ByVal o As Object)

        ''' <summary>
        '''     Remove item from collection.
        ''' </summary>
        ''' <param name="Index">
        '''     Index value can be an Integer from 1 to the collection's Count, 
        '''     or a key value specified in Add2() method. 
        ''' </param>
        <DispId(1610809351)> _
        Sub Remove(<MarshalAs(UnmanagedType.Struct)> ByVal Index As Object)

        <DispId(1610809352)> _
        Sub Clear()

        <DispId(1610809353)> _
        Function Count() As Integer
#End Region

#Region "Default Property"

        ''' <summary>
        ''' DispId 0 makes Item the default member, so coll(1) or coll("key") reaches it without
        ''' naming it. Index is marshaled as a VARIANT so that it accepts either a 1-based integer
        ''' or a key string.
        ''' </summary>
        <DispId(0)> _
        Default ReadOnly Property Item(<MarshalAs(UnmanagedType.Struct)> ByVal Index As Object) As <MarshalAs(UnmanagedType.IDispatch)> Object
#End Region

#Region "Special Interface Member"
        ''' <summary>
        ''' DispId -4 is the COM enumerator ID that For Each asks for. The custom marshaler wraps
        ''' the .NET IEnumerator as an IEnumVARIANT. Overloads is needed because this redeclares
        ''' IEnumerable.GetEnumerator.
        ''' </summary>
        <DispId(-4)> _
        Overloads Function GetEnumerator() As <MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef:=GetType(System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler))> IEnumerator

#End Region

    End Interface

    <ComImport()> _
    <GuidAttribute("6696A176-8734-414F-A790-7F813F942C95")> _
    Public Interface _obvetorUICollectionItem

        <DispId(1745027077)> _
        ReadOnly Property Key() As String

        ''' <summary>
        ''' The stored object is marshaled as IDispatch, so only objects that expose IDispatch can
        ''' be assigned.
        ''' </summary>
        <DispId(1745027076)> _
        Property Item() As <MarshalAs(UnmanagedType.IDispatch)> Object

        <DispId(1745027075)> _
        ReadOnly Property DotNetItemTypeName() As String
        <DispId(1745027074)> _
        ReadOnly Property DotNetItemAssemblyName() As String
        <DispId(1745027073)> _
        ReadOnly Property DotNetComInteropItemTypeName() As String
        <DispId(1745027072)> _
        ReadOnly Property DotNetComInteropItemAssemblyName() As String

    End Interface

End Namespace
