Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IO.Interop
''' <summary>
''' COM wrapper for one IO115 record, as EDI_IO115col holds them. Its members forward to the
''' business object in _realObject.
''' </summary>
<ProgId("landeZa.EDI_IO115")> _
<ComDefaultInterface(GetType(landeZa._EDI_IO115))> _
<Guid("7c2f4e19-8a3b-4d6e-b1f0-3e5a9c7d2b84")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IO115
	Implements landeZa.EDI_IO115

	Private _realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO115

    ''' <summary>
    ''' Wraps a business record the caller already holds, so all members work on that caller's
    ''' object.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO115)
		_realObject = realObject
	End Sub

    ''' <summary>
    ''' The parameterless constructor lets COM clients create the wrapper by ProgId; it starts from
    ''' a newly constructed business record.
    ''' </summary>
    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO115()
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO115
        Return _realObject
    End Function

Public Sub Clear() Implements landeZa.EDI_IO115.Clear
    _realObject.Clear()
End Sub

Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements landeZa.EDI_IO115.UserProperties
    Get
        ' Nothing passes through as Nothing. Otherwise each read builds a new wrapper, so two
        ' reads return different COM objects.
        If _realObject.UserProperties Is Nothing Then
            Return Nothing
        Else
            Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(realobject:= _realObject.UserProperties)
        End If
    End Get
    Set(ByVal Value As OLSysIInterop90.UserPropertyCollection)
        If value Is Nothing then
            _realObject.UserProperties = Nothing
        Else
            ' DirectCast requires the value to be the Sagede.OfficeLine.Interop90 collection
            ' class; any other implementation of the interface throws InvalidCastException.
            _realObject.UserProperties = DirectCast(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
        End If
    End Set
End Property

Public Property UserDefinedProperty(ByVal name As String) As Object Implements landeZa.EDI_IO115.UserDefinedProperty
Get
Return _realObject.UserDefinedProperty(name)
End Get
Set(ByVal Value As Object)
' Only the setter passes name through HandleString; the getter uses the name unchanged.
Sagede.Core.Tools.COMInteropHelper.HandleString(name)
_realObject.UserDefinedProperty(name) = Value
End Set
End Property

End Class
End Namespace
