' Declares a COM-registered enum that gives classic Visual Basic type names to VariantType codes,
' and a COM-imported interface with one license-editing call bound through a fixed DispId.
Imports System.Runtime.InteropServices

Imports OLSysIBasic90
Imports OLSysIInterop90

Imports obvetorIBasic90
Imports OLAbfIBasic90

Namespace drareLia

    <GuidAttribute("4DDBF4A4-F2DC-4AA4-9E0C-A60B1A5863CC")> _
    Public Enum VisualBasicType
        [Empty] = CShort(VariantType.Empty)
        [Null] = CShort(VariantType.Null)
        ''' <summary>
        ''' Names follow classic Visual Basic widths: Integer is the 16-bit type, so it takes
        ''' VariantType.Short, while Long takes VariantType.Integer, the 32-bit code.
        ''' </summary>
        [Integer] = CShort(VariantType.Short)
        [Long] = CShort(VariantType.Integer)
        [Single] = CShort(VariantType.Single)
        [Double] = CShort(VariantType.Double)
        [Currency] = CShort(VariantType.Currency)
        [Date] = CShort(VariantType.Date)
        [String] = CShort(VariantType.String)
        [Error] = CShort(VariantType.Error)
        [Boolean] = CShort(VariantType.Boolean)
        [DataObject] = CShort(VariantType.DataObject)
        [Decimal] = CShort(VariantType.Decimal)
        [Byte] = CShort(VariantType.Byte)
        [Object] = CShort(VariantType.Object)
        [Variant] = CShort(VariantType.Variant)
        [UserDefinedType] = CShort(VariantType.UserDefinedType)
        [Array] = CShort(VariantType.Array)
    End Enum

    ''' <summary>
    ''' ComImport means no body exists here; the runtime finds the COM object's interface by this
    ''' GUID, so the GUID must stay unchanged.
    ''' </summary>
    <ComImport()> _
    <GuidAttribute("1991AB60-756F-4153-A88D-A18C6E891E01")> _
    Public Interface _ILicProvider

        ''' <summary>
        ''' This is the same dispatch ID that LicenseEdit has in _obvetorUIBasicFunctions, and it
        ''' must match the registered type library.
        ''' </summary>
        <DispId(1610809344)> Sub LicenseEdit(ByVal oMan As Mandant, ByVal lSecurityApp As SECURITY_APPS, ByVal oErrors As ErrorCollection)
    End Interface
End Namespace
