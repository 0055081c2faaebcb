' A COM-visible wrapper around MdeFrachtzettelHelper for COM callers. A caller first calls
' InitializeAbf with a Mandant and receipt ID, so that PrepareFrachtzettel, oErrors and lJobID act
' on that receipt's helper. Each member forwards to whichever instance the field holds at the time
' of the call.
Imports Sagede.OfficeLine.Interop90

''' <summary>
''' A parameterless instance holds an empty helper; InitializeAbf replaces it with one for a receipt.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.Guid("a49125cf-d61a-40a4-9c94-63dea62bcf1a")> _
<System.Runtime.InteropServices.ProgId("belteBex.MdeFrachtzettelHelper")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeFrachtzettelHelper))> _
Public Class MdeMdeFrachtzettelHelper
    Implements belteBex.MdeFrachtzettelHelper

#Region "Ctor"
    Private _realObject As MdeFrachtzettelHelper

    Public Sub New()
        _realObject = New MdeFrachtzettelHelper
    End Sub
    Public Sub New(ByVal realObject As MdeFrachtzettelHelper)
        _realObject = realObject
    End Sub
    Public Function GetRealObject() As MdeFrachtzettelHelper
        Return _realObject
    End Function
#End Region

    ''' <summary>
    ''' Discards the current helper, including its errors and job ID, and builds a new one. The
    ''' Mandant must be this layer's class, or DirectCast throws.
    ''' </summary>
    Public Overloads Sub InitializeAbf(ByVal man As OLSysIInterop90.Mandant, ByVal belID As Integer)
        _realObject = New MdeFrachtzettelHelper(DirectCast(man, Mandant).GetRealObject, belID)
    End Sub

    Public Sub PrepareFrachtzettel()
        _realObject.PrepareFrachtzettel()
    End Sub

    ''' <summary>
    ''' Builds a new ErrorCollection wrapper over the helper's Errors on every read.
    ''' </summary>
    Public ReadOnly Property oErrors() As OLSysIInterop90.ErrorCollection
        Get
            Return New ErrorCollection(_realObject.Errors)
        End Get
    End Property

    ''' <summary>
    ''' Read from whichever helper is current, so a later InitializeAbf changes what this returns.
    ''' </summary>
    Public ReadOnly Property lJobID() As Integer
        Get
            Return _realObject.JobID
        End Get
    End Property
End Class
