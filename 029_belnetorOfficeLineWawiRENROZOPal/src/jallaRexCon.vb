Imports System.Runtime.InteropServices

''' <summary>
''' The load carrier container of a document: the carriers booked with it, as COM object.
''' 037 builds it by name with the engine container as only constructor argument.
''' </summary>
<ProgId("lorroNix.jallaRexCon")>
<ComDefaultInterface(GetType(lorroNix._jallaRexCon))>
<Guid("6c1d2e3f-4a5b-4c6d-8e7f-9a0b1c2d3e4f")>
<ClassInterface(ClassInterfaceType.None)>
Public Class jallaRexCon
    Implements lorroNix.jallaRexCon

    Private ReadOnly _realObject As LadungstraegerContainer

    Public Sub New(ByVal realObject As LadungstraegerContainer)
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As LadungstraegerContainer
        Return _realObject
    End Function

    Public ReadOnly Property colLadungstraeger As lorroNix.jallaRexCol Implements lorroNix._jallaRexCon.colLadungstraeger
        Get
            Return New jallaRexCol(_realObject.Ladungstraeger)
        End Get
    End Property
End Class
