Imports belteBex

''' <summary>
''' ProxyPattern Object for the Real Types
''' </summary>
''' <remarks></remarks>
<System.Runtime.InteropServices.ProgId("belteBex.MdeBelegResult"),
   System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None),
   System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeBelegResult)),
   System.Runtime.InteropServices.Guid("f1599337-b783-4d87-bc91-364102b811c4")>
Public Class MdeBelegResult
    Implements belteBex.MdeBelegResult

    ''' <summary>
    ''' The parameterless constructor makes an empty engine result.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegResult

    ''' <summary>
    ''' Public parameterless constructor, which COM needs to create the class by its ProgId.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeBelegResult
    End Sub

    ''' <summary>
    ''' Wraps a result that already exists so it can be handed to COM clients through the belteBex
    ''' interface.
    ''' </summary>
    Public Sub New(realObject As belnetor.OfficeLine.Wawi.MDE.MdeBelegResult)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' Each read goes straight to the wrapped result, so nothing is cached in this proxy.
    ''' </summary>
    Public ReadOnly Property Key As String Implements belteBex.MdeBelegResult.Key
        Get
            Return _realObject.Key
        End Get
    End Property

    ''' <summary>
    ''' This class names the property nType, but callers using belteBex.MdeBelegResult reach it as
    ''' Type.
    ''' </summary>
    Public ReadOnly Property nType As belteBex.MdeResultTyp Implements belteBex.MdeBelegResult.Type
        Get
            Return _realObject.Type
        End Get
    End Property
End Class
