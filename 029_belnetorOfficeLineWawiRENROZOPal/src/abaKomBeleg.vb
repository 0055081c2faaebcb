Imports System.Runtime.InteropServices

''' <summary>
''' A picking document with its mixed pallet as COM object; 037 builds it by name with the engine
''' object as only constructor argument.
''' </summary>
<ProgId("lorroNix.abaKomBeleg")>
<ComDefaultInterface(GetType(lorroNix._obvetorKomBeleg))>
<Guid("1f2e3d4c-5b6a-4978-8695-a4b3c2d1e0f9")>
<ClassInterface(ClassInterfaceType.None)>
Public Class abaKomBeleg
    Implements lorroNix.abaKomBeleg

    Private ReadOnly _realObject As KomBeleg

    Public Sub New(ByVal realObject As KomBeleg)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As KomBeleg
        Return _realObject
    End Function

    Public ReadOnly Property oMischpalette As lorroNix.obvetorPalette Implements lorroNix._obvetorKomBeleg.oMischpalette
        Get
            If _realObject.Mischpalette Is Nothing Then Return Nothing
            Return New abaPalette(_realObject.Mischpalette)
        End Get
    End Property
End Class
