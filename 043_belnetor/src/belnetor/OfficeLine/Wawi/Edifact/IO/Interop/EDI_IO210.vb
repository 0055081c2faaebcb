' Exposes one EDI_IO210 record to COM clients by forwarding each property of landeZa.EDI_IO210 to
' the real record in _realObject. The record is passed in by EDI_IO210Col.Item or created by the
' parameterless constructor. Text and number fields pass straight through. UserProperties is
' wrapped or unwrapped per access, and UserDefinedProperty writes go through COMInteropHelper
' first.
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.Edifact.IO.Interop
<System.Runtime.InteropServices.ProgId("landeZa.EDI_IO210")> _
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
<System.Runtime.InteropServices.Guid("374e4442-89dc-4235-9183-f021f73131c9")> _
<System.Runtime.InteropServices.ComDefaultInterface(GetType(landeZa._EDI_IO210))> _
Public Class EDI_IO210
    Implements landeZa.EDI_IO210

    ''' <summary>
    ''' The only state kept; every property goes through GetRealObject to this record.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210

    ''' <summary>
    ''' EDI_IO210Col.Item uses this to wrap the record held at a given index.
    ''' </summary>
    Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210)
        _realObject = realObject
    End Sub

    ''' <summary>
    ''' The parameterless form lets a COM client create the object by ProgId, giving it an empty
    ''' record of its own.
    ''' </summary>
    Sub New()
        _realObject = New belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210
    End Sub

    ''' <summary>
    ''' EDI_IO210Col.Add calls this to store the record rather than the wrapper.
    ''' </summary>
    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.IO.EDI_IO210
        Return _realObject
    End Function

    Public Sub Clear() Implements landeZa.EDI_IO210.Clear
        _realObject.Clear()
    End Sub

    ''' <summary>
    ''' A Short, so only -32768 to 32767 can be set, unlike the Integer IO_Positionsnummer below.
    ''' </summary>
    Public Property IO_Belegezaehler() As Short Implements landeZa.EDI_IO210.IO_Belegezaehler
        Get
            Return GetRealObject.IO_Belegezaehler
        End Get
        Set(ByVal Value As Short)
            GetRealObject.IO_Belegezaehler = Value
        End Set
    End Property

    Public Property IO_Textcode() As String Implements landeZa.EDI_IO210.IO_Textcode
        Get
            Return GetRealObject.IO_Textcode
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Textcode = Value
        End Set
    End Property

    ''' <summary>
    ''' IO_Text1 through IO_Text5 are separate fields, each forwarded unchanged. Nothing here joins,
    ''' splits or trims them, so empty strings and Nothing reach the record as given.
    ''' </summary>
    Public Property IO_Text1() As String Implements landeZa.EDI_IO210.IO_Text1
        Get
            Return GetRealObject.IO_Text1
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Text1 = Value
        End Set
    End Property

    Public Property IO_Text2() As String Implements landeZa.EDI_IO210.IO_Text2
        Get
            Return GetRealObject.IO_Text2
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Text2 = Value
        End Set
    End Property

    Public Property IO_Text3() As String Implements landeZa.EDI_IO210.IO_Text3
        Get
            Return GetRealObject.IO_Text3
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Text3 = Value
        End Set
    End Property

    Public Property IO_Text4() As String Implements landeZa.EDI_IO210.IO_Text4
        Get
            Return GetRealObject.IO_Text4
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Text4 = Value
        End Set
    End Property

    Public Property IO_Text5() As String Implements landeZa.EDI_IO210.IO_Text5
        Get
            Return GetRealObject.IO_Text5
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Text5 = Value
        End Set
    End Property

    Public Property IO_Positionsnummer() As Integer Implements landeZa.EDI_IO210.IO_Positionsnummer
        Get
            Return GetRealObject.IO_Positionsnummer
        End Get
        Set(ByVal Value As Integer)
            GetRealObject.IO_Positionsnummer = Value
        End Set
    End Property

    Public Property IO_Fehlernummer() As Integer Implements landeZa.EDI_IO210.IO_Fehlernummer
        Get
            Return GetRealObject.IO_Fehlernummer
        End Get
        Set(ByVal Value As Integer)
            GetRealObject.IO_Fehlernummer = Value
        End Set
    End Property

    Public Property IO_Fehlertext() As String Implements landeZa.EDI_IO210.IO_Fehlertext
        Get
            Return GetRealObject.IO_Fehlertext
        End Get
        Set(ByVal Value As String)
            GetRealObject.IO_Fehlertext = Value
        End Set
    End Property

    Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements landeZa.EDI_IO210.UserProperties
        Get
            ' Nothing is returned when the record has no collection; otherwise each read gives a
            ' new Interop90 wrapper over it.
            If GetRealObject.UserProperties Is Nothing Then
                Return Nothing
            Else
                Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(GetRealObject.UserProperties)
            End If
        End Get

        Set(ByVal Value As OLSysIInterop90.UserPropertyCollection)
            ' Nothing clears the record's collection. Any other value must be a
            ' Sagede.OfficeLine.Interop90.UserPropertyCollection, because DirectCast throws
            ' InvalidCastException otherwise, and its real collection is stored.
            If Value Is Nothing Then
                GetRealObject.UserProperties = Nothing
            Else
                GetRealObject.UserProperties = DirectCast(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
            End If
        End Set

    End Property

    Public Property UserDefinedProperty(ByVal name As String) As Object Implements landeZa.EDI_IO210.UserDefinedProperty
        Get
            Return GetRealObject.UserDefinedProperty(name)
        End Get
        Set(ByVal value As Object)
            ' Only writes run name through COMInteropHelper.HandleString; reads pass it to the
            ' record unchanged.
            COMInteropHelper.HandleString(name)
            GetRealObject.UserDefinedProperty(name) = value
        End Set
    End Property

End Class
End Namespace
