Imports System.Runtime.InteropServices

''' <summary>
''' COM wrapper for a production order in the result of a split.
''' </summary>
<ClassInterface(ClassInterfaceType.None)>
<ProgId("brileVo.rendaTro")>
<ComDefaultInterface(GetType(brileVo.rendaTro))>
<Guid("9d4f0b7a-2c61-4e7e-8d2a-5f3c1e6b8a40")>
Public Class braraLia
    Implements brileVo.rendaTro

    ''' <summary>
    ''' The wrapped order of a split result. The three read-only properties read it on every access.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.braraLia

    Public Sub New()
        MyBase.New()
        _realObject = New belnetor.OfficeLine.Wawi.RENROZO.PPS.braraLia()
    End Sub

    ''' <summary>
    ''' Wraps the given object by reference. Values read through this wrapper follow any later
    ''' change to it.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.RENROZO.PPS.braraLia)
        MyBase.New()
        _realObject = realObject
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.RENROZO.PPS.braraLia
        Return _realObject
    End Function

    ''' <summary>
    ''' None of the properties has a setter, so COM clients can only read these values; they come
    ''' unchanged from the wrapped object.
    ''' </summary>
    Public ReadOnly Property FaBelID As Integer Implements brileVo.rendaTro.FaBelID
        Get
            Return _realObject.FaBelID
        End Get
    End Property

    Public ReadOnly Property Artikelnummer As String Implements brileVo.rendaTro.Artikelnummer
        Get
            Return _realObject.Artikelnummer
        End Get
    End Property

    Public ReadOnly Property Menge As Decimal Implements brileVo.rendaTro.Menge
        Get
            Return _realObject.Menge
        End Get
    End Property
End Class
