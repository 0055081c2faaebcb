' Exposes a .NET EDI_IO300 record to COM through the landeZa.EDI_IO300 interface, acting purely as
' a pass-through. IO_Belegezaehler, IO_GESAMTMENGE, IO_GESAMTBETRAG, IO_ANZAHLPOS and the error
' fields read and write _realObject directly, with no conversion or checks. UserProperties
' translates between the interop collection wrapper and the inner collection in both directions.
' GetRealObject lets EDI_IO300Col.Add store the inner record rather than the wrapper.
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IO.Interop
''' <summary>
''' With ClassInterfaceType.None, COM callers bind to landeZa._EDI_IO300 only. The fixed Guid and
''' ProgId are what registered clients look up.
''' </summary>
<ProgId("landeZa.EDI_IO300")> _
<ComDefaultInterface(GetType(landeZa._EDI_IO300))> _
<Guid("5c7ca763-bfac-471b-ac71-d92ff34e2a98")> _
<ClassInterface(ClassInterfaceType.None)> _
Public Class EDI_IO300
	Implements landeZa.EDI_IO300

	''' <summary>
	''' Shared by every member, and set by both constructors before first use.
	''' </summary>
	Private _realObject as belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300

    ''' <summary>
    ''' EDI_IO300Col.Item calls this to wrap a record taken from its list.
    ''' </summary>
    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300)
		_realObject = realObject
	End Sub

    Public Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300()
    End Sub

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO300
        Return _realObject

    End Function

Public Sub Clear() Implements landeZa.EDI_IO300.Clear
    _realObject.Clear()
End Sub
	Public Property IO_Belegezaehler() As Short Implements landeZa.EDI_IO300.IO_Belegezaehler
    Get
    Return _realObject.IO_Belegezaehler
    End Get
    Set(ByVal Value As Short)
    _realObject.IO_Belegezaehler = Value
    End Set
End Property
	''' <summary>
	''' Double is passed through unchanged, so no rounding happens in the wrapper.
	''' </summary>
	Public Property IO_GESAMTMENGE() As Double Implements landeZa.EDI_IO300.IO_GESAMTMENGE
    Get
    Return _realObject.IO_GESAMTMENGE
    End Get
    Set(ByVal Value As Double)
    _realObject.IO_GESAMTMENGE = Value
    End Set
End Property
	Public Property IO_GESAMTBETRAG() As Double Implements landeZa.EDI_IO300.IO_GESAMTBETRAG
    Get
    Return _realObject.IO_GESAMTBETRAG
    End Get
    Set(ByVal Value As Double)
    _realObject.IO_GESAMTBETRAG = Value
    End Set
End Property
	Public Property IO_ANZAHLPOS() As Integer Implements landeZa.EDI_IO300.IO_ANZAHLPOS
    Get
    Return _realObject.IO_ANZAHLPOS
    End Get
    Set(ByVal Value As Integer)
    _realObject.IO_ANZAHLPOS = Value
    End Set
End Property
	Public Property IO_Fehlernummer() As Integer Implements landeZa.EDI_IO300.IO_Fehlernummer
    Get
    Return _realObject.IO_Fehlernummer
    End Get
    Set(ByVal Value As Integer)
    _realObject.IO_Fehlernummer = Value
    End Set
End Property
	Public Property IO_Fehlertext() As String Implements landeZa.EDI_IO300.IO_Fehlertext
    Get
    Return _realObject.IO_Fehlertext
    End Get
    Set(ByVal Value As String)
    _realObject.IO_Fehlertext = Value
    End Set
End Property
Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements landeZa.EDI_IO300.UserProperties
    Get
        ' Nothing inside maps to Nothing outside, and COM callers must test for it. Each read
        ' otherwise returns a fresh wrapper over the same inner collection.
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
            ' The value must be the concrete interop UserPropertyCollection, or DirectCast throws
            ' InvalidCastException.
            _realObject.UserProperties = DirectCast(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
        End If
    End Set
End Property

#Region " UserProperties Indexer "
Public Property UserDefinedProperty(ByVal name As String) As Object Implements landeZa.EDI_IO300.UserDefinedProperty
Get
Return _realObject.UserDefinedProperty(name)
End Get
Set(ByVal Value As Object)
' HandleString runs on name only when setting; reads use name as passed.
Sagede.Core.Tools.COMInteropHelper.HandleString(name)
_realObject.UserDefinedProperty(name) = Value
End Set
End Property 
#End Region


End Class
End Namespace
